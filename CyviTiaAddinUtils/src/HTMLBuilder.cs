/*
 * Builds the HTML report of the selected correspondence: an optional cover page with a summary
 * table of messages, then a heading and the stored HTML body for each selected row, each
 * optionally followed by a link back to the list. HTMLCustomisedDoc drives this. It clears the
 * shared static StringBuilder sb, appends the pre-body block from HTMLMessageSplitter, then the
 * cover page, then the messages. It passes the result through HTMLCleaner and keeps it in
 * CompletedHtmlDoc. Summary-table links reach the message headings because both sides build the
 * same text from SenderAndDateAsBookmarkText. GetEmailProperties separately formats an Outlook
 * MailItem's header fields as an HTML block.
 */
namespace CyviTia.AddinUtils
{
    using Microsoft.Office.Interop.Outlook;
    using Microsoft.VisualBasic;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Net;
    using System.Runtime.InteropServices;
    using System.Text;
    using System.Text.RegularExpressions;

    public static class HTMLBuilder
    {
        /// <summary>
        /// Strings.Chr(34) puts double quotes around the font names inside the single-quoted style
        /// attribute; GetEmailProperties and GetCoverPage open their text with this span.
        /// </summary>
        private static string strTahomaStyleFontSize10SpanStart = @"<span lang=EN-US style='text-align: left;font-size:10.0pt;font-family:" + Strings.Chr(34) + @"Tahoma" + Strings.Chr(34) + @"," + Strings.Chr(34) + @"sans-serif" + Strings.Chr(34) + @"'>";
        /// <summary>
        /// Same font declaration as the 10pt span, at 8pt and without the text-align setting.
        /// </summary>
        private static string strTahomaStyleFontSize8SpanStart = @"<span lang=EN-US style='font-size:8.0pt;font-family:" + Strings.Chr(34) + @"Tahoma" + Strings.Chr(34) + @"," + Strings.Chr(34) + @"sans-serif" + Strings.Chr(34) + @"'>";

        /// <summary>
        /// Closes a span opened by any of the span-start strings above.
        /// </summary>
        private static string strSpanEnd = @"</span>";

        /// <summary>
        /// Same font and size as the 10pt Tahoma span but with no text-align declaration.
        /// </summary>
        private static string strHtmlSpanStartInDefaultStyle = @"<span lang=EN-US style='font-size:10.0pt;font-family:" + Strings.Chr(34) + @"Tahoma" + Strings.Chr(34) + @"," + Strings.Chr(34) + @"sans-serif" + Strings.Chr(34) + @"'>";

        private static string htmlOpeningBlock;
        public static string HTMLOpeningBlock
        {
            get
            {
                return htmlOpeningBlock;
            }
            set
            {
                htmlOpeningBlock = value;
            }
        }

        private static string completedHtmlDoc;
        /// <summary>
        /// Read-only from outside; only HTMLCustomisedDoc assigns it, so it holds the cleaned
        /// output of the most recent call and is null before the first one.
        /// </summary>
        public static string CompletedHtmlDoc
        {
            get { return completedHtmlDoc; }
        }
        private static string DefaultTitle = "Record of an email correspondence";

        private static string DefaultIntroduction = "This report presents one or more email messages and all the earlier messages that were appended to them in the process of replies going back and forth.  The original email that began the chain is printed first followed by all the subsequent messages in date order.";

        /// <summary>
        /// Centred 15px Calibri style shared by the message list heading, the back-to-list
        /// paragraph and the attachment title paragraph.
        /// </summary>
        private static string styleForMessageListHeading = "font-size:15px; font-family:Calibri,Verdana,sans-serif; text-align: center;" + Microsoft.VisualBasic.Strings.Chr(34);
        /// <summary>
        /// Ends with a double quote, so when it follows the page-break style, which opens style="
        /// without closing it, this quote closes that attribute.
        /// </summary>
        private static string styleForPageHeading = "font-size:15px; font-family:Calibri,Verdana,sans-serif; text-align: center;" + Microsoft.VisualBasic.Strings.Chr(34);

        /// <summary>
        /// Opening HTML tag with namespace declarations, written at the start of the cover page.
        /// </summary>
        private static string htmlHtmlDefault = "<HTML xmlns:v=\"urn: schemas - microsoft - com:vml\" xmlns:o=\"urn: schemas - microsoft - com:office: office\" xmlns:w=\"urn: schemas - microsoft - com:office: word\" xmlns:m=\"http://schemas.microsoft.com/office/2004/12/omml\" xmlns=\"http://www.w3.org/TR/REC-html40\">";
        /// <summary>
        /// Declares UTF-8 so non-ASCII sender names and subjects on the cover page keep their
        /// characters.
        /// </summary>
        private static string htmlHeadDefault = @"<HEAD><meta charset='UTF-8' /></HEAD>";

        /// <summary>
        /// Points at the anchor named MessageList that
        /// AddHeadingForMessageListAsNamedAnchorBookmark places above the summary table; it is
        /// appended after each selected row when AddHyperlinks is on.
        /// </summary>
        public static string HTMLHyperlinkBackToMessageList = "<BR><p style=" + Microsoft.VisualBasic.Strings.Chr(34) + styleForMessageListHeading + Microsoft.VisualBasic.Strings.Chr(34) + "><a href=" + Microsoft.VisualBasic.Strings.Chr(34) + "#MessageList" + Microsoft.VisualBasic.Strings.Chr(34) + " > Back to message list</a></p>";

        private static string[] elements;

        /// <summary>
        /// Shared output buffer. HTMLCustomisedDoc creates it and clears it; AddMessagesToHtmlDoc
        /// and AddHyperLinkBackToMessageListIfRequired append to it, so they need HTMLCustomisedDoc
        /// to have set it up first.
        /// </summary>
        private static StringBuilder sb;

        /// <summary>
        /// Replaced with a new list each time messages are written, holding the trimmed Number
        /// column text of each message row given a heading, in view order; if messages are excluded
        /// from output it keeps the previous run's list.
        /// </summary>
        public static List<string> messageNumbers;

        /// <summary>
        /// Returns the whole report as one string and also stores it in CompletedHtmlDoc, so
        /// repeated calls rebuild from scratch rather than append.
        /// </summary>
        public static string HTMLCustomisedDoc()
        {
            // At the end we have a partial document which lacks its opening <html><head></head><body> 
            // and lacks its closing </body></html>. We have to undo these Microsoft mutilations first  

            Log.NewMethod("HTMLBuilder.HTMLCustomisedDoc");

            // Created on first use only; later calls reuse the same instance.
            if (sb == null)
                sb = new StringBuilder();

            // Setting Length to zero empties the buffer while keeping its capacity, so text from
            // an earlier report cannot leak into this one.
            sb.Length = 0;

            // result is <html><head></head>

            sb.Append(HTMLMessageSplitter.HtmlEverythingNeededBeforeBody);

            Log.Record("After adding HTML & Head length is " + sb.Length.ToString());

            // Order is important because we want the cover page to be first (if selected)
            // and we need to know the anchor point (count) in order to provide the 
            // required hyperlink from a message back to the message list

            AddCoverPageToHtmlDoc();
            AddMessagesToHtmlDoc();

            Log.Record("Length passed was " + sb.Length.ToString());
            Log.EndMethod();

            // The raw text is stored first because the next line reads it back through
            // CompletedHtmlDoc before overwriting it with the cleaned version.
            completedHtmlDoc = sb.ToString();

            completedHtmlDoc = HTMLCleaner.CleanHTML(CompletedHtmlDoc);

            return completedHtmlDoc;
        }

        /// <summary>
        /// GetCoverPage returns its own HTML, HEAD and BODY tags with their closing tags, and they
        /// are appended as they are after the pre-body block.
        /// </summary>
        private static void AddCoverPageToHtmlDoc()
        {
            if (PfTOptions.IncludeCoverPageInOutput)
            {
                sb.Append(GetCoverPage());
            }
        }

        /// <summary>
        /// Walks the sorted messages view and writes only rows whose Selected column reads true.
        /// Message rows get a heading built from From, SentOn and Number, then their HTMLBody. Rows
        /// whose To starts with Attachment get only their body. With Limited output it stops once
        /// one message heading has been written.
        /// </summary>
        private static void AddMessagesToHtmlDoc()
        {
            if (PfTOptions.IncludeMessagesInOutput)
            {
                messageNumbers = new List<string>();

                string messageNumberAsString = string.Empty;
                int messageNumber = 0;
                int chosenMessagesSoFarCount = 0;
                // Counts every row in the view, selected or not.
                int countSelectedMessages = SelectedCorrespondence.dsCorrespondence.SortedMessagesDataView().Count;

                foreach (DataRowView drvMessage in SelectedCorrespondence.dsCorrespondence.SortedMessagesDataView())
                {
                    // The check runs at the top of each pass, so the first message's body and back
                    // link are still written before the loop stops. Attachment rows selected
                    // before that message are written in full.
                    if (PfTOptions.SetOutputAllowedByLicenceAndOutputType == PfTOptions.OutputAllowed.Limited
                        && chosenMessagesSoFarCount > 0)
                        return;

                    // Compared as trimmed lower-case text, so a boolean True and the strings
                    // "true" or " TRUE " all count as selected.
                    if (drvMessage["Selected"].ToString().ToLower().Trim() == "true")
                    {
                        if (chosenMessagesSoFarCount < countSelectedMessages + 01)
                        {
                            // Attachment rows get no heading and no number, but the body append
                            // below sits outside this branch, so their HTMLBody is still written.
                            if (drvMessage["To"].ToString().StartsWith("Attachment"))
                            {
                            }
                            else
                            {
                                messageNumberAsString = drvMessage["Number"].ToString().Trim();
                                // Convert.ToInt32 throws a FormatException if Number is empty or
                                // not an integer, which stops the whole build.
                                messageNumber = Convert.ToInt32(messageNumberAsString);

                                messageNumbers.Add(messageNumberAsString);

                                // INSERT PAGE HEADER HERE FIRST - for each page, except the cover page

                                sb.Append(MessageHeaderWithOptionalBookMarkAndPagebreak(drvMessage["From"].ToString()
                                    , (DateTime)drvMessage["SentOn"], false, messageNumber, string.Empty));

                                // Only message rows advance the counter, so the Limited check
                                // ignores attachment rows.
                                chosenMessagesSoFarCount++;
                            }
                        }

                        // Always want this
                        sb.Append(drvMessage["HTMLBody"]);

                        // Runs after every selected row, attachment rows included.
                        AddHyperLinkBackToMessageListIfRequired(drvMessage);
                    }
                }
            }
        }

        /// <summary>
        /// Public, yet it writes into the shared sb, so it only makes sense while HTMLCustomisedDoc
        /// is building the document.
        /// </summary>
        public static void AddHyperLinkBackToMessageListIfRequired(DataRowView drvMessage)
        {
            if (PfTOptions.AddHyperlinks)
            {
                sb.Append(HTMLHyperlinkBackToMessageList);
            }
        }

        private static string HtmlForAttachment(DataRowView drvMessage)
        {
            StringBuilder sbEmbedOnly = new StringBuilder();

            // The subject is the attachment file name here

            sbEmbedOnly.Append(@"<p style=" + Microsoft.VisualBasic.Strings.Chr(34) + styleForMessageListHeading + Microsoft.VisualBasic.Strings.Chr(34) + ">");
            sbEmbedOnly.Append(WebUtility.HtmlEncode(drvMessage["Subject"].ToString()));
            sbEmbedOnly.Append(@"</p>");
            sbEmbedOnly.Append(@"<BR>");

            sbEmbedOnly.Append(@"<EMBED type=" + Strings.Chr(34));

            string extension = string.Empty;

            string extensionEmbedString = string.Empty;

            // Maps a file extension to the EMBED type text; doc and docx set nothing, and an
            // extension not listed also leaves the type empty.
            switch (extension)
            {
                case @"pdf":

                    extensionEmbedString = @"application/pdf";

                    break;

                case @"doc":

                case @"docx":

                    break;

                case @"txt":

                    extensionEmbedString = @"text/plain";
                    break;

                case @"xls":

                case @"xlsx":

                    extensionEmbedString = @"application/excel";

                    break;
            }

            sbEmbedOnly.Append(extensionEmbedString);
            sbEmbedOnly.Append(Strings.Chr(34));

            sbEmbedOnly.Append(@" src=" + Strings.Chr(34));

            // PlainTextBody is read here as a file path, not as message text.
            string fileSpecForSource = @"file://" + drvMessage["PlainTextBody"].ToString();

            sbEmbedOnly.Append(fileSpecForSource);
            sbEmbedOnly.Append(Strings.Chr(34));

            sbEmbedOnly.Append(@" width=100%" + Strings.Chr(34) + @"640" + Strings.Chr(34));
            sbEmbedOnly.Append(@" height=95%" + Strings.Chr(34) + @"480" + Strings.Chr(34));

            sbEmbedOnly.Append(@" title=");

            sbEmbedOnly.Append(Strings.Chr(34));
            string altText = WebUtility.HtmlEncode(drvMessage["Subject"].ToString());
            sbEmbedOnly.Append(altText);
            sbEmbedOnly.Append(Strings.Chr(34));

            sbEmbedOnly.Append(@">");

            return sbEmbedOnly.ToString();
        }

        /// <summary>
        /// Builds the marker placed before each message body. With page headers on, it writes an H2
        /// holding the header text, an id made from that text and an empty named A element. With
        /// headers off, it writes an empty paragraph holding only the named A. Either way the A
        /// carries the name that the summary table links to.
        /// </summary>
        public static string MessageHeaderWithOptionalBookMarkAndPagebreak(string sender,
                DateTime dtSentOn, bool isAttachment, int messageNumber, string attachmentName)
        {
            string strBookMark = string.Empty;

            string strSubjectForThisPageHeader = PageHeaderText(isAttachment, attachmentName, dtSentOn, messageNumber, sender);

            string strBookMarkName = BookmarkName(isAttachment, attachmentName, dtSentOn, messageNumber, sender);

            // The message number is what decides whether a page break goes before this heading.
            string strPageHeaderStyle = PageHeaderStyleWithPageBreakBeforeIfRequired(messageNumber);

            // This is the string that does changes it to the sender + date which is what we wanted!
            strBookMark = CssId(strSubjectForThisPageHeader);

            StringBuilder sbCurrentDoc = new StringBuilder();

            if (PfTOptions.ShowPageHeaderForEachPage)
            {
                // The id holds the header text made an identifier and the A element holds the
                // name. Both sit on the heading so either can serve as a link target.
                sbCurrentDoc.Append(@"<H2 " + strBookMark + @" " + strPageHeaderStyle + styleForPageHeading + @"> " + WebUtility.HtmlEncode(strSubjectForThisPageHeader));

                // The name attribute here comes from the same SenderAndDateAsBookmarkText output
                // that AddMessageNumberCell puts after the # in its href, so the two match when
                // sender and date match.
                sbCurrentDoc.Append(" <A " + strBookMarkName + @"></A>");

                sbCurrentDoc.Append(@" </h2>");
                sbCurrentDoc.Append(@"<BR>");
            }
            else
            {
                // This is a dummy paragraph with the bookmark in it.  This is 
                // required because a BOOKMARK element cannot
                // be a standalone element in an OUTLOOK HTML BODY apparently

                sbCurrentDoc.Append(@"<P " + strPageHeaderStyle + (strPageHeaderStyle.Length > 0 ? "\"" : "") + @"> ");
                sbCurrentDoc.Append(" <A " + strBookMarkName + @"></A>");
                sbCurrentDoc.Append(@"</P>");
            }

            return sbCurrentDoc.ToString();
        }

        /// <summary>
        /// Returns an empty string when page headers are off. For attachments the text is
        /// "Attachment: " plus the name and the sender and date in bookmark order. For single-file
        /// output it is the optional header word, the optional "N. " number and then date and
        /// sender in the chosen order. For one file per message it is only the date. For example,
        /// with header word Message, number 3 and SenderNameStandardShortDate it reads "Message 3.
        /// " then the sender, " - " and the local date.
        /// </summary>
        private static string PageHeaderText(bool isAttachment, string attachmentName, DateTime dtSentOn, int messageNumber, string sender)
        {
            StringBuilder sb = new StringBuilder();

            if (PfTOptions.ShowPageHeaderForEachPage)
            {
                if (isAttachment)
                {
                    sb.Append(@"Attachment: " + attachmentName + @" " + SenderAndDateForBookmark(sender, dtSentOn));
                }
                else
                {
                    switch (PfTOptions.SelectedFileOrganisation)
                    {
                        case PfTOptions.FileOrganisation.AllSelectedMessageInSingleFile:

                            if (PfTOptions.ShowHeaderWord)
                                sb.Append(PfTOptions.HeaderWord + @" ");

                            if (PfTOptions.ShowHeaderNumber)
                                sb.Append(messageNumber.ToString() + ". ");

                            // StandardShortDateSenderName and SortableDateSenderName give the same
                            // order here; they differ only in how DateForMessageHeader formats the
                            // date.
                            if (PfTOptions.SelectedHeaderFormat == PfTOptions.FileNameOption.StandardShortDateSenderName)
                            {
                                sb.Append(DateForMessageHeader(dtSentOn));
                                sb.Append(@" - ");
                                sb.Append(sender);
                            }
                            else if (PfTOptions.SelectedHeaderFormat == PfTOptions.FileNameOption.SenderNameStandardShortDate)
                            {
                                sb.Append(sender);
                                sb.Append(@" - ");
                                sb.Append(DateForMessageHeader(dtSentOn));
                            }
                            else if (PfTOptions.SelectedHeaderFormat == PfTOptions.FileNameOption.SortableDateSenderName)
                            {
                                sb.Append(DateForMessageHeader(dtSentOn));
                                sb.Append(@" - ");
                                sb.Append(sender);
                            }

                            // A header format not tested above leaves only the word and number.
                            break;

                        case PfTOptions.FileOrganisation.EachSelectedMessageInSeparateFile:

                            // In one-file-per-message mode the header word, number and sender are
                            // left out.
                            sb.Append(DateForMessageHeader(dtSentOn));

                            break;
                    }
                }
            }

            return sb.ToString();
        }

        /// <summary>
        /// The two standard formats both use Utils.DateTimeAsStringInLocalFormat; the sortable
        /// format builds year, month, day, hour and minute itself. Any other format value gives an
        /// empty string.
        /// </summary>
        private static string DateForMessageHeader(DateTime dtSentOn)
        {
            StringBuilder sb = new StringBuilder();

            if (PfTOptions.SelectedHeaderFormat == PfTOptions.FileNameOption.StandardShortDateSenderName)
            {
                sb.Append(Utils.DateTimeAsStringInLocalFormat(dtSentOn));
            }
            else if (PfTOptions.SelectedHeaderFormat == PfTOptions.FileNameOption.SenderNameStandardShortDate)
            {
                sb.Append(Utils.DateTimeAsStringInLocalFormat(dtSentOn));
            }
            else if (PfTOptions.SelectedHeaderFormat == PfTOptions.FileNameOption.SortableDateSenderName)
            {
                // The parts are zero padded. For example, month 7, day 3 and time 9:05 come
                // out as "07-03  09:05" after the year, so text order and date order agree.
                sb.Append(dtSentOn.Year.ToString());
                sb.Append(@"-");
                sb.Append(dtSentOn.Month.ToString("00"));
                sb.Append(@"-");
                sb.Append(dtSentOn.Day.ToString("00"));
                // Two spaces separate the date from the time.
                sb.Append("  ");
                sb.Append(dtSentOn.Hour.ToString("00"));
                sb.Append(@":");
                sb.Append(dtSentOn.Minute.ToString("00"));
            }

            return sb.ToString();
        }

        /// <summary>
        /// Returns the attribute text name="..." for messages, whatever the file organisation. For
        /// attachments it returns "Attachment_" plus the name and validated sender and date,
        /// without the name= wrapper or quotes. An organisation value other than the two listed
        /// returns an empty string.
        /// </summary>
        private static string BookmarkName(bool isAttachment, string attachmentName,
                                DateTime dtSentOn,
                                int messageIndex, string sender)
        {
            string bookMarkName = string.Empty;

            if (isAttachment)
            {
                bookMarkName = @"Attachment_" + attachmentName + SenderAndDateAsBookmarkText(sender, dtSentOn);
            }
            else
            {
                switch (PfTOptions.SelectedFileOrganisation)
                {
                    case PfTOptions.FileOrganisation.AllSelectedMessageInSingleFile:

                        bookMarkName = "name=" + Microsoft.VisualBasic.Strings.Chr(34) + SenderAndDateAsBookmarkText(sender, dtSentOn) + Microsoft.VisualBasic.Strings.Chr(34);

                        break;

                    case PfTOptions.FileOrganisation.EachSelectedMessageInSeparateFile:

                        bookMarkName = "name=" + Microsoft.VisualBasic.Strings.Chr(34) + SenderAndDateAsBookmarkText(sender, dtSentOn) + Microsoft.VisualBasic.Strings.Chr(34);

                        break;
                }
            }

            return bookMarkName;
        }

        /// <summary>
        /// Returns either nothing or the start of a style attribute, style=" followed by
        /// page-break-before: always; with no closing quote. The caller or styleForPageHeading
        /// closes it. PDF and Word output never get the CSS break, even when Output reports that
        /// one is needed.
        /// </summary>
        private static string PageHeaderStyleWithPageBreakBeforeIfRequired(int zeroBasedMessageIndex)
        {
            if (Output.PageBreakIsRequiredBeforeMessage(zeroBasedMessageIndex))
            {
                if (PfTOptions.SelectedOutputType == PfTOptions.OutputType.PDF
                    || PfTOptions.SelectedOutputType == PfTOptions.OutputType.Word)
                {
                    return string.Empty;
                }
                else
                {
                    return @"style=" + Strings.Chr(34) + @"page-break-before: always; ";
                }
            }
            else
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Formats the sender, sent time, To, Subject, optional CC, BCC, attachments and categories
        /// of an Outlook item as a 10pt Tahoma span. HTML-format items get bold labels. Any
        /// exception goes to ErrorHandler and the method returns the single letter M, so callers
        /// get a short string rather than an exception.
        /// </summary>
        public static string GetEmailProperties(MailItem oMail)
        {
            try
            {
                string strSender = string.Empty;

                // A delegate-sent item shows the name it was sent on behalf of; when that is empty
                // or equals SenderName, SenderName is used.
                if (!string.IsNullOrEmpty(oMail.SentOnBehalfOfName) && oMail.SenderName != oMail.SentOnBehalfOfName)
                {
                    strSender = oMail.SentOnBehalfOfName;
                }
                else
                {
                    strSender = oMail.SenderName;
                }

                // Every header field is encoded before it goes into the markup, so angle brackets
                // in names or subjects can't form tags; the attachment links come encoded.
                strSender = WebUtility.HtmlEncode(strSender);

                // Long date and short time follow the current culture's formats.
                string sentOn = string.Format("{0} {1}", oMail.SentOn.ToLongDateString(), oMail.SentOn.ToShortTimeString());

                string to = WebUtility.HtmlEncode(oMail.To);

                string strSubject = WebUtility.HtmlEncode(oMail.Subject);

                string cc = WebUtility.HtmlEncode(oMail.CC);

                string bcc = WebUtility.HtmlEncode(oMail.BCC);

                StringBuilder hdrBuilder = new StringBuilder();

                // Display names come from Mail.AttachmentDisplayNames and go into the markup
                // without further encoding.
                string attachmentString = Mail.AttachmentDisplayNames(oMail);

                // HTML bodies get bold labels. The plain branch writes none. Both close their span.
                if (oMail.BodyFormat == OlBodyFormat.olFormatHTML)
                {
                    hdrBuilder.AppendLine(strTahomaStyleFontSize10SpanStart);
                    hdrBuilder.AppendLine(string.Format("<B>From:</B> {0}<BR/>", strSender));
                    hdrBuilder.AppendLine(string.Format("<B>Sent:</B> {0}<BR/>", sentOn));
                    hdrBuilder.AppendLine(string.Format("<B>To:</B> {0}<BR/>", to));                    
                    hdrBuilder.AppendLine(string.Format("<B>Subject:</B> {0}<BR/>", strSubject));
                    if (!string.IsNullOrEmpty(oMail.CC))
                    {
                        hdrBuilder.AppendLine(string.Format("<B>CC:</B> {0}<BR/>", cc));
                    }
                    if (!string.IsNullOrEmpty(oMail.BCC))
                    {
                        hdrBuilder.AppendLine(string.Format("<B>BCC:</B> {0}<BR/>", bcc));
                    }

                    // In the HTML branch a blank line separates the address fields from
                    // attachments and categories.
                    hdrBuilder.AppendLine(@"<BR/>");

                    if (!string.IsNullOrEmpty(attachmentString))
                    {
                        hdrBuilder.AppendLine(string.Format("<B>Attachments:     </B>{0}<BR/>", attachmentString));
                    }
                    if (!string.IsNullOrEmpty(oMail.Categories))
                    {
                        hdrBuilder.AppendLine(@"<B>Categories:     </B>" + WebUtility.HtmlEncode(oMail.Categories) + "<BR/>");
                    }

                    hdrBuilder.AppendLine(strSpanEnd);
                }
                else
                {
                    hdrBuilder.AppendLine(strTahomaStyleFontSize10SpanStart);
                    hdrBuilder.AppendLine(string.Format("From: {0}<BR/>", strSender));
                    hdrBuilder.AppendLine(string.Format("Sent: {0}<BR/>", sentOn));
                    hdrBuilder.AppendLine(string.Format("To: {0}<BR/>", to));                    
                    hdrBuilder.AppendLine(string.Format("Subject: {0}<BR/>", strSubject));
                    if (!string.IsNullOrEmpty(oMail.CC))
                    {
                        hdrBuilder.AppendLine(string.Format("CC: {0}<BR/>", cc));
                    }
                    if (!string.IsNullOrEmpty(oMail.BCC))
                    {
                        hdrBuilder.AppendLine(string.Format("BCC: {0}<BR/>", bcc));
                    }

                    // The plain branch tests the Outlook attachment count instead of the display
                    // string, so the label appears whenever the item has attachments.
                    if (oMail.Attachments.Count > 0)
                    {
                        hdrBuilder.AppendLine(string.Format("Attachments:     {0}<BR/>", attachmentString));
                    }
                    if (!string.IsNullOrEmpty(oMail.Categories))
                    {
                        hdrBuilder.AppendLine(@"Categories:     " + WebUtility.HtmlEncode(oMail.Categories) + "<BR/>");
                    }

                    hdrBuilder.AppendLine(strSpanEnd);
                }
                return hdrBuilder.ToString();
            }
            catch (System.Exception ex)
            {
                ErrorHandler.Handle(ex, string.Empty, string.Empty);
                // M is the whole return value on failure; no partial header is returned.
                return "M";
            }
        }

        /// <summary>
        /// Returns a complete HTML document for the cover. An optional company name line comes
        /// first, then the title as H1, the introduction text, and the summary table between two
        /// grey rules. Company name, title and introduction are inserted as given, without
        /// encoding, so any markup in them takes effect.
        /// </summary>
        public static string GetCoverPage()
        {
            // This method returns a string containing the cover page boilerplate 
            // text. It is part of the required file for Word

            StringBuilder sb = new StringBuilder();

            string titleHtml = string.Empty;

            sb.Append(htmlHtmlDefault);
            sb.Append(htmlHeadDefault);

            sb.Append(@"<BODY>");
            sb.AppendLine(strTahomaStyleFontSize10SpanStart);

            if (PfTOptions.ShowCompanyName)
            {
                // The company line is written only when the option is on and the name is
                // non-empty.
                if (!string.IsNullOrEmpty(PfTOptions.CompanyName))
                {
                    titleHtml = @"<center><font size=" + Strings.Chr(34) + "4" + Strings.Chr(34) + ">" + PfTOptions.CompanyName + @"</center>";
                    sb.AppendLine(titleHtml);
                }
            }

            sb.AppendLine(@"<center><H1>" + PfTOptions.SelectedTitleText + @"</H1></center>");

            // Start font size
            sb.AppendLine(@"<font size=" + Strings.Chr(34) + "3" + Strings.Chr(34) + ">");

            sb.AppendLine(@"<BR><BR>");

            sb.AppendLine(PfTOptions.SelectedIntroText);

            sb.AppendLine(@"<hr style=" + Strings.Chr(34) + "height: '10'; text-align: 'left'; color: 'gray'; width: '100%'" + Strings.Chr(34) + "> ");
            sb.AppendLine(GetSummaryTable());

            sb.AppendLine(@"<hr style=" + Strings.Chr(34) + "height: '10'; text-align: 'left'; color: 'gray'; width: '100%'" + Strings.Chr(34) + "> ");
            sb.AppendLine(@"<BR><BR>");

            return sb.ToString() + @"</BODY></HTML>";
        }

        /// <summary>
        /// Writes the Message List anchor heading, then a table with one row per row of the sorted
        /// view. Only message rows take a number, counting from 1; attachment rows leave the number
        /// cell empty and do not advance the count. For example, message, attachment, message gives
        /// 1, blank, 2.
        /// </summary>
        private static string GetSummaryTable()
        {
            StringBuilder sb = new StringBuilder();

            AddHeadingForMessageListAsNamedAnchorBookmark(sb);

            // We cannot set table font size with styles so use it!!
            string strFontSize = OptionalFontSize();

            // We cannot set table font size with styles
            sb.Append(@"<table width=100% cellspacing=" + Strings.Chr(34) + @" 10" + Strings.Chr(34)
                + @" style = " + Strings.Chr(34) + @"" + strFontSize + @" font-family:Calibri,Verdana,sans-serif" + Strings.Chr(34) + ">");

            sb.Append(@"<tbody>");

            // Table Column Headings
            AddTableHeadingsRow(sb);

            // Counter makes sense for attachments as well as emails - a single message number sequence
            int intMessageNumber = 1;

            foreach (DataRowView drvMessage in SelectedCorrespondence.dsCorrespondence.SortedMessagesDataView())
            {
                if (drvMessage["To"].ToString().StartsWith("Attachment"))
                {
                    AddTableRowForAttachment(sb, drvMessage);
                }
                else
                {
                    // Create bookmark name with validated real name and date as required - see function below
                    AddTableRowForMessage(sb, intMessageNumber, drvMessage);

                    intMessageNumber++;
                }
            }

            sb.Append(@"</tbody>");

            sb.Append(@"</table>");

            // Closes the font element opened in GetCoverPage before the table was added.
            sb.AppendLine(@"</font>");

            return sb.ToString();
        }

        /// <summary>
        /// Maps the cover table size setting "8", "10", "12" or "14" to a px font-size declaration;
        /// "Auto" and any other value give an empty string, leaving the inherited size.
        /// </summary>
        private static string OptionalFontSize()
        {
            string fontSizeChosen = string.Empty;

            switch (PfTOptions.CoverTableFontSize)
            {
                case "Auto":
                    // Do not add any tags fo font size - let it take the current style size
                    break;

                case "8":
                    fontSizeChosen = @"font-size: 8px;";
                    break;

                case "10":

                    fontSizeChosen = @"font-size: 10px;";

                    break;

                case "12":
                    fontSizeChosen = @"font-size: 12px;";

                    break;

                case "14":
                    fontSizeChosen = @"font-size: 14px;";
                    break;
            }

            return fontSizeChosen;
        }

        /// <summary>
        /// The anchor name MessageList is the target of HTMLHyperlinkBackToMessageList, so renaming
        /// it here would break every back link.
        /// </summary>
        private static void AddHeadingForMessageListAsNamedAnchorBookmark(StringBuilder sb)
        {
            sb.Append(@"<BR>");

            string strBookmarkName = "name=" + Microsoft.VisualBasic.Strings.Chr(34) + "MessageList" + Microsoft.VisualBasic.Strings.Chr(34);

            sb.Append(@"<H2 style=" + Microsoft.VisualBasic.Strings.Chr(34) + styleForMessageListHeading + Microsoft.VisualBasic.Strings.Chr(34) + "><a " + strBookmarkName + "> Message List </a></H2>");
        }

        private static void AddTableHeadingsRow(StringBuilder sb)
        {
            sb.AppendLine(@"<tr> ");
            sb.Append(@"<th> Number </th >");
            sb.Append(@"<th> Date </th >");
            sb.Append(@"<th> From </th >");
            sb.Append(@"<th> To </th >");
            sb.Append(@"<th> Subject </th >");
            sb.Append(@"</tr>");
        }

        /// <summary>
        /// Writes one table row: the number cell, the date as short date "at" short time in the
        /// current culture, then encoded From, To and Subject.
        /// </summary>
        private static void AddTableRowForMessage(StringBuilder sb, int messageNumber, DataRowView drvMessage)
        {
            // This name will not be identical unless we do certain things
            string hyperlinkName = CssId(SenderAndDateAsBookmarkText(drvMessage["From"].ToString(), (DateTime)drvMessage["SentOn"]));

            // This name will not be identical unless we do certain other things
            string bookMarkName = BookmarkName(false, string.Empty, (DateTime)drvMessage["SentOn"],
                messageNumber, drvMessage["From"].ToString()); ;

            sb.Append(@"<tr><td>");

            AddMessageNumberCell(sb, messageNumber, drvMessage, bookMarkName);

            sb.Append(@"</td><td>");
            sb.Append(string.Format("{0:d} at {0:t}", drvMessage["SentOn"]));
            sb.Append(@"</td><td>");
            sb.Append(WebUtility.HtmlEncode(drvMessage["From"].ToString()));
            sb.Append(@"</td><td>");
            sb.Append(WebUtility.HtmlEncode(drvMessage["To"].ToString()));
            sb.Append(@"</td><td>");
            sb.Append(WebUtility.HtmlEncode(drvMessage["Subject"].ToString()));
            sb.Append(@"</td></tr>");
        }

        /// <summary>
        /// Attachment rows leave the number, date and From cells empty and show only the encoded To
        /// and Subject.
        /// </summary>
        private static void AddTableRowForAttachment(StringBuilder sb, DataRowView drvMessage)
        {
            string strBookmarkName = WordUtils.ValidatedBookmarkName("Attachment:_" + drvMessage["Subject"].ToString());

            // Remove all the prefixing to make this work with the id properly

            string hyperlinkName = CssId(@"Attachment:_" + drvMessage["Subject"].ToString());

            sb.Append(@"<tr><td>");
            sb.Append(@"</td><td>");
            sb.Append("");
            sb.Append(@"</td><td>");
            sb.Append("");
            sb.Append(@"</td><td>");
            sb.Append(WebUtility.HtmlEncode(drvMessage["To"].ToString()));
            sb.Append(@"</td><td>");
            sb.Append(WebUtility.HtmlEncode(drvMessage["Subject"].ToString()));
            sb.Append(@"</td></tr>");
        }

        /// <summary>
        /// With hyperlinks on, the number becomes a link whose unquoted href is # plus the
        /// validated sender-and-date text, which is the same text BookmarkName puts in the
        /// heading's name attribute. The number is shown between two dots on each side, so message
        /// 3 reads ..3..; with links off the bare number is written.
        /// </summary>
        private static void AddMessageNumberCell(StringBuilder sb, int messageNumber, DataRowView drvMessage, string bookmarkText)
        {
            if (PfTOptions.AddHyperlinks)
            {
                // Do not include the 0 at the start - not sure why but it causes reports to be totally empty in Word
                // Do not include the -NN.
                // Do replace any dash or space with email
                // Only first " is changed as the "#" throws a spanner into the hyperlink name anyway

                // Removed the # for attachments when sender taken from associated email

                string hyperlinkToMessage = "<a href = #" + SenderAndDateAsBookmarkText(drvMessage["From"].ToString(), (DateTime)drvMessage["SentOn"]) + ">.." + messageNumber.ToString() + "..</a>";
                sb.Append(hyperlinkToMessage);
            }
            else
            {
                sb.Append(messageNumber.ToString());
            }
        }

        /// <summary>
        /// Joins the sender and the local-format date with one space, date first when the
        /// DDMMYYYYSenderName option is chosen and sender first otherwise.
        /// </summary>
        private static string SenderAndDateForBookmark(string sender, DateTime dtSentOn)
        {
            StringBuilder sb = new StringBuilder();

            if (PfTOptions.SelectedBookmarkOption == PfTOptions.BookMarkOption.DDMMYYYYSenderName)
            {
                sb.Append(Utils.DateTimeAsStringInLocalFormat(dtSentOn));
                sb.Append(" ");
                sb.Append(sender);
            }
            else
            {
                sb.Append(sender);
                sb.Append(" ");
                sb.Append(Utils.DateTimeAsStringInLocalFormat(dtSentOn));
            }

            return sb.ToString();
        }

        /// <summary>
        /// For the same inputs it produces exactly the text of SenderAndDateForBookmark.
        /// </summary>
        private static string SenderAndDateForHeader(string sender, DateTime dtSentOn)
        {
            StringBuilder sb = new StringBuilder();

            // Just like name for bookamrk at the moment

            if (PfTOptions.SelectedBookmarkOption == PfTOptions.BookMarkOption.DDMMYYYYSenderName)
            {
                sb.Append(Utils.DateTimeAsStringInLocalFormat(dtSentOn));
                sb.Append(" ");
                sb.Append(sender);
            }
            else
            {
                sb.Append(sender);
                sb.Append(" ");
                sb.Append(Utils.DateTimeAsStringInLocalFormat(dtSentOn));
            }

            return sb.ToString();
        }

        /// <summary>
        /// Both the link in the summary table and the named anchor on the heading come from this
        /// method, so they match only while they are fed the same From and SentOn values.
        /// </summary>
        private static string SenderAndDateAsBookmarkText(string sender, DateTime dtSentOn)
        {
            // Start with the real user name and date
            string bookmarkText = SenderAndDateForBookmark(sender, dtSentOn);

            bookmarkText = WordUtils.ValidatedBookmarkName(bookmarkText);
            return bookmarkText;
        }

        /// <summary>
        /// Returns a complete id="..." attribute; the identifier is HTML-encoded so quotes or
        /// ampersands cannot end the attribute early.
        /// </summary>
        private static string CssId(string name)
        {
            string cssName = ValidatedCssIdentifier(name);

            // Put quotes around it
            cssName = "id=" + Microsoft.VisualBasic.Strings.Chr(34) + WebUtility.HtmlEncode(cssName) + Microsoft.VisualBasic.Strings.Chr(34);

            return cssName;
        }

        /// <summary>
        /// Replaces spaces and dots with underscores, then tests the result against the identifier
        /// pattern. The pattern is not anchored, so any string holding a letter or underscore
        /// anywhere passes and is returned whole. For example "Team 7/3" becomes "Team_7/3"
        /// unchanged apart from the underscore. Only strings without an ASCII letter or underscore
        /// reach the character filter.
        /// </summary>
        private static string ValidatedCssIdentifier(string draftName)
        {
            string validatedBookmarkName = string.Empty;

            // Make sure there are not spaces - name is made up of NAME_DATE i.e. no quotes
            // and there is not the chance of a # sign which you get becuase of MSG.1.EMAIL with .s
            draftName = draftName.Replace(" ", "_");
            draftName = draftName.Replace(".", "_");

            if (Regex.IsMatch(draftName, @"-?[_a-zA-Z]+[_a-zA-Z0-9-]*"))
            {
                validatedBookmarkName = draftName;

                return validatedBookmarkName;
            }
            else
            {
                // We cannot make any assumption about the incoming bookmark name (which
                // is sender + date) so we need to check the chars one by one

                StringBuilder sbBookmarkName = new StringBuilder();

                foreach (var character in draftName)
                {
                    // Char.IsLetterOrDigit accepts Unicode letters and digits as well as ASCII;
                    // every other character except underscore and hyphen is dropped, so input made
                    // only of other characters gives an empty string.
                    if (Char.IsLetterOrDigit(character) || (character.ToString()) == "_" || (character.ToString()) == "-")
                    {
                        sbBookmarkName.Append(character);
                    }
                }

                draftName = sbBookmarkName.ToString();

                validatedBookmarkName = draftName;

                return validatedBookmarkName;
            }
        }
    }
}
