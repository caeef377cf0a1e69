/*
 * Exports an Outlook mail item and its attachments to the add-in's app-data folder, and turns HTML
 * bodies into plain text. Exporting relies on the shared static messageID:
 * SaveAttachmentsToTempFolderIfRequired sets it from the mail's sent time, creates the
 * "<id>_files" folder and saves attachments there, and SaveMailAsHtmlWithFiles then writes
 * "<id>.html" beside it, so the id must be set before any path is built. AttachmentIsEmbedded
 * reads MAPI attachment properties to decide which attachments are inline, and that decision
 * steers saving, counting and listing. PlainText runs TidyBody, splits the HTML on '>' and passes
 * each segment through small ref-string helpers that mark breaks, cut tags and decode entities.
 * Each method that fetches an Attachments collection releases that COM object when it is done.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using System.Text;
using System.Runtime.InteropServices;
using OL = Microsoft.Office.Interop.Outlook;
using Microsoft.VisualBasic;
using Microsoft.CSharp.RuntimeBinder;
using System.Drawing;
using System.Linq;

namespace CyviTia.AddinUtils
{
    static public class Mail
    {
        /// <summary>
        /// Opening span that TidyBody inserts after &lt;BODY&gt; for non-HTML bodies; Chr(34)
        /// supplies the double quotes around the font names, giving
        /// font-family:"Tahoma","sans-serif".
        /// </summary>
        internal static string strTahomaStyleStart = "<span lang=EN-US style='font-size:10.0pt;" + @"font-family:" + Strings.Chr(34).ToString() + "Tahoma" + Strings.Chr(34).ToString() + "," + Strings.Chr(34).ToString() + "sans-serif" + Strings.Chr(34).ToString() + "'>";
        private static string strTahomaStyleEnd = "</span>";

        private static string tempFolderId = string.Empty;
        /// <summary>
        /// Each property-tag string below is appended to this schema prefix to form the DASL name
        /// that PropertyAccessor.GetProperty expects.
        /// </summary>
        private const string PR_SCHEMA = @"http://schemas.microsoft.com/mapi/proptag/";
        private const string PR_ATTACH_CONTENT_ID_str = "0x3712001E";
        private const string PR_ATTACH_CONTENT_ID_W_str = "0x3712001F";
        private const string PR_ATTACH_FLAGS_str = "0x37140003";
        private const string PR_ATTACH_METHOD_str = "0x37050003";
        private const string PR_ATTACH_CONTENT_LOCATION_str = "0x3713001E";
        private const string PR_ATTACH_CONTENT_LOCATION_W_str = "0x3713001F";
        /// <summary>
        /// Shared by every export call: SetMessageID overwrites it, and FilesFolderPath and
        /// SaveMailAsHtmlWithFiles read it, so it holds the id of whichever mail was processed
        /// last.
        /// </summary>
        private static string messageID = string.Empty;
        private static string tempFolderPath = string.Empty;
            
        /// <summary>
        /// Returns true only when both Body and EntryID are null or empty; an item with either one
        /// filled in counts as not new.
        /// </summary>
        public static bool IsNewMailItem(OL.MailItem oMailItem)
        {
            // oMailItem.Body is "" initially. Then it gets filled up.
            //      If the same oMailItem is read again the second time, the 
            //      oMailItem.EntryID has been populated. We use this to prevent a response invite from coming up again.
            if (string.IsNullOrEmpty(oMailItem.Body) && string.IsNullOrEmpty(oMailItem.EntryID))
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Returns the item's HTMLBody as it stands; no files are written here.
        /// </summary>
        static internal string SaveFilesAndReturnHTML(OL.MailItem olMail)
        {
            return olMail.HTMLBody;
        }

        public static string SaveMailAsHtmlWithFiles(OL.MailItem olMail)
        {
            // Must run first: it sets messageID, which the .html path below is built from, and it
            // fills the matching _files folder.
            SaveAttachmentsToTempFolderIfRequired(olMail);

            // Clean the subject and create the Message-ID part of path.
            var strMailCleanSubject = Utils.GetFilenameWithoutIllegalCharacters(olMail.Subject);
            // For messageID "123" this gives "<AppDataFolderPath>\123.html", sitting beside the
            // "123_files\" folder built by FilesFolderPath.
            var sSaveMailPath = Info.AppDataFolderPath + @"\" + messageID + ".html";

            // Outlook writes the mail as an HTML file at this path, and the text is then read back
            // from disk.
            olMail.SaveAs(sSaveMailPath, OL.OlSaveAsType.olHTML);

            // Generate HTML
            return FileUtils.ReadTextFile(sSaveMailPath);
        }

        /// <summary>
        /// Sets messageID before the folder check so FilesFolderPath names this mail's folder;
        /// Directory.Exists prevents creating it twice.
        /// </summary>
        public static void CreateAndSetTempFilesFolder(OL.MailItem oMail)
        {
            SetMessageID(oMail);

            if (!Directory.Exists(FilesFolderPath()))
            {
                Directory.CreateDirectory(FilesFolderPath());
            }
        }

        /// <summary>
        /// The id is the SentOn tick count as a digit string. If oMail is null or reading SentOn
        /// throws, messageID keeps its previous value, so paths would point at the last mail's
        /// folder.
        /// </summary>
        static internal string SetMessageID(OL.MailItem oMail)
        {
            try
            {
                if (oMail != null)
                {
                    // Use only the ticks to make it usable in VB.
                    messageID = oMail.SentOn.Ticks.ToString();
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex);
            }

            return messageID;
        }

        /// <summary>
        /// The result ends in a backslash, e.g. messageID "123" gives
        /// "&lt;AppDataFolderPath&gt;\123_files\"; with an empty messageID it is
        /// "&lt;AppDataFolderPath&gt;\_files\".
        /// </summary>
        public static string FilesFolderPath()
        {
            return Info.AppDataFolderPath + @"\" + messageID + @"_files\";
        }

        /// <summary>
        /// Decides whether an attachment is inline. It counts as embedded when the wide content-id
        /// and the content-location are both non-empty, when the attach flags read "4", or when the
        /// attach method reads "6"; otherwise it is not.
        /// </summary>
        public static bool AttachmentIsEmbedded(OL.Attachment oAttachment)
        {
            try
            {
                // All four of these reads share the outer try: if any throws, the catch at the end
                // returns false and the attachment is treated as a normal attachment.
                string paContentID = oAttachment.PropertyAccessor.GetProperty(PR_SCHEMA + PR_ATTACH_CONTENT_ID_str).ToString();
                string paContentIdW = oAttachment.PropertyAccessor.GetProperty(PR_SCHEMA + PR_ATTACH_CONTENT_ID_W_str).ToString();
                string paLocation = oAttachment.PropertyAccessor.GetProperty(PR_SCHEMA + PR_ATTACH_CONTENT_LOCATION_str).ToString();
                string paLocationW = oAttachment.PropertyAccessor.GetProperty(PR_SCHEMA + PR_ATTACH_CONTENT_LOCATION_W_str).ToString();

                string paFlags = string.Empty;

                // Flags and method each get their own try, so a missing property only leaves that
                // value empty and the other tests still run.
                try
                {
                    paFlags = oAttachment.PropertyAccessor.GetProperty(PR_SCHEMA + PR_ATTACH_FLAGS_str).ToString();
                }
                catch (Exception ex)
                {
                    Log.Error(ex);
                }

                string paMethod = string.Empty;

                try
                {
                    paMethod = oAttachment.PropertyAccessor.GetProperty(PR_SCHEMA + PR_ATTACH_METHOD_str).ToString();
                }
                catch (Exception ex)
                {
                    Log.Error(ex);
                }

                if (!string.IsNullOrEmpty(paContentIdW) && !string.IsNullOrEmpty(paLocation))
                    return true;
                if (paFlags == "4")
                    return true;
                if (paMethod == "6")
                    return true;

                return false;
            }
            catch (Exception ex)
            {
                // Any failure in the content-id or location reads lands here, so the answer falls
                // back to not embedded.
                ErrorHandler.Handle(ex);
                return false;
            }
        }

        /// <summary>
        /// Non-embedded attachments are always saved; embedded ones are saved only when
        /// PfTOptions.ShowEmbeddedImages is on. Files go into the folder named by the messageID set
        /// on the first line.
        /// </summary>
        static public void SaveAttachmentsToTempFolderIfRequired(OL.MailItem oMail)
        {
            CreateAndSetTempFilesFolder(oMail);
            OL.Attachments oAttachments = oMail.Attachments;

            if (oAttachments != null)
            {
                LogAttachmentNames(oMail);

                foreach (OL.Attachment oAttachment in oAttachments)
                {
                    if (AttachmentIsEmbedded(oAttachment))
                    {
                        if (PfTOptions.ShowEmbeddedImages)
                        {
                            SaveAttachment(oAttachment);
                        }
                    }
                    else
                    {
                        SaveAttachment(oAttachment);
                    }
                }
            }

            // Lets the UI thread process pending messages after what may be a long run of
            // synchronous saves.
            Application.DoEvents();

            // Releases the collection only after the loop, because the foreach still enumerates it
            // until then.
            if (oAttachments != null) if (Marshal.IsComObject(oAttachments)) Marshal.ReleaseComObject(oAttachments);
        }


        /// <summary>
        /// Saves one attachment under its cleaned file name in the current _files folder and
        /// returns that path. It returns an empty string when the attachment or its FileName is
        /// null, and the path even when an existing file means nothing is written.
        /// </summary>
        static public string SaveAttachment(OL.Attachment oAttachment)
        {
            string SavePath = string.Empty;
            string attachmentFileName = string.Empty;

            if (oAttachment != null)
            {
                try
                {
                    if (oAttachment.FileName != null)
                    {
                        attachmentFileName = Utils.GetFilenameWithoutIllegalCharacters(oAttachment.FileName);
                        // The file name is cleaned of illegal characters and the full path is
                        // passed to the trimming helper, which receives it only after cleaning.
                        SavePath = Utils.GetAttachmentFilePathTrimmedIfTooLong(FilesFolderPath() + "\\" + attachmentFileName);

                        // We check for file existence because we don't want to syncronously save
                        //  the attachment every time. That would be slow.
                        if (!File.Exists(SavePath))
                        {
                            // Because an existing file is never overwritten, two attachments whose
                            // cleaned names match leave only the first one on disk.
                            Log.Record("Save attachment: " + SavePath);
                            oAttachment.SaveAsFile(SavePath);
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Failures are logged with the raw name, the cleaned name and the path built
                    // so far, and the method still returns SavePath, which may already be set.
                    var sbError = new System.Text.StringBuilder();
                    sbError.AppendLine(@"oAttachment.FileName: " + oAttachment.FileName);
                    sbError.AppendLine(@"attachmentFileName without illegal characters: " + attachmentFileName);
                    sbError.AppendLine("SavePath: " + SavePath);
                    Log.Error(ex, "", sbError.ToString(), false);
                }
            }

            return SavePath;
        }

        /// <summary>
        /// Plain-text mails return the raw attachment count; other formats count only attachments
        /// that AttachmentIsEmbedded rejects. The finally block releases the collection on both
        /// return paths.
        /// </summary>
        static public int CountOfNonEmbeddedAttachments(OL.MailItem oMail)
        {
            OL.Attachments attachments = oMail.Attachments;
            int n = 0;

            try
            {
                if (oMail.BodyFormat == OL.OlBodyFormat.olFormatPlain)
                {
                    // If this is plaintext, there are no inline attachments.
                    return attachments.Count;
                }
                else
                {
                    // Each attachment costs several property reads through AttachmentIsEmbedded,
                    // so this loop is slower than reading Count.
                    foreach (OL.Attachment oAttachment in attachments)
                    {
                        if (!AttachmentIsEmbedded(oAttachment))
                        {
                            n++;
                        }
                    }

                    return n;
                }
            }
            finally
            {
                // Per Microsoft's guidelines, to prevent memory leaks.
                if (attachments != null) if (Marshal.IsComObject(attachments)) Marshal.ReleaseComObject(attachments);
            }
        }

        /// <summary>
        /// Writes one log line per attachment, numbered from 1, with its display name and file
        /// name; embedded ones are included.
        /// </summary>
        static private void LogAttachmentNames(OL.MailItem oMail)
        {
            OL.Attachments oAttachments = null;


            try
            {
                oAttachments = oMail.Attachments;
                if (oAttachments.Count > 0)
                {
                    Log.List("*** Attachments ***");
                    // Outlook collections are 1-based, so the index runs from 1 to Count
                    // inclusive.
                    for (int i = 1; i <= oAttachments.Count; i++)
                    {
                        Log.List(i.ToString() + ": " + oAttachments[i].DisplayName
                            + " " + oAttachments[i].FileName);
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex);
            }
            finally
            {
                // Per Microsoft's guidelines, to prevent memory leaks.
                if (oAttachments != null) if (Marshal.IsComObject(oAttachments)) Marshal.ReleaseComObject(oAttachments);
            }
        }
        /// <summary>
        /// Collects display names of non-embedded attachments in collection order. If an error
        /// occurs mid-loop, the names gathered so far are still returned.
        /// </summary>
        static public List<string> AttachmentDisplayNamesList(OL.MailItem oMail)
        {
            OL.Attachments oAttachments = null;
            List<string> lResult = new List<string>();


            try
            {
                oAttachments = oMail.Attachments;
                foreach (OL.Attachment oAttachment in oAttachments)
                {
                    if (!AttachmentIsEmbedded(oAttachment))
                    {
                        lResult.Add(oAttachment.DisplayName);
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex);
            }
            finally
            {
                // Per Microsoft's guidelines, to prevent memory leaks.
                if (oAttachments != null) if (Marshal.IsComObject(oAttachments)) Marshal.ReleaseComObject(oAttachments);
            }

            return lResult;
        }

        /// <summary>
        /// Builds a comma-separated list of HTML links, one per non-embedded attachment, with the
        /// HTML-encoded FileName as href and the encoded DisplayName as link text. It returns an
        /// empty string when there are none or the first read fails.
        /// </summary>
        static public string AttachmentDisplayNames(OL.MailItem oMail)
        {
            OL.Attachments oAttachments = null;
            string strResult = string.Empty;
            int countNonEmbeddedAttachments = 0;

            try
            {
                oAttachments = oMail.Attachments;
                if (oAttachments.Count > 0)
                {
                    for (int i = 1; i <= oAttachments.Count; i++)
                    {
                        if (!AttachmentIsEmbedded(oAttachments[i]))
                        {
                            // Adds ", " before every link except the first; e.g. two non-embedded
                            // files a.pdf and b.doc give "<a href="a.pdf">…</a>, <a
                            // href="b.doc">…</a>".
                            if (countNonEmbeddedAttachments > 0 && countNonEmbeddedAttachments < oAttachments.Count)
                            {
                                strResult += ", ";
                            }
                            strResult += "<a href=" + Strings.Chr(34).ToString() + System.Net.WebUtility.HtmlEncode(oAttachments[i].FileName) + Strings.Chr(34).ToString() + ">" + System.Net.WebUtility.HtmlEncode(oAttachments[i].DisplayName) + "</a>";
                            countNonEmbeddedAttachments += 1;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex);
            }
            finally
            {
                // Per Microsoft's guidelines, to prevent memory leaks.
                if (oAttachments != null) if (Marshal.IsComObject(oAttachments)) Marshal.ReleaseComObject(oAttachments);
            }

            return strResult;
        }
        
        /// <summary>
        /// Loads the image, re-encodes it in its own format into memory and returns those bytes as
        /// Base64. A missing or unreadable file is logged and yields an empty string.
        /// </summary>
        public static string Base64ImageFromPath(string path)
        {
            try
            {
                using (Image image = Image.FromFile(path))
                {
                    using (MemoryStream m = new MemoryStream())
                    {
                        // RawFormat keeps the source encoding, e.g. a PNG stays PNG, so the Base64
                        // matches the file's image type.
                        image.Save(m, image.RawFormat);
                        byte[] imageBytes = m.ToArray();

                        // Convert byte[] to Base64 String
                        return Convert.ToBase64String(imageBytes);
                    }
                }
            }
            catch (Exception ex)
            {
                Log.Error(ex, "path: " + path);
                return string.Empty;
            }
        }

        /// <summary>
        /// Replaces break and closing-div markers with the literal text "vbCrLf", which PlainText
        /// turns into CRLF at the end, and sets blnLineEnds when any replacement happens. Matching
        /// is case-sensitive, so only all-upper or all-lower forms are caught.
        /// </summary>
        static private void ReplaceHtmlBreaksOrDivEndsWithVbCrLf(ref bool blnLineEnds, ref string strLine)
        {
            string strReplaced = null;

            // The "/" forms are replaced before the bare "<BR"/"<br" ones; e.g. "a<br/" becomes
            // "avbCrLf", whereas the bare rule first would leave "avbCrLf/".
            if (strLine.Contains("<BR/"))
            {
                strReplaced = strLine.Replace("<BR/", "vbCrLf");
                strLine = strReplaced;
                blnLineEnds = true;
            }

            if (strLine.Contains("<br/"))
            {
                strReplaced = strLine.Replace("<br/", "vbCrLf");
                strLine = strReplaced;
                blnLineEnds = true;
            }

            // The marker holds no "<", so RemoveClosingTag, which cuts from the first "<", cannot
            // strip it afterwards.
            if (strLine.Contains("<BR"))
            {
                strReplaced = strLine.Replace("<BR", "vbCrLf");
                strLine = strReplaced;
                blnLineEnds = true;
            }

            if (strLine.Contains("<br"))
            {
                strReplaced = strLine.Replace("<br", "vbCrLf");
                strLine = strReplaced;
                blnLineEnds = true;
            }

            if (strLine.Contains("</div"))
            {
                strReplaced = strLine.Replace("</div", "vbCrLf");
                strLine = strReplaced;
                blnLineEnds = true;
            }

            if (strLine.Contains("</DIV"))
            {
                strReplaced = strLine.Replace("</DIV", "vbCrLf");
                strLine = strReplaced;
                blnLineEnds = true;
            }
        }

        /// <summary>
        /// Removes the first "&amp;lt;…&amp;gt;" span and trims the text before it; e.g. "a
        /// &amp;lt;x&amp;gt; b" becomes "a b". Without a "&amp;gt;", everything from "&amp;lt;" on
        /// is dropped.
        /// </summary>
        static private void RemoveAnyTextWithinPseudoBrackets(ref string strLine)
        {
            if (strLine.Contains("&lt;"))
            {
                // A line holding only "&lt;" and whitespace is emptied.
                if (strLine.Trim() == "&lt;")
                {
                    strLine = string.Empty;
                }
                else
                {
                    int iStart = strLine.IndexOf("&lt;");
                    string strBefore = strLine.Substring(0, iStart).Trim();
                    string strAfter = string.Empty;

                    // IndexOf finds the first "&gt;", and +4 skips its four characters.
                    if (strLine.Contains("&gt;"))
                    {
                        int iEnd = strLine.IndexOf("&gt;");
                        strAfter = strLine.Substring(iEnd + 4);
                    }

                    strLine = strBefore + strAfter;
                }
            }
        }

        /// <summary>
        /// Turns each "&amp;nbsp;" into an ordinary space.
        /// </summary>
        static private void RemoveNonbreakingSpaces(ref string strLine)
        {
            if (strLine.Contains("&nbsp;"))
            {
                strLine = strLine.Replace("&nbsp;", " ");
            }
        }

        /// <summary>
        /// Converts an HTML body to plain text, one '&gt;'-split segment at a time: a segment
        /// starting with "&lt;" is a bare tag that may only start a new line, and any other segment
        /// is text followed by the next tag. E.g. segments "&lt;p", "Hello&lt;br", "World&lt;/p"
        /// yield "Hello\r\nWorld".
        /// </summary>
        static internal string PlainText(string strHTML)
        {
            const bool IsHtml = true;

            strHTML = TidyBody(strHTML, IsHtml);
            // Splitting on '>' leaves each segment as text followed by the opening of the next
            // tag, e.g. "Hello<br".
            string[] lstHTML = strHTML.Split('>');
            bool blnLineEnds = false;
            StringBuilder sbPlainText = new StringBuilder();
            string strLine = null;

            for (int i = 0, loopTo = lstHTML.Length - 1; i <= loopTo; i++)
            {
                strLine = lstHTML[i].Trim();

                // Pure tags give no text; only breaks, row ends and paragraph ends add a newline.
                if (strLine.Trim().StartsWith("<"))
                {
                    StartNewLineOrRowIfNecessary(sbPlainText, strLine);
                }
                else
                {
                    // Segments with a forwarded-message header line, or CSS text ending at
                    // "</style", are dropped entirely.
                    if (strLine.Contains("-----Forwarded message-----")
                        || strLine.Contains("</style"))
                    {
                        // If this is a forwarded email header or a style tag, we don't write it out.
                    }
                    else
                    {
                        // The order matters: breaks are marked before RemoveClosingTag cuts at
                        // "<", and entities are decoded after it, so a decoded "<" in the text
                        // does not truncate the line.
                        ReplaceHtmlBreaksOrDivEndsWithVbCrLf(ref blnLineEnds, ref strLine);
                        RemoveClosingTag(ref strLine);
                        RemoveNonbreakingSpaces(ref strLine);
                        ReplaceGreaterThanAndLessThanCodesWithAngleBrackets(ref strLine);

                        // Otherwise, ignore all the other lines that contain no text
                        string strClassNone = "class=\"\"";
                        strLine = strLine.Replace(strClassNone, "");
                        string strAppleInterchange = "class=\"Apple-interchange-newline\"";
                        strLine = strLine.Replace(strAppleInterchange, "");

                        // Segments that are empty after cleanup add nothing, which keeps runs of
                        // whitespace-only segments out of the result.
                        if (strLine.Trim().Length > 0)
                        {
                            strLine = strLine.Trim();
                            // A trailing colon gets a space so a label such as "From:" stays
                            // separated from the next text segment, which is appended without a
                            // gap.
                            if (strLine.EndsWith(":"))
                            {
                                strLine = strLine + " ";
                            }
                            sbPlainText.Append(strLine);
                        }
                    }
                }
            }

            // Converts every marker to CRLF, including any literal "vbCrLf" that was already in
            // the mail text.
            sbPlainText.Replace("vbCrLf", "\r\n");

            return sbPlainText.ToString();
        }

        /// <summary>
        /// Keeps only the text before the first "&lt;", e.g. "World&lt;/p" becomes "World"; lines
        /// without "&lt;" are unchanged.
        /// </summary>
        static private void RemoveClosingTag(ref string line)
        {
            if (line.Contains("<"))
            {
                line = line.Substring(0, line.IndexOf("<"));
            }
        }

        /// <summary>
        /// Decodes "&amp;lt;" and "&amp;gt;" into angle brackets; other entities except
        /// "&amp;nbsp;" pass through as written.
        /// </summary>
        static private void ReplaceGreaterThanAndLessThanCodesWithAngleBrackets(ref string line)
        {
            if (line.Contains(@"&lt;"))
            {
                line = line.Replace(@"&lt;", "<");
            }

            if (line.Contains(@"&gt;"))
            {
                line = line.Replace(@"&gt;", ">");
            }
        }

        /// <summary>
        /// Appends a newline for segments starting with "&lt;BR"/"&lt;br", equal to "&lt;/tr" in
        /// any case, or ending in "&lt;/p"/"&lt;/P". A text segment such as "World&lt;/p" never
        /// reaches this, since the caller sends only segments that start with "&lt;".
        /// </summary>
        static private void StartNewLineOrRowIfNecessary(StringBuilder sb, string strLine)
        {
            if (strLine.StartsWith(@"<BR")
                || strLine.StartsWith(@"<br")
                || strLine.ToLower() == "</tr"
                || strLine.EndsWith(@"</p")
                || strLine.EndsWith("</P"))
            {
                sb.AppendLine();
            }
        }

        
        /// <summary>
        /// Returns the line unchanged.
        /// </summary>
        static internal string PlainTextLine(string line)
        {
            return line;
        }

        /// <summary>
        /// Runs HTMLCleaner.CleanHTML, strips Word list conditional comments, wraps non-HTML bodies
        /// in the Tahoma span, and moves header colons inside their bold tags.
        /// </summary>
        static internal string TidyBody(string strBody, bool isHtml)
        {
            strBody = HTMLCleaner.CleanHTML(strBody);
            StringBuilder strTidyBody = new StringBuilder(strBody);

            //Remove Word-specific tags. (Perhaps also do a sweep for x: and o: tags, but this seems to be the only case in current experiments.)
            strTidyBody.Replace("<!--[if !supportLists]-->", "");
            strTidyBody.Replace("<!--[endif]-->", "");

            //The usual solution is to apply the style and an explicit one at that (not 10pt 100% font, but 10pt Tahoma lang=EN-US).
            if (!isHtml)
            {
                //Body tag first is for plaintext email - now converted to html.
                strTidyBody.Replace("<BODY>", "<BODY>" + strTahomaStyleStart);
                // Only upper-case "<BODY>" and "</BODY>" are matched, so lower-case body tags get
                // no style wrapper.
                strTidyBody.Replace("</BODY>", strTahomaStyleEnd + "</BODY>");
            }

            //Insert a </b> after From, To, Subject headings.
            strTidyBody.Replace("From</b>:", "From:</b>");
            // E.g. "<b>To</b>:" becomes "<b>To:</b>", so the header check below finds the
            // "<b>To:</b>" form.
            strTidyBody.Replace("To</b>:", "To:</b>");
            strTidyBody.Replace("Sent</b>:", "Sent:</b>");
            strTidyBody.Replace("Subject</b>:", "Subject:</b>");

            // From here the StringBuilder is done and the remaining checks work on the string.
            strBody = strTidyBody.ToString();

            if (!strBody.Contains("<b>From:</b>"))
            {
                Strings.Replace(strBody, "From:", "<b>From:</b>", 1, -1, CompareMethod.Binary);
            }

            if (!strBody.Contains("<b>To:</b>"))
            {
                Strings.Replace(strBody, "To:", "<b>To:</b>", 1, -1, CompareMethod.Binary);
            }

            if (!strBody.Contains("<b>Sent:</b>"))
            {
                Strings.Replace(strBody, "Sent:", "<b>Sent:</b>", 1, -1, CompareMethod.Binary);
            }

            if (!strBody.Contains("<b>Subject:</b>"))
            {
                Strings.Replace(strBody, "Subject:", "<b>Subject:</b>", 1, -1, CompareMethod.Binary);
            }


            return strBody;
        }

        /// <summary>
        /// Runs the full PlainText conversion and returns false when only whitespace is left, e.g.
        /// for a body made only of tags and "&amp;nbsp;".
        /// </summary>
        static internal bool HtmlContainsText(string html)
        {
            var plainText = PlainText(html); // Get rid of all tags and see what text remains.
            if (string.IsNullOrEmpty(plainText.Trim()))
                return false; // If there is no text, return false.

            return true;
        }
    }
}
