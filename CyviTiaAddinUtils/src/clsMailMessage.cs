/*
 * Wraps one Outlook MailItem so that a reply chain can be printed either as just its newest
 * message or in full. The constructor copies the original bodies, cuts the HTML into html, head,
 * body-opening and body-content pieces, splits the body content at its '>' boundaries into
 * sub-messages wherever a quoted header such as "From:" or "wrote:" is found, and records the
 * attachments. TrimMessageForPrintJust1 then builds the shortened body and writes it to the
 * original item, or to a copy moved to Deleted Items when the folder is treated as read-only.
 * PrintJust1 or PrintWholeText prints, and CleanUp writes the backed-up body back or deletes the
 * copy. The read-only path of PrintJust1 uses the copy made by TrimMessageForPrintJust1, so that
 * call must come first.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Microsoft.Office.Interop.Outlook;
using Microsoft.VisualBasic;
using CyviTia.AddinUtils;
using System.IO;
using Exception = System.Exception;
using Application = System.Windows.Forms.Application;


namespace CyviTia.AddinUtils
{
    /// <summary>
    /// An instance stays tied to one MailItem; olMail is the live COM object, so body changes made
    /// here change the item Outlook holds until CleanUp or PrintWholeText writes the backups back.
    /// </summary>
    public class clsMailMessage
    {

        /// <summary>
        /// PrintJust1 enables TrimMessageForPrintJust1 and the body restore in CleanUp;
        /// PrintForTrial instead puts the sender, date, recipient and attachment heading from
        /// GetEmailProperties in front of the first sub-message.
        /// </summary>
        public enum Mode
        {
            PrintJust1,
            PrintForTrial
        }

        #region "Declarations"

        /// <summary>
        /// Decides whether trimming writes to the original item or to a dummy copy; it is set from
        /// the constructor argument and forced true by CreateEntryIDIfMissing when the item has no
        /// EntryID.
        /// </summary>
        private bool treatFolderAsReadOnly = false;
        public string HtmlBodyBackup
        {
            get { return htmlBodyBackup; }
        }
        public string HTMLBodyOpeningTag
        {
            get { return htmlBodyOpeningTag; }
        }
        public string HTMLBodyWithoutEnclosingTags
        {
            get { return htmlBodyWithoutEnclosingTags; }
        }
        public string HTMLHead
        {
            get { return htmlHead; }
        }
        public string HtmlHTML
        {
            get { return htmlHTML; }
        }
        public string HtmlStyleBetweenHeadAndBody
        {
            //This is used for MS Office 2013, 2016, 2019 and 365 when they insert WordSection creating extra pages
            get { return htmlStyleBetweenHeadAndBody; }
            set { htmlStyleBetweenHeadAndBody = value; }
        }
        /// <summary>
        /// Joins the captured html, head and body-opening tags; the style text held between head
        /// and body is not part of it.
        /// </summary>
        public string HtmlEverythingNeededBeforeBody
        {
            get { return htmlHTML + HTMLHead + HTMLBodyOpeningTag; }
        }
        public string HtmlEverythingNeededAfterBody
        {
            get { return htmlBodyClosingTag + htmlHTMLClosingTag; }
        }

        /// <summary>
        /// PrintJust1 uses this to choose between trimmed and whole printing. The split part is
        /// known right after construction, but the discard part is known only after
        /// TrimMessageForPrintJust1 has run.
        /// </summary>
        public bool HasBeenTrimmed
        {
            get
            {
                if (subMessagesHTML.Count > 1 || discardableTextHasBeenTrimmed)
                    return true;
                else
                    return false;
            }
        }
        public string PlainTextBodyBackup
        {
            get { return plainTextBodyBackup; }
        }
        public OlBodyFormat BodyFormat
        {
            get {return oBodyFormat;}
        }
        public string JustOneMessagePlainText
        {
            get { return justOneMessagePlainText; }
        }
        public string JustOneMessageHTML
        {
            get { return justOneMessageHTML; }
        }
        public MailItem OriginalMailItem
        {
            get { return olMail; }
        }
        public MailItem DummyMailItem
        {
            get { return olDummyMessage; }
        }

        private string htmlHead = string.Empty;
        private string htmlStyleBetweenHeadAndBody = string.Empty;
        private string htmlBodyOpeningTag = string.Empty;
        private string htmlBodyWithoutEnclosingTags = string.Empty;
        private string htmlBodyClosingTag = string.Empty;
        private string htmlHTMLClosingTag = string.Empty;
        private string tempFolderPath = string.Empty;
        private string justOneMessageHTML = string.Empty;
        private string justOneMessagePlainText = string.Empty;
        private string plainTextBodyBackup = string.Empty;
        private string htmlBodyBackup = string.Empty;
        private string entryID = string.Empty;
        /// <summary>
        /// Opening span for 10pt Tahoma with a sans-serif fallback; Chr(34) supplies the double
        /// quotes around the font names inside the single-quoted style attribute, and
        /// GetEmailProperties closes it with strTahomaStyleEnd.
        /// </summary>
        private string strTahomaStyleStart = "<span lang=EN-US style='font-size:10.0pt;font-family:" + Strings.Chr(34) + "Tahoma" + Strings.Chr(34) + "," + Strings.Chr(34) + "sans-serif" + Strings.Chr(34) + "'>";
        private string strTahomaStyleEnd = "</span>";
        /// <summary>
        /// Maps content IDs to attachment file names for AttachmentFileNameFromContentID.
        /// </summary>
        public Dictionary<string, string> attachmentNames;
        public List<clsSubMessage> subMessages;
        public List<clsAttachment> Attachments;
        /// <summary>
        /// One HTML string per message found in the chain, newest at index 0; after construction it
        /// always has at least one entry because start 0 is always recorded.
        /// </summary>
        private List<string> subMessagesHTML;
        private Mode activeMode;
        private MailItem olMail;
        private MailItem olDummyMessage;
        private OlBodyFormat oBodyFormat;
        private string htmlHTML;
        /// <summary>
        /// Pieces of the full HTML body split at '&gt;' by AssembleHTMLBlocksAsStrings; each piece
        /// lacks its closing '&gt;'.
        /// </summary>
        private string[] elements;
        private bool printPJ1FooterOnTruncatedEmails;
        /// <summary>
        /// Shared state: FindStartPointsOfEachNewMessage clears it for each piece it examines, and
        /// the look-back helpers set it once a start is recorded, which stops a second fallback
        /// start for the same piece.
        /// </summary>
        private bool blnMessageStartFound;
        /// <summary>
        /// Set by TextAfterDiscardingFromKnownDiscardPoint and never cleared, so it stays true for
        /// the rest of the object's life.
        /// </summary>
        private bool discardableTextHasBeenTrimmed;
        private int headerLineCount;
        private string customFooter;
        private string currentMessageSubject;
        /// <summary>
        /// Reused builder; MostRecentMessageHtmlTrimmed and TextWithFooterAddedIfItHasBeenTrimmed
        /// clear it with Length = 0 and take ToString before the next use, so those calls must not
        /// overlap.
        /// </summary>
        private StringBuilder sb;

        public string CurrentMessageSubject
        { get { return currentMessageSubject; } }
        /// <summary>
        /// Uses the sent time in ticks as the folder name, so two items with the same SentOn share
        /// one temp folder.
        /// </summary>
        public string TempFolderID
        {
            get
            {
                return olMail.SentOn.Ticks.ToString();
            }
        }
        /// <summary>
        /// Creates the folder under Info.AppDataFolderPath on first read, so reading this property
        /// has a side effect on disk.
        /// </summary>
        public string TempFolderPath
        {
            get
            {
                if (!Directory.Exists(Info.AppDataFolderPath + "\\" + TempFolderID))
                {
                    Directory.CreateDirectory(Info.AppDataFolderPath + "\\" + TempFolderID);
                }
                return Info.AppDataFolderPath + "\\" + TempFolderID;
            }
        }

        #endregion

        /// <summary>
        /// With a null item it returns at once and leaves every list null, so members such as
        /// HasBeenTrimmed would then throw. The order of the calls matters: the bodies are backed
        /// up before anything edits the item, the HTML pieces must exist before the body is split,
        /// and the sub-message objects need the split strings.
        /// </summary>
        public clsMailMessage(MailItem olEmail, bool printPJ1FooterOnTrimmedEmails, string cFooter, bool fldrIsReadOnly, Mode mode)
        {
            if (olEmail == null)
                return;
            printPJ1FooterOnTruncatedEmails = printPJ1FooterOnTrimmedEmails;
            customFooter = cFooter;
            treatFolderAsReadOnly = fldrIsReadOnly;
            activeMode = mode;
            // These backups are what PrintWholeText and RestoreFullMessageIfNecessary write back
            // after trimming.
            plainTextBodyBackup = olEmail.Body;
            htmlBodyBackup = olEmail.HTMLBody;
            currentMessageSubject = olEmail.Subject;
            olMail = olEmail;
            sb = new StringBuilder();

            CreateEntryIDIfMissing(olEmail);
            AssembleHTMLBlocksAsStrings(olEmail.HTMLBody, olEmail.BodyFormat);
            Mail.SaveAttachmentsToTempFolderIfRequired(olEmail);
            BuildListOfHtmlMessages(true);
            CreateSubMessageObjects();
            ProcessAttachments(olEmail);

        }

        /// <summary>
        /// An item without an EntryID gets a fresh GUID string and is treated as read-only, so
        /// trimming later goes to a dummy copy instead of the item itself.
        /// </summary>
        private string CreateEntryIDIfMissing(MailItem oMail)
        {
            if (string.IsNullOrEmpty(oMail.EntryID) || entryID == "00000000-0000-0000-0000-000000000000")
            {
                entryID = Guid.NewGuid().ToString();
                treatFolderAsReadOnly = true;
            }
            else
                entryID = oMail.EntryID;
            return entryID;
        }

        /// <summary>
        /// Splits at '&gt;' and appends the '&gt;' back to each kept piece. For
        /// '&lt;html&gt;&lt;head&gt;&lt;title&gt;t&lt;/title&gt;&lt;/head&gt;&lt;body&gt;&lt;p&gt;Hi&lt;/p&gt;&lt;/body&gt;&lt;/html&gt;'
        /// the pieces are '&lt;html', '&lt;head', '&lt;title', 't&lt;/title', '&lt;/head',
        /// '&lt;body', '&lt;p', 'Hi&lt;/p', '&lt;/body', '&lt;/html' and a trailing empty one,
        /// which gives the head '&lt;head&gt;&lt;title&gt;t&lt;/title&gt;&lt;/head&gt;' and the
        /// body content '&lt;p&gt;Hi&lt;/p&gt;'.
        /// </summary>
        private void AssembleHTMLBlocksAsStrings(string htmlBody, OlBodyFormat oFormat)
        {
            // Anything before the first '<' is dropped so the split starts on a tag.
            if (htmlBody.Contains("<"))
            {
                htmlBody = htmlBody.Substring(htmlBody.IndexOf("<"));
            }
            string lcHTML = htmlBody.ToLower();
            bool htmlTagOpen = lcHTML.Contains("<html");
            bool headTagOpen = lcHTML.Contains("<head");
            bool bodyTagOpen = lcHTML.Contains("<body");
            bool htmlIsNextElement = false;
            bool headIsNextElement = false;
            bool styleIsNextElement = false;
            bool bodyIsNextElement = false;


            // With no html, head or body tag at all, every piece counts as body content from the
            // first one.
            if (!htmlTagOpen && !headTagOpen && !bodyTagOpen)
                bodyIsNextElement = true;

            elements = htmlBody.Split('>');
            for (int i = 0; i <= elements.Count() - 1; i++)
            {
                // Pieces inside the head keep their newlines; the '<head' piece itself still loses
                // them because the head flag is set only after this check.
                if (!headIsNextElement)
                {
                    ////Important! Must remove the newline characters, this prevents the text from retaining a newline without an enclosing start/end tag.
                    elements[i] = RemoveNewLineCharacters(elements[i]);
                }
                if (elements[i].ToLower().Contains("<html")) htmlIsNextElement = true;

                if (htmlIsNextElement)
                {
                    htmlHTML = elements[i] + ">";
                    htmlIsNextElement = false;
                }

                if (elements[i].ToLower().Contains("<head")) headIsNextElement = true;
                // The head runs from the '<head' piece through the '/head' piece inclusive,
                // because the flag is cleared only after that piece has been appended.
                if (headIsNextElement) htmlHead += elements[i] + ">";
                if (elements[i].ToLower().Contains("/head")) headIsNextElement = false;
                if (styleIsNextElement && !bodyIsNextElement)
                {
                    htmlStyleBetweenHeadAndBody = htmlStyleBetweenHeadAndBody + elements[i] + ">";
                }
                if (elements[i].ToLower().Contains("<body"))
                {
                    htmlBodyOpeningTag = elements[i] + ">";
                }
                // The body content starts on the element after the "<body" tag, so the tag itself
                // never lands in htmlBodyWithoutEnclosingTags.
                if (i > 0)
                {
                    if (elements[i - 1].ToLower().Contains("<body")) bodyIsNextElement = true;
                }
                // Clearing the flag before appending keeps the '</body' piece, and any text just
                // before it in the same piece, out of the body content; that piece goes into
                // htmlBodyClosingTag instead.
                if (elements[i].ToLower().Contains("/body")) bodyIsNextElement = false;
                if (bodyIsNextElement) htmlBodyWithoutEnclosingTags = htmlBodyWithoutEnclosingTags + elements[i] + ">";
                if (elements[i].ToLower().Contains("/body")) htmlBodyClosingTag = elements[i] + ">";
                if (elements[i].ToLower().Contains("/html")) htmlHTMLClosingTag = elements[i] + ">";
            }
            // Runs after the loop because it needs the complete head string.
            htmlHead = CheckHtmlHeadForUTF(oFormat);

        }


        /// <summary>
        /// Re-splits the body content at '&gt;' and turns the start indexes into ranges. With
        /// starts 0, 12 and 30 over 40 pieces, the ranges are 0–11, 12–29 and 30–39, and each range
        /// becomes one entry of subMessagesHTML. Ranges follow the order in which the starts were
        /// added.
        /// </summary>
        private void BuildListOfHtmlMessages(bool AddFormatting)
        {
            List<int> MessageStarts = new List<int>();
            int i;
            int last;
            // Start 0 is always present, so the text before the first quoted header is always the
            // first sub-message.
            MessageStarts.Add(0);
            string[] Elements = htmlBodyWithoutEnclosingTags.Split('>');
            FindStartPointsOfEachNewMessage(MessageStarts, Elements);
            subMessagesHTML = new List<string>();

            for (i = 0; i <= MessageStarts.Count - 1; i++)
            {
                int first = MessageStarts[i];
                if (i == MessageStarts.Count - 1)
                {
                    last = Elements.Length - 1;
                }
                else
                {
                    last = MessageStarts[i + 1] - 1;
                }

                AddMessageToSubMessages(first, last, ref Elements, AddFormatting);
            }
        }

        /// <summary>
        /// Uses the first sub-message when it has visible text. When it has none, as with a forward
        /// that adds no words, it uses the second sub-message under a 'forwarded by' line built
        /// from the sender name and sent time, plain for plain-text mail and HTML otherwise. With a
        /// single empty sub-message the text is empty before trimming.
        /// </summary>
        private string MostRecentMessageHtmlTrimmed(MailItem message)
        {
            string strResult = string.Empty;

            if (Mail.HtmlContainsText(subMessages[0].BodyHTML))
            {
                strResult = subMessages[0].BodyHTML.ToString();
            }
            else
            {
                if (subMessages.Count > 1)
                {
                    if (message.BodyFormat == OlBodyFormat.olFormatPlain)
                    {
                        sb.Length = 0;
                        sb.AppendLine("The message below was forwarded by " + message.SenderName + " on " + message.SentOn.ToString());
                        sb.AppendLine();
                        sb.AppendLine(Mail.PlainText(subMessages[1].BodyHTML.ToString()));
                        strResult = sb.ToString();
                    }
                    else
                    {
                        sb.Length = 0;
                        sb.AppendLine("<p>The message below was forwarded by " + message.SenderName + " on " + message.SentOn.ToString() + "</p>");
                        sb.AppendLine("<BR />");
                        sb.AppendLine(subMessages[1].BodyHTML.ToString());
                        strResult = sb.ToString();
                    }
                }
            }
            // Discard points and the footer are applied to whichever text was chosen.
            strResult = Trimmed(strResult);

            return strResult;
        }

        /// <summary>
        /// Only the Environment.NewLine sequence is removed, so on Windows a lone '\n' or '\r'
        /// stays in the piece; the recursive call finds nothing left after Replace and returns.
        /// </summary>
        private string RemoveNewLineCharacters(string element)
        {
            if (element.Contains(Environment.NewLine))
            {
                element = element.Replace(Environment.NewLine, "");
                element = RemoveNewLineCharacters(element);
            }
            return element;
        }

        /// <summary>
        /// Matches only that exact, case-sensitive text and turns a forced page break before the
        /// element into 'avoid'; other spacing or casing is left as it is.
        /// </summary>
        public string RemovePageBreaksFromHTML(string strHTML)
        {
            if (strHTML.Contains("auto;page-break-before:always"))
            {
                strHTML = strHTML.Replace("auto;page-break-before:always", "auto;page-break-before:avoid");

            }
            return strHTML;
        }

        /// <summary>
        /// Works only for HTML mail whose head does not contain 'utf-8' in any case: the head is
        /// cut at '/head&gt;' and a charset meta tag plus '&lt;/head&gt;' is added. Because each
        /// head piece already ends in '&gt;',
        /// '&lt;head&gt;&lt;title&gt;t&lt;/title&gt;&lt;/head&gt;' becomes
        /// '&lt;head&gt;&lt;title&gt;t&lt;/title&gt;&lt;meta charset='UTF-8'&gt;&lt;/head&gt;'. If
        /// '/head&gt;' is absent, Substring throws, the error is logged and the head comes back
        /// unchanged.
        /// </summary>
        private string CheckHtmlHeadForUTF(OlBodyFormat oFormat)
        {
            try
            {
                if (oFormat == OlBodyFormat.olFormatHTML)
                {
                    if (!string.IsNullOrEmpty(htmlHead))
                    {
                        if (!htmlHead.ToLower().Contains("utf-8"))
                        {
                            htmlHead = htmlHead.Substring(0, htmlHead.ToLower().IndexOf("/head>"));
                            htmlHead += "meta charset='UTF-8'></head>";
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Log.Error(ex, "htmlHead: " + htmlHead);
            }
            return htmlHead;

        }
        /// <summary>
        /// Only the first sub-message is built with the MailItem, so only it can take details from
        /// the item; the later ones get only their HTML.
        /// </summary>
        private void CreateSubMessageObjects()
        {
            subMessages = new List<clsSubMessage>();
            clsSubMessage mainMessage = new clsSubMessage(olMail, subMessagesHTML[0]);
            subMessages.Add(mainMessage);
            for (int i = 1; i < subMessagesHTML.Count; i++)
            {
                clsSubMessage subMessage = new clsSubMessage(subMessagesHTML[i]);
                subMessages.Add(subMessage);
            }
        }

        /// <summary>
        /// Returns the answer for the first sub-message whose SentOn has zero hour and minute;
        /// later ones are not examined, and false means no sub-message had such a time.
        /// </summary>
        private bool OneMessageHasDateWithoutTimeAndanotherMessageHasSameDate()
        {

            foreach (clsSubMessage submessage in subMessages)
            {
                if (submessage.SentOn.Hour == 0 && submessage.SentOn.Minute == 0)
                {
                    return MessageHasAtLeastOneOtherMessageSentOnTheSameDay(submessage.SentOn);
                }
            }
            return false;
        }

        /// <summary>
        /// Compares calendar dates only, across the whole list, and returns true at the first
        /// match.
        /// </summary>
        private bool MessageHasAtLeastOneOtherMessageSentOnTheSameDay(DateTime dt)
        {
            foreach (clsSubMessage submessage in subMessages)
            {
                if (submessage.SentOn.Date == dt.Date)
                {
                    return true;
                }
            }
            return false;
        }



        /// <summary>
        /// Checks each piece for a header marker in English, French or Norwegian Outlook style or
        /// an external-mail banner, and for a 'wrote:' or 'a écrit' line. Each hit goes to a
        /// look-back helper that adds a start index, and both checks can fire on the same piece.
        /// Any exception is passed to ErrorHandler and the starts found so far are kept.
        /// </summary>
        private void FindStartPointsOfEachNewMessage(List<int> MessageStarts, string[] Elements)
        {
            int intMessageStart = 0;
            // While this is above zero, no piece is checked for markers.
            int MsGrace = 0;
            try
            {
                for (int e = 0; e <= Elements.Length - 1; e++)
                {
                    if (MsGrace == 0)
                    {
                        blnMessageStartFound = false;
                        if ((Elements[e].Contains("From:"))|| // English MS Outlook

                             (Elements[e].Contains("De&nbsp;:"))|| //French MS Outlook

                              (Elements[e].Contains("Expéditeur:"))|| // Norwegian MS Outlook
                              
                              (Elements[e].Contains("[EXTERNAL E-MAIL")))  // emails displaying this in Google/Hotmail environment
                        {
                            if (Elements[e].Contains("EXTERNAL E-MAIL"))
                            {
                                // It is set to 35 and then decremented at the bottom of this same
                                // pass, so the next 34 pieces are skipped and checking resumes 35
                                // pieces later.
                                MsGrace = 35;
                            }
                            LookBackOverPreviousLinesForMessageStart(MessageStarts, Elements, ref intMessageStart, e);
                        }
                        if (Elements[e].Contains("wrote:") || Elements[e].Contains("a écrit"))
                        {
                            CheckForOnDateTimeSenderWrote(MessageStarts, Elements, intMessageStart, e);
                        }
                    }
                    if (MsGrace > 0) { MsGrace--; }
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex, "", "");
            }
        }


        /// <summary>
        /// Handles 'On &lt;date&gt;, &lt;sender&gt; wrote:' style lines. If 'On ' or a leading 'Le
        /// ' is in the same piece, the look-back starts there; otherwise the nearest 'On ' piece
        /// within the previous 20 becomes the anchor. intMessageStart is a copy here, so updates to
        /// it don't reach the caller.
        /// </summary>
        private void CheckForOnDateTimeSenderWrote(List<int> MessageStarts, string[] Elements, int intMessageStart, int e)
        {
            if (Elements[e].Contains("On ") || Elements[e].StartsWith("Le "))
            {
                LookBackOverPreviousLinesForMessageStart(MessageStarts, Elements, ref intMessageStart, e);
            }
            else
            {
                int intStart = 0;

                // This looks back at most 20 elements for "On ", and never below element 0.
                if (e < 21)
                {
                    intStart = 0;
                }
                else
                {
                    intStart = e - 20; //expanded search to find On start in a more variable position: "Letters timestamp" issues
                }
                // Only the nearest "On " element above the "wrote:" line adds a start; an earlier
                // one is message text or belongs to an earlier "wrote:" line.
                for (int i = e - 1; i >= intStart; i += -1)
                {
                    if (Elements[i].Contains("On "))
                    {
                        try
                        {
                            LookBackOverPreviousLinesForMessageStart(MessageStarts, Elements, ref intMessageStart, i);
                        }
                        catch (Exception ex)
                        {
                            ErrorHandler.Handle(ex, "", "e=" + e.ToString());
                        }
                        break;
                    }
                }
                // If neither search recorded a start, the look-back runs from the 'wrote:' piece
                // itself; it records at least that piece unless it throws, which ends the repeats.
                if (!blnMessageStartFound)
                {
                    for (int z = e - 1; z >= e - 6; z += -1)
                    {
                        if (!blnMessageStartFound)
                            LookBackOverPreviousLinesForMessageStart(MessageStarts, Elements, ref intMessageStart, e);
                    }
                }
            }
        }

        /// <summary>
        /// Scans up to ten pieces above e and stops at index 0. A gmail_quote piece, or one
        /// starting with '&lt;BLOCKQUOTE' in upper case only, is itself the start; a closing tag,
        /// &lt;br or &lt;hr in any case makes the piece after it the start. For example, with
        /// '&lt;/div' at 7, '&lt;b' at 8 and 'From:&lt;/b' at 9, the scan stops at 7 and records 8.
        /// If nothing fits, e itself is recorded.
        /// </summary>
        private void LookBackOverPreviousLinesForMessageStart(List<int> MessageStarts, string[] Elements, ref int intMessageStart, int e)
        {
            try
            {
                for (int p = e - 1; p >= e - 10; p += -1)
                {
                    if (p < 0)
                    {
                        break;
                    }
                    if (Elements[p].Contains("gmail_quote")) // added so quoted parts of gmail messages are separated
                    {
                        intMessageStart = p;
                        MessageStarts.Add(intMessageStart);
                        blnMessageStartFound = true;
                        break;
                    }
                    if (Elements[p].Trim().StartsWith("<BLOCKQUOTE")) // because Android Hotmail uses block quotes around independent messages
                    {
                        intMessageStart = p ;
                        MessageStarts.Add(intMessageStart);
                        blnMessageStartFound = true;
                        break;
                    }
                    if ((Elements[p].Trim().StartsWith("</") | Elements[p].Trim().ToUpper().StartsWith("<BR") | Elements[p].Trim().ToUpper().StartsWith("<HR")))
                    {
                        intMessageStart = p + 1;
                        // A duplicate start here is skipped without setting the found flag, so the
                        // fallback below then records e, unless an earlier lookup for the same
                        // piece already set the flag.
                        if (!MessageStarts.Contains(intMessageStart))
                        {
                            MessageStarts.Add(intMessageStart);
                            blnMessageStartFound = true;
                        }
                        break;
                    }
                }
                if (!blnMessageStartFound)
                {
                    MessageStarts.Add(e);
                    blnMessageStartFound = true;
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex, "", "e:" + e.ToString() + "     MessageStarts.Count:" + MessageStarts.Count.ToString() + "      Elements.Length:" + Elements.Length.ToString() + "      IntMessageStart:" + intMessageStart.ToString());
            }
        }

        /// <summary>
        /// Joins pieces FirstElement through LastElement inclusive, restoring their '&gt;', behind
        /// the PrintForTrial heading when this is the first range, and stores the result after
        /// HTMLCleaner.CleanHTML.
        /// </summary>
        private void AddMessageToSubMessages(int FirstElement, int LastElement, ref string[] Elements, bool AddFormatting)
        {
            StringBuilder MessageBuilder = new StringBuilder();
            AddEmailPropertyHeadingToCurrentMessageForPfT(FirstElement, MessageBuilder);
            for (int e = FirstElement; e <= LastElement; e++)
            {
                AddElementToMessageBuilder(Elements, MessageBuilder, e);
            }
            string HTML = MessageBuilder.ToString();
            HTML = HTMLCleaner.CleanHTML(HTML);
            subMessagesHTML.Add(HTML);
        }

        /// <summary>
        /// Range 0 is the newest message, so only it gets the heading.
        /// </summary>
        private void AddEmailPropertyHeadingToCurrentMessageForPfT(int FirstElement, StringBuilder MessageBuilder)
        {
            // add basic email property details to topmost message during printfortrial
            if (FirstElement == 0)
            {
                if (activeMode == Mode.PrintForTrial)
                {
                    string EmailProperties = GetEmailProperties(olMail);
                    MessageBuilder.Append(EmailProperties);
                }
            }
        }

        /// <summary>
        /// Builds the heading with From, Sent, To and Subject, then CC, BCC, attachments and
        /// categories when present, inside the Tahoma span and followed by three &lt;BR/&gt;. HTML
        /// mail gets bold labels, while other formats get plain labels but still use &lt;BR/&gt;
        /// breaks. From shows the on-behalf-of name when it is set and differs from the sender.
        /// </summary>
        private string GetEmailProperties(MailItem oMail)
        {
            try
            {
                string FromText = string.Empty;
                if (!string.IsNullOrEmpty(oMail.SentOnBehalfOfName) && oMail.SenderName != oMail.SentOnBehalfOfName)
                {
                    FromText = oMail.SentOnBehalfOfName;
                }
                else
                {
                    FromText = oMail.SenderName;
                }

                string SentText = string.Format("{0} {1}", oMail.SentOn.ToLongDateString(), oMail.SentOn.ToShortTimeString());
                string ToText = oMail.To;
                string SubjectText = oMail.Subject;
                string CCText = oMail.CC;
                string BCCText = oMail.BCC;
                // Starts at 4 and drops by one each for CC, BCC and no attachments, and the HTML
                // branch drops one more for BCC; for HTML mail with CC, BCC and an attachment it
                // ends at 4 - 1 - 1 - 1 = 1.
                headerLineCount = 4;
                if (!string.IsNullOrEmpty(CCText)) { headerLineCount -= 1; }
                if (!string.IsNullOrEmpty(BCCText)) { headerLineCount -= 1; }
                if (oMail.Attachments.Count == 0) { headerLineCount -= 1; }

                StringBuilder MessageBuilder = new StringBuilder();
                // The HTML branch shows the attachments line only when this list of display names
                // is non-empty; the plain branch shows it whenever the item has any attachment.
                string Attachments = Mail.AttachmentDisplayNames(oMail);
                if (oMail.BodyFormat == OlBodyFormat.olFormatHTML)
                {
                    MessageBuilder.AppendLine(strTahomaStyleStart);
                    MessageBuilder.AppendLine(string.Format("<B>From:</B> {0}<BR/>", FromText));
                    MessageBuilder.AppendLine(string.Format("<B>Sent:</B> {0}<BR/>", SentText));
                    MessageBuilder.AppendLine(string.Format("<B>To:</B> {0}<BR/>", ToText));
                    MessageBuilder.AppendLine(string.Format("<B>Subject:</B> {0}<BR/>", SubjectText));
                    if (!string.IsNullOrEmpty(oMail.CC))
                    {
                        MessageBuilder.AppendLine(string.Format("<B>CC:</B> {0}<BR/>", CCText));
                    }
                    if (!string.IsNullOrEmpty(oMail.BCC))
                    {
                        MessageBuilder.AppendLine(string.Format("<B>BCC:</B> {0}<BR/>", BCCText));
                        headerLineCount -= 1;
                    }

                    MessageBuilder.AppendLine("<BR/>");
                    if (!string.IsNullOrEmpty(Attachments))
                    {
                        MessageBuilder.AppendLine(string.Format("<B>Attachments:     </B>{0}<BR/>", Attachments));
                    }
                    if (!string.IsNullOrEmpty(oMail.Categories))
                    {
                        MessageBuilder.AppendLine("<B>Categories:     </B>" + oMail.Categories + "<BR/>");
                    }
                    MessageBuilder.AppendLine(strTahomaStyleEnd);
                }
                else
                {
                    MessageBuilder.AppendLine(strTahomaStyleStart);
                    MessageBuilder.AppendLine(string.Format("From: {0}<BR/>", FromText));
                    MessageBuilder.AppendLine(string.Format("Sent: {0}<BR/>", SentText));
                    MessageBuilder.AppendLine(string.Format("To: {0}<BR/>", ToText));
                    MessageBuilder.AppendLine(string.Format("Subject: {0}<BR/>", SubjectText));
                    if (!string.IsNullOrEmpty(oMail.CC))
                    {
                        MessageBuilder.AppendLine(string.Format("CC: {0}<BR/>", CCText));
                    }
                    if (!string.IsNullOrEmpty(oMail.BCC))
                    {
                        MessageBuilder.AppendLine(string.Format("BCC: {0}<BR/>", BCCText));
                    }
                    if (olMail.Attachments.Count > 0)
                    {
                        MessageBuilder.AppendLine(string.Format("Attachments:     {0}<BR/>", Attachments));
                    }
                    if (!string.IsNullOrEmpty(oMail.Categories))
                    {
                        MessageBuilder.AppendLine("Categories:     " + oMail.Categories + "<BR/>");
                    }
                    MessageBuilder.AppendLine(strTahomaStyleEnd);
                }
                MessageBuilder.AppendLine("<BR/>");
                MessageBuilder.AppendLine("<BR/>");
                MessageBuilder.AppendLine("<BR/>");
                return MessageBuilder.ToString();
            }
            catch (Exception ex)
            {
                // On failure the error goes to ErrorHandler and a fixed one-character string is
                // returned instead of the heading.
                ErrorHandler.Handle(ex, "", "");
                return "M";
            }
        }

        /// <summary>
        /// Records each attachment that Mail.AttachmentIsEmbedded rejects as a clsAttachment tagged
        /// with this message's TempFolderID. A failure on one attachment shows a message box and is
        /// logged, and the loop goes on. Every attachment, embedded or not, is then passed to
        /// Mail.SaveAttachment.
        /// </summary>
        private void ProcessAttachments(MailItem oMail)
        {
            Attachments = new List<clsAttachment>();
            string strFileName = string.Empty;
            foreach (Attachment a in oMail.Attachments)
            {
                if (!Mail.AttachmentIsEmbedded(a))
                {
                    try
                    {
                        strFileName = a.FileName;
                        clsAttachment attachmentDetails = new clsAttachment();
                        attachmentDetails.DisplayName = a.DisplayName;
                        attachmentDetails.FileExtension = System.IO.Path.GetExtension(a.FileName);
                        attachmentDetails.FilePath = a.FileName; // The file name isn't changed when only the path changes
                        // Always true inside this branch, since embedded attachments never reach
                        // it.
                        attachmentDetails.IsNotEmbedded = !Mail.AttachmentIsEmbedded(a);
                        attachmentDetails.TempFolderID = TempFolderID;
                        Attachments.Add(attachmentDetails);
                    }
                    catch (Exception ex)
                    {
                        MessageBox.Show(Info.ProductName + " was unable to process the attachment: " + strFileName + ".", Info.ProductName);
                        Log.Error(ex, "Attachment: " + strFileName, "", false);

                    }
                }
                Mail.SaveAttachment(a);
            }
        }

        /// <summary>
        /// Empty pieces add nothing and get no '&gt;', so the trailing empty piece after the last
        /// '&gt;' of a split adds no stray bracket. A piece with an 'Original' separator, a
        /// blockquote tag in any case, or exactly '&lt;!--[if !supportlists]--' or
        /// '&lt;!--[endif]--' is left out whole, including any text before its tag.
        /// </summary>
        private static void AddElementToMessageBuilder(string[] Elements, StringBuilder MessageBuilder, int e)
        {
            if (string.IsNullOrEmpty(Elements[e]))
            {
                MessageBuilder.Append(Elements[e]);
            }
            else
            {
                //All versions of Outlook State the original message like this:
                //---Original Message---
                if (Elements[e].Contains("--- Original")
                | Elements[e].Contains("---Original")
                | Elements[e].ToUpper().Contains("<BLOCKQUOTE")
                | Elements[e].ToLower() == "<!--[if !supportlists]--"
                | Elements[e].ToLower() == "<!--[endif]--")
                { }
                else
                {
                    MessageBuilder.Append(Elements[e] + ">");
                }
            }
        }

        /// <summary>
        /// A missing key leaves strResult null, TryGetValue's default for string, and null is
        /// returned; an exception, such as a null key or an unset attachmentNames, is logged and
        /// gives an empty string.
        /// </summary>
        private string AttachmentFileNameFromContentID(string contentID)
        {
            //in the html the contendID can be used to identify the attachment eg cid:some_id@already_access
            //this code below then finds the contentID in the html and replaces with the attachment filename
            string strResult = string.Empty;
            try
            {
                attachmentNames.TryGetValue(contentID, out strResult);
                return strResult;
            }
            catch (Exception ex)
            {
                Log.Error(ex, "contentID: " + contentID);
                return string.Empty;
            }
        }

        /// <summary>
        /// Trimmed items print from the dummy copy when the folder is treated as read-only and from
        /// the original item otherwise; untrimmed ones print whole. Returns the body text used, and
        /// with testing true nothing is printed. Application.DoEvents lets pending Windows Forms
        /// messages run before the Outlook calls.
        /// </summary>
        public string PrintJust1(bool testing, int copies)
        {
            Application.DoEvents();
            if (HasBeenTrimmed)
            {
                if (treatFolderAsReadOnly)
                {
                    //Only Outlook personal folders (offline) are not readable
                    if (olDummyMessage.BodyFormat == OlBodyFormat.olFormatPlain) olDummyMessage.Body = justOneMessagePlainText; else olDummyMessage.HTMLBody = justOneMessageHTML;
                    return PrintTrimmedDummyMessage(testing, copies);
                }
                else
                    return PrintTrimmedActualMessage(testing, copies);
            }
            else
            {
                return PrintWholeText(testing, copies);
            }
        }

        /// <summary>
        /// On a writable folder a trimmed item first gets its backed-up body back, without saving,
        /// so the full chain prints; on a read-only folder the original was never edited. A copies
        /// value of zero or less prints nothing, and the returned body follows the item's current
        /// format.
        /// </summary>
        public string PrintWholeText(bool testing, int copies)
        {
            Application.DoEvents();
            if (HasBeenTrimmed && treatFolderAsReadOnly == false)
            {
                // While Trimming was occurring the message was altered but we want to print the original message if not PrintJust1

                if (olMail.BodyFormat == OlBodyFormat.olFormatPlain)
                {
                    olMail.Body = plainTextBodyBackup;
                }
                else
                {
                    olMail.HTMLBody = htmlBodyBackup;
                }
            }

            if (!testing)
            {
                for (int i = 0; i < copies; i++)
                {
                    olMail.PrintOut();
                }

            }
            if (olMail.BodyFormat == OlBodyFormat.olFormatPlain) return olMail.Body; else return olMail.HTMLBody;
        }

        /// <summary>
        /// Does nothing outside PrintJust1 mode. It wraps the trimmed newest message in the
        /// captured html, head and body-opening tags, closes it with a literal '&lt;/body&gt;'
        /// instead of the captured closing tag, and keeps a plain-text version. Only the body of
        /// the target's own format is replaced, so the format is not switched.
        /// </summary>
        public void TrimMessageForPrintJust1()
        {
            if (activeMode == Mode.PrintJust1)
            {
                string strTrimmedHTML = MostRecentMessageHtmlTrimmed(olMail);
                justOneMessageHTML = htmlHTML + htmlHead + htmlBodyOpeningTag + strTrimmedHTML + "</body>" + htmlHTMLClosingTag;
                justOneMessagePlainText = Mail.PlainText(strTrimmedHTML);
                if (treatFolderAsReadOnly)
                {
                    //Only Outlook personal folders (offline) are not readable
                    //The attachments can't be included for printing so we need to create a dummy message to print.
                    olDummyMessage = CreateAndMoveDummyMail();
                    if (olDummyMessage.BodyFormat == OlBodyFormat.olFormatPlain) olDummyMessage.Body = justOneMessagePlainText; else olDummyMessage.HTMLBody = justOneMessageHTML;
                }
                else
                {
                    // This edits the live original item; PrintWholeText or
                    // RestoreFullMessageIfNecessary in CleanUp puts the full body back.
                    if (olMail.BodyFormat == OlBodyFormat.olFormatPlain) olMail.Body = justOneMessagePlainText; else olMail.HTMLBody = justOneMessageHTML;
                }
            }
        }

        /// <summary>
        /// Call once after printing. It restores and saves the original body where it was edited.
        /// For a read-only folder it then prefixes the dummy's subject, saves the dummy and deletes
        /// it, logging any failure.
        /// </summary>
        public void CleanUp()
        {
            RestoreFullMessageIfNecessary();
            if (treatFolderAsReadOnly)
            {
                if (olDummyMessage != null)
                {
                    string folderPath = string.Empty;
                    MAPIFolder oFldr = null;
                    try
                    {
                        oFldr = (MAPIFolder)olDummyMessage.Parent;
                        folderPath = oFldr.FullFolderPath;
                        olDummyMessage.Subject = "Dummy copy created by PrintJust1: " + olDummyMessage.Subject;
                        olDummyMessage.Save();
                        olDummyMessage.Delete();
                    }
                    catch (Exception ex)
                    {
                        Log.Error(ex, "", "Folder path: " + folderPath);
                    }
                    // The folder taken from Parent is its own COM reference and is released here
                    // whether or not the save and delete worked.
                    if (oFldr != null) if (System.Runtime.InteropServices.Marshal.IsComObject(oFldr)) System.Runtime.InteropServices.Marshal.ReleaseComObject(oFldr);
                }
            }
        }

        /// <summary>
        /// Copies the item, or builds a new mail from its bodies and format if Copy throws, then
        /// moves the result to Deleted Items and returns the moved item. The namespace and folder
        /// COM references are released in finally. On an error the error is logged and the current
        /// olDummyMessage is returned, which can be null.
        /// </summary>
        private MailItem CreateAndMoveDummyMail()
        {
            NameSpace oNs = null;
            MAPIFolder deletedItemsFolder = null;
            try
            {
                //The next line creates a dummy message which also assists with the save error (message could not be saved because another message is currently being saved, try again later.
                oNs = Info.OutlookApplication.GetNamespace("MAPI");
               deletedItemsFolder = oNs.GetDefaultFolder(OlDefaultFolders.olFolderDeletedItems);
               try
               {
                   olDummyMessage = (MailItem)olMail.Copy();
               }
               catch (Exception)
               {
                   // changed way to cope with offline non readable items
                   // by copying all the relevant message properties to the dummy message
                   // previous method was to copy the entire mail item but this would not work in newer versions of Outlook
                   // as they would still try to open the folder in a readonly state
                   olDummyMessage = (MailItem)Info.OutlookApplication.CreateItem(OlItemType.olMailItem);
                   olDummyMessage.Body = olMail.Body;
                   olDummyMessage.HTMLBody = olMail.HTMLBody;
                   olDummyMessage.BodyFormat = olMail.BodyFormat;
               }
                MailItem copy = olDummyMessage;
                // Move returns the item in its new folder; the pre-move reference is released only
                // when it is a different object, so the returned item stays usable.
                olDummyMessage = (MailItem)olDummyMessage.Move(deletedItemsFolder);
                if (copy != olDummyMessage) if (System.Runtime.InteropServices.Marshal.IsComObject(copy)) System.Runtime.InteropServices.Marshal.ReleaseComObject(copy);
             }
            catch (Exception ex)
            {
                Log.Error(ex);
            }
            finally
            {
                if (!(oNs == null)) if (System.Runtime.InteropServices.Marshal.IsComObject(oNs)) System.Runtime.InteropServices.Marshal.ReleaseComObject(oNs);
                oNs = null;
                if (!(deletedItemsFolder == null)) if (System.Runtime.InteropServices.Marshal.IsComObject(deletedItemsFolder)) System.Runtime.InteropServices.Marshal.ReleaseComObject(deletedItemsFolder);
            }
            return olDummyMessage;

        }

        private void RestoreFullMessageIfNecessary()
        {
            // The saved backup body is written back only in PrintJust1 mode on a writable
            // folder, which is the only case where the original was altered. Only the body of the
            // mail's own format is set, so a plain-text mail stays plain text.
            if (activeMode == Mode.PrintJust1 && !treatFolderAsReadOnly)
            {
                Log.NewMethod("RestoreFullMessageIfNecessary");
                try
                {
                    if (olMail.BodyFormat == OlBodyFormat.olFormatPlain) olMail.Body = plainTextBodyBackup; else olMail.HTMLBody = HtmlBodyBackup;
                    // Saving makes the restored body permanent and undoes the edit made by
                    // TrimMessageForPrintJust1.
                    olMail.Save();
                }
                catch (Exception ex)
                {
                    Log.Error(ex);
                }
                Log.EndMethod();
            }
        }

        /// <summary>
        /// Prints the dummy, whose body was already set by TrimMessageForPrintJust1 and PrintJust1,
        /// and returns the trimmed plain or HTML text that matches the dummy's format.
        /// </summary>
        private string PrintTrimmedDummyMessage(bool testing, int copies)
        {
            string strResult = string.Empty;
            if (olDummyMessage.BodyFormat == OlBodyFormat.olFormatPlain) strResult = justOneMessagePlainText; else strResult = justOneMessageHTML;
            if (!testing)
            {
                for (int i = 0; i < copies; i++)
                {
                    olDummyMessage.PrintOut();
                }
            }
            return strResult;
        }

        /// <summary>
        /// Discard points are applied before the footer, so the footer itself is never cut.
        /// </summary>
        private string Trimmed(string textToTrim)
        {
            textToTrim = TextAfterDiscardingFromKnownDiscardPoint(textToTrim);
            textToTrim = TextWithFooterAddedIfItHasBeenTrimmed(textToTrim);
            return textToTrim;
        }
        /// <summary>
        /// Loads the discard texts from XML on each call and cuts the text at the earliest active
        /// one found. InStr is 1-based, so subtracting 1 gives a 0-based index, or -1 for no match,
        /// in which case the upper-case form is tried. Only positions above 0 count, so a match at
        /// the very start never cuts. For example, matches at 250 and 90 leave the first 90
        /// characters. The '&gt;' entry is skipped.
        /// </summary>
        private string TextAfterDiscardingFromKnownDiscardPoint(string text)
        {
            DataSets.DiscardPoints discardPoints = new DataSets.DiscardPoints();
            discardPoints.LoadXML();
            int MinDiscardAt = 0;
            int DiscardAt = 0;
            foreach (DataSets.DiscardPoints.DiscardPointsRow dr in discardPoints._DiscardPoints.Rows)
            {
                if (dr.Active)
                {
                    if (dr.Text != ">")
                    {
                        DiscardAt = Strings.InStr(text, dr.Text, CompareMethod.Binary) - 1;
                        if (DiscardAt == -1)
                        {
                            DiscardAt = Strings.InStr(text, dr.Text.ToUpper(), CompareMethod.Binary) - 1;
                        }
                        if (DiscardAt > 0)
                        {
                            if (MinDiscardAt == 0)
                            {
                                MinDiscardAt = DiscardAt;
                            }
                            if (DiscardAt < MinDiscardAt)
                            {
                                MinDiscardAt = DiscardAt;
                            }
                        }
                    }

                }
            }

            if (MinDiscardAt > 0)
            {
                discardableTextHasBeenTrimmed = true;
                text = text.Substring(0, MinDiscardAt);
                                    
            }
            return text;
        }

        /// <summary>
        /// Adds a footer only when the option is on and the text was cut or the chain held more
        /// than one message. A non-empty customFooter replaces the two default lines. For HTML mail
        /// the footer follows a &lt;BR/&gt; inside &lt;FONT size='1'&gt;; for other formats it
        /// follows a newline.
        /// </summary>
        private string TextWithFooterAddedIfItHasBeenTrimmed(string text)
        {
            if (printPJ1FooterOnTruncatedEmails && (discardableTextHasBeenTrimmed || subMessagesHTML.Count > 1))
            {
                StringBuilder footer = new StringBuilder();
                footer.Append("***       Further text has been discarded for printing by " + Info.ProductName + " from " + Info.CompanyWebAddress + "        ***");
                if (olMail.BodyFormat == OlBodyFormat.olFormatHTML) footer.AppendLine("<BR/>"); else footer.AppendLine();
                footer.AppendLine("***       This may include previous replies and correspondence, and standard disclaimers.        ***");
                sb.Length = 0;
                sb.AppendLine(text);
                if (olMail.BodyFormat == OlBodyFormat.olFormatHTML)
                {
                    sb.Append("<BR/>");
                    sb.Append("<FONT size='1'>");
                }
                if (string.IsNullOrEmpty(customFooter))
                {
                    sb.Append(footer.ToString());
                }
                else
                {
                    sb.Append(customFooter);
                }
                sb.Append(@"");
                if (olMail.BodyFormat == OlBodyFormat.olFormatHTML)
                {
                    sb.Append("<BR/>");
                    sb.AppendLine(@"");
                    sb.Append("</FONT>");
                }
                return sb.ToString();

            }
            else return text;
        }

        /// <summary>
        /// Writes the trimmed body into the original item in its own format and prints it. An item
        /// that is neither plain nor HTML, such as rich text, keeps its body and gets an empty
        /// result.
        /// </summary>
        private string PrintTrimmedActualMessage(bool testing, int copies)
        {
            string strResult = string.Empty;
            if (olMail.BodyFormat == OlBodyFormat.olFormatPlain)
            {
                strResult = justOneMessagePlainText;
                olMail.Body = justOneMessagePlainText;
            }
            if (olMail.BodyFormat == OlBodyFormat.olFormatHTML)
            {
                strResult = justOneMessageHTML;
                olMail.HTMLBody = justOneMessageHTML;
            }

            if (!testing)
            {
                for (int i = 0; i < copies; i++)
                {
                    olMail.PrintOut();
                }
            }
            return strResult;
        }


        /// <summary>
        /// Judges by the plain-text form, where whitespace-only text counts as empty.
        /// </summary>
        private bool HtmlParagraphContainsText(string fragment)
        {
            //To discount paragraphs with numbers still in them, such as:
            //<P>\r\n
            //<BR>1</P>
            string strPlainText = Mail.PlainText(fragment);
            if (string.IsNullOrEmpty(strPlainText.Trim()))
            {
                return false;

            }
            else
            {
                return true;
            }
        }

        /// <summary>
        /// Each non-blank line of the plain-text form is lower-cased and trimmed. A line counts as
        /// a heading only if it has both a colon and a space with the colon first: 'from: bob'
        /// (colon 4, space 5) is a heading, while 'sent on: monday' (colon 7, space 4), 'hi there'
        /// and 'cc:' with no space count as text. A blank-only sub-message gives false, and index
        /// must lie within subMessagesHTML.
        /// </summary>
        public bool SubMessageHasLinesOtherThanHeadings(int index)
        {
            string strHTML = subMessagesHTML[index].ToString();
            string strText = Mail.PlainText(strHTML);
            string[] lines = strText.Split(new string[] { "\r\n", "\n" }, StringSplitOptions.None);
            bool hasTextInIt = false;
            bool allLinesHaveColons = true;
            for (int i = 0; i <= lines.Length - 1; i++)
            {
                if (!string.IsNullOrEmpty(lines[i].Trim()))
                {
                    hasTextInIt = true;
                    string line = lines[i].ToLower().Trim();
                    int colonPos = line.IndexOf(":");
                    if (colonPos == -1) allLinesHaveColons = false; //doesn't contain a colon
                    int spacePos = line.IndexOf(" ");
                    if (colonPos > -1 & colonPos > spacePos) allLinesHaveColons = false; //Doesn't start with the colon at the end of the heading
                }
            }
            if (hasTextInIt)
            {
                if (allLinesHaveColons)
                {
                    return false; //only has a new heading
                }
                else
                {
                    return true; //has actual text.
                }
            }
            else
            {
                return false; //no text.
            }
        }
    }

}
