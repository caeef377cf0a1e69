/*
 * Turns the selected correspondence into output files (HTML, Word or PDF) in a folder the user
 * picks, and prints it through a WebBrowser control or the shell's print verb. AsFile is the entry
 * point: it shows any licence warning, resolves the output folder, copies attachments, and then
 * builds either one combined document or one file per message. Word and PDF output drive a Word
 * automation instance that imports HTML written to the AppData folder, so every Word-based path
 * writes an HTML working file before Word reads it. All state lives in static fields, mainly the
 * chosen folder and the feedback label, which AsFile must set before the helpers that read them
 * run.
 */
namespace CyviTia.AddinUtils
{
    using System;
    using System.Text;
    using System.Windows.Forms;
    using Word = Microsoft.Office.Interop.Word;
    using Microsoft.VisualBasic.FileIO;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Diagnostics;
    using System.IO;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Routines for creating and saving the HTML file
    /// </summary>
    public static class Output
    {
        /// <summary>
        /// String constants used for setting .ini option values and creating interface objects.
        /// </summary>
        public static string strSelectedMessagesWithAllAttachments = "Selected messages + all attachments";
        /// <summary>
        /// Label text for the "without attachments" choice; like its neighbours it is public and
        /// mutable, so other code can read or replace it.
        /// </summary>
        public static string strSelectedMessagesWithoutAttachments = "Selected messages (without attachments)";
        /// <summary>
        /// Label text for the choice where only attachments that are themselves selected go with
        /// the selected messages.
        /// </summary>
        public static string strSelectedMessagesWithSelectedAttachments = "Selected messages + selected attachments";

        /// <summary>
        /// Set by UserHasSelectedOutputFolder at the start of each AsFile run. Almost every output
        /// helper reads it, so none of them gives a usable path before that method has returned
        /// true.
        /// </summary>
        static string UserSelectedOutputFolderPath = string.Empty;
        /// <summary>
        /// Title-based output path without an extension. It is set only for single-file output and
        /// receives ".html", ".pdf" or ".doc" in ProcessAsSingleFile.
        /// </summary>
        static string OutputFileNameWithPathWithoutExtension = string.Empty;
        /// <summary>
        /// Full single-file output path. It drives the HTML and PDF writes and the final log line;
        /// the Word branch builds its own name.
        /// </summary>
        static string OutputFileNameWithPath = string.Empty;
        /// <summary>
        /// Given the same value as the user's folder when a folder is accepted. The multi-file
        /// cover page is written here.
        /// </summary>
        public static string TempWorkingFolderPath = string.Empty;

        static string filePathToHtmlTextInAppData = String.Empty;

        // Used to feed back progress to user
        static Label feedbackLabel;


        /// <summary>
        /// Save as a file.
        /// </summary>
        public static void AsFile(string htmlText, Label lblfeedback)
        {
            // The warning comes before any folder prompt. With no output allowed, the flow still
            // continues; the per-message licence check then skips every message, but a cover page
            // can still be produced.
            WarnAboutOutputLimitationIfAppropriate();

            // Parameters
            feedbackLabel = lblfeedback;

            // Proceed to create file
            // Establish output path
            if (UserHasSelectedOutputFolder())
            {
                // Attachments are copied before the dataset's attachment file names are updated
                // for separate-file output, so the copy works from the names as they stood on
                // entry.
                CopyAttachmentsToOutputFolder();
                if (PfTOptions.SelectedFileOrganisation == PfTOptions.FileOrganisation.EachSelectedMessageInSeparateFile)
                {
                    // Only the per-message layout renames attachments. In single-file output they
                    // keep their original file names, matching OutputPathForAttachment.
                    SelectedCorrespondence.dsCorrespondence.UpdateAttachmentFileNamesToReflectSelectedFileFormat();
                }
                switch (PfTOptions.SelectedFileOrganisation)
                {
                    case PfTOptions.FileOrganisation.AllSelectedMessageInSingleFile:
                        // The folder and the cleaned title give the extensionless base name. For
                        // example, folder C:\Out with title "Case notes" becomes C:\Out\Case
                        // notes, assuming the cleaner leaves those characters alone.
                        OutputFileNameWithPathWithoutExtension = Output.UserSelectedOutputFolderPath + @"\" + Utils.GetFilenameWithoutIllegalCharacters(PfTOptions.SelectedTitleText);
                        ProcessAsSingleFile(htmlText);
                        break;

                    case PfTOptions.FileOrganisation.EachSelectedMessageInSeparateFile:
                        // Separate-file output takes no htmlText. Each message's HTML is rebuilt
                        // from its dataset row instead.
                        ProcessAsMultipleFiles();
                        break;
                }
                // Collecting twice, with a wait for finalizers in between, lets objects whose
                // finalizers ran on the first pass be reclaimed on the second. This is the usual
                // way to free lingering COM wrappers left over from Word automation.
                System.GC.Collect();
                System.GC.WaitForPendingFinalizers();
                System.GC.Collect();
                System.GC.WaitForPendingFinalizers();

                // An empty string resets the feedback label to transparent and blank once all
                // output is done.
                FeedbackAndLog(string.Empty);
            }
        }

        /// <summary>
        /// Chooses one of two warnings from the licence state. An unlimited licence shows nothing.
        /// </summary>
        public static void WarnAboutOutputLimitationIfAppropriate()
        {
            if (PfTOptions.SetOutputAllowedByLicenceAndOutputType == PfTOptions.OutputAllowed.Limited)
            {
                WarnAboutOutputLimitations();
            }
            else if (PfTOptions.SetOutputAllowedByLicenceAndOutputType == PfTOptions.OutputAllowed.None)
            {
                WarnEvaluationOver();
            }
        }

        /// <summary>
        /// Shows the evaluation-mode notice with a link to buy a licence.
        /// </summary>
        private static void WarnAboutOutputLimitations()
        {
            // While evaluating output is limited to one message file and 
            // perhaps a cover 
            int evalsUsedCount = RegManager.IntFromRegValue(RegManager.RegKeyEvalsUsed);
            // The shown count is one more than the stored registry value, so it counts the output
            // about to be made. The incremented number is used only in the message and is not
            // written back here.
            evalsUsedCount++;

            StringBuilder sb = new StringBuilder();
            // The limit of 10 is fixed text in the message, not a value read from settings.
            sb.AppendLine("You have used " + evalsUsedCount.ToString() + " of your 10 prints or outputs to file.");
            sb.AppendLine();
            sb.Append("While in evaluation mode output is limited to a cover sheet (if you have opted to include one)");
            sb.AppendLine(" and the first message.");
            sb.AppendLine();
            sb.Append("You can view the whole of the output in the Preview tab of the main PfT window, ");
            sb.AppendLine("but you cannot print or save the whole thing without a licence.");
            sb.AppendLine();
            sb.AppendLine("Once you have bought a licence and Registered it on this computer all restrictions will be removed.");

            // The two trailing zeros are passed as they stand to FormUtils.MessageWithLink.
            FormUtils.MessageWithLink("Print for Trial Evaluation", sb.ToString(), "How to buy a licence", "http://licence-shop.example/buy/", 0, 0);
        }

        /// <summary>
        /// Shown when the licence allows no output. The caller does not stop afterwards.
        /// </summary>
        private static void WarnEvaluationOver()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("You have used all of the 10 prints or outputs to file allowed during evaluation.");
            sb.AppendLine();
            sb.Append("You can view your output in the Preview tab of the main PfT window, ");
            sb.AppendLine("but you cannot print or save it without a licence.");
            sb.AppendLine();
            sb.AppendLine("Once you have bought a licence and Registered it on this computer all restrictions will be removed.");

            FormUtils.MessageWithLink("Print for Trial Evaluation", sb.ToString(), "How to buy a licence", "https://licence-shop.example/buy/", 0, 0);
        }

        /// <summary>
        /// Resolves the output folder and prepares it. A false result makes AsFile do nothing
        /// further.
        /// </summary>
        static bool UserHasSelectedOutputFolder()
        {
            // The result is empty when the user cancels the folder browser, including after
            // declining a saved folder.
            UserSelectedOutputFolderPath = OutputPathSelectedByUser();
            Log.Record("UserSelectedOutputFolderPath: " + UserSelectedOutputFolderPath);
            // An empty path ends the run before any file is touched.
            if (string.IsNullOrEmpty(UserSelectedOutputFolderPath)) return false;
            else
            {
                // The folder is checked only after it is chosen, so the user can clear old output
                // before new files are written. Files they keep later trigger the name-clash
                // handling.
                CheckFolderForFilesAndOfferUserChanceToDeleteThem();
                // The working folder is the same folder, so cover pages for separate-file output
                // land beside the message files.
                TempWorkingFolderPath = UserSelectedOutputFolderPath;
                return true;
            }
        }

        /// <summary>
        /// Writes the combined HTML to AppData, then produces the one output file in the selected
        /// format and resets the log with the final path.
        /// </summary>
        private static void ProcessAsSingleFile(string htmlText)
        {
            // Create path and file name for temporary files in AppData
            SaveHtmlTextToAppData(htmlText);

            // An output type outside these three cases produces no file, yet still reaches the log
            // line below.
            switch (PfTOptions.SelectedOutputType)
            {
                case PfTOptions.OutputType.HTML:
                    // HTML output keeps the caller's complete HTML as it is. The Word and PDF
                    // branches instead rebuild the document from the dataset rows.
                    OutputFileNameWithPath = OutputFileNameWithPathWithoutExtension + ".html";
                    ProcessAsSingleHtmlFile(OutputFileNameWithPath, htmlText);
                    break;

                case PfTOptions.OutputType.PDF:
                    // The PDF is written at this path, while the intermediate .doc is named
                    // separately inside ProcessAsSinglePdfFile.
                    OutputFileNameWithPath = OutputFileNameWithPathWithoutExtension + ".pdf";
                    ProcessAsSinglePdfFile(OutputFileNameWithPath);
                    break;

                case PfTOptions.OutputType.Word:
                    // For Word, this value only feeds the log line. ProcessAsSingleWordFile builds
                    // its own path from the title plus ".doc".
                    OutputFileNameWithPath = OutputFileNameWithPathWithoutExtension + ".doc";
                    ProcessAsSingleWordFile();
                    break;
            }
            // The log is cleared after output, so it holds only the final path from this point on.
            Log.Clear();
            Log.Record("Output created at " + OutputFileNameWithPath);
        }

        /// <summary>
        /// Writes the HTML to the chosen path and opens it with the shell's default handler for
        /// .html files.
        /// </summary>
        private static void ProcessAsSingleHtmlFile(string userDefinedOutputPath, string htmlText)
        {
            FeedbackAndLog("Writing HTML to file.");
            // Write errors are logged inside WriteTextToFile, not thrown. The existence check
            // below stands in for a success check.
            WriteTextToFile(htmlText, userDefinedOutputPath);
            if (File.Exists(userDefinedOutputPath))
            {
                try
                {
                    FeedbackAndLog("Starting browswer to view HTML file.");
                    // Opening goes through the shell's file association. A missing association or
                    // launch failure is only logged, and the file stays saved.
                    System.Diagnostics.Process.Start(userDefinedOutputPath);
                }
                catch (Exception ex)
                {
                    Log.Error(ex, " outputPath: " + userDefinedOutputPath);
                }
            }
        }

        /// <summary>
        /// Builds the combined Word document, then exports it as PDF to outputPath.
        /// </summary>
        private static void ProcessAsSinglePdfFile(string outputPath)
        {
            FeedbackAndLog("Creating Word application");
            Word.Application oWord = null;
            Word.Document oDoc = null;
            try
            {
                // Create a word document by taking the elements one at a time
                oWord = new Word.Application();

                FeedbackAndLog("Creating new Word document");

                // The intermediate document is a .doc in the output folder, named from the title
                // with ".doc" added before cleaning. It is saved there at creation and stays on
                // disk after the export.
                string fileName = UserSelectedOutputFolderPath + @"\" + Utils.GetFilenameWithoutIllegalCharacters(PfTOptions.SelectedTitleText + ".doc");
                // The builder adds the cover page, messages and attachments in sent order, obeying
                // licence limits and page-break options.
                oDoc = ProcessAsSingleWordFileWithAttachments(oWord, fileName);
                // Paragraph spacing is normalised and page numbers are optionally added before
                // export, so the PDF matches the Word output path.
                oDoc = WordUtils.DocumentWithSingleSpacingAndSpaceBeforeAndAfterParagraphsRemoved(oDoc);
                if (PfTOptions.ShowPageNumbering)
                {
                    oDoc = WordUtils.AddPageNumbersToDoc(oDoc, PfTOptions.SelectedTitleText);
                }
                FeedbackAndLog("Exporting PDF document from Word");
                // The third argument (open after export) is true here, so the PDF viewer opens on
                // success. The per-message CreatePdfFile passes false.
                oDoc.ExportAsFixedFormat(outputPath, Word.WdExportFormat.wdExportFormatPDF, true, Word.WdExportOptimizeFor.wdExportOptimizeForPrint, Word.WdExportRange.wdExportAllDocument, 1, 1, Word.WdExportItem.wdExportDocumentContent, false, true, Word.WdExportCreateBookmarks.wdExportCreateWordBookmarks, true, true, false, Type.Missing);
                // The document is closed without saving, because only the exported PDF is wanted.
                // Quit then ends the Word instance created above (the catch ends it after an
                // error); the finally block only releases the managed references.
                oDoc.Close(false, Type.Missing, Type.Missing);
                // Quit comes after Close, so Word is not asked about an unsaved document.
                oWord.Quit(Type.Missing, Type.Missing, Type.Missing);
            }
            catch (Exception ex)
            {
                Log.Error(ex);
                // Errors are logged, not shown. The user then gets no file and no message beyond
                // the log.
                if (oWord != null) oWord.Quit(false, Type.Missing, Type.Missing);
            }
            finally
            {
                // Releasing the wrappers after Quit drops the runtime's references, so the Word
                // process can end.
                if (oDoc != null) if (Marshal.IsComObject(oDoc)) Marshal.ReleaseComObject(oDoc);
                if (oWord != null) if (Marshal.IsComObject(oWord)) Marshal.ReleaseComObject(oWord);
            }
        }

        /// <summary>
        /// Builds the combined document, saves it, and hands the still-running Word window to the
        /// user.
        /// </summary>
        private static void ProcessAsSingleWordFile()
        {
            Word.Application oWord = null;
            Word.Document oDoc = null;
            try
            {
                FeedbackAndLog("Creating Word application");
                oWord = new Word.Application();
                // The name cleaner receives the title with ".doc" already attached, so the
                // extension goes through the same cleaning as the title.
                string outputFullName = UserSelectedOutputFolderPath + @"\" + Utils.GetFilenameWithoutIllegalCharacters(PfTOptions.SelectedTitleText + ".doc");

                FeedbackAndLog("Creating new Word document: " + outputFullName);
                // The builder has already saved an empty document at this path. The SaveAs below
                // overwrites it with the finished content.
                oDoc = ProcessAsSingleWordFileWithAttachments(oWord, outputFullName);
                oDoc = WordUtils.DocumentWithSingleSpacingAndSpaceBeforeAndAfterParagraphsRemoved(oDoc);
                if (PfTOptions.ShowPageNumbering)
                {
                    oDoc = WordUtils.AddPageNumbersToDoc(oDoc, PfTOptions.SelectedTitleText);
                }
                // A second save is needed because page numbering and spacing changes come after
                // the builder's initial save.
                oDoc.SaveAs(outputFullName);

                FeedbackAndLog("Opening Word document: " + UserSelectedOutputFolderPath);
                // Showing Word leaves it running for the user. The finally block releases only the
                // references and does not quit, unlike the PDF path.
                oWord.Visible = true;
            }
            catch (Exception ex)
            {
                // The hidden Word is quit without saving, so it is not left running.
                if (oWord != null) oWord.Quit(false, Type.Missing, Type.Missing);
                // The prefix test matches Word's exact English message text. Any other failure,
                // including the same error in another language, is only logged.
                if (ex.Message.StartsWith("Word cannot save this file because it is already open elsewhere."))
                {
                    MessageBox.Show(ex.Message, "Print for Trial");
                }
                else
                {
                    Log.Error(ex);
                }
            }
            finally
            {
                if (oDoc != null)
                {
                    if (Marshal.IsComObject(oDoc)) Marshal.ReleaseComObject(oDoc);
                }
                if (oWord != null)
                {
                    if (Marshal.IsComObject(oWord)) Marshal.ReleaseComObject(oWord);
                }
            }
        }

        /// <summary>
        /// Constructs a complete Word document from the HTML files created for output.
        /// Also adds attachments to email messages.
        /// </summary>
        private static Word.Document ProcessAsSingleWordFileWithAttachments(Word.Application oWordApp, string fullPathAndName)
        {
            // Creates a new Word document, saves it at once under the given name, and appends the
            // cover page, then the selected rows in sent order. Rows whose To starts with
            // "Attachment" are attachment rows; the others are messages.
            Word.Document oDoc = null;

            // Create the document
            oDoc = oWordApp.Documents.Add(Type.Missing, Type.Missing, Type.Missing, Type.Missing);
            // Saving at creation fixes the file name and location before content is inserted.
            oDoc.SaveAs(fullPathAndName, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);

            // The cover page is inserted first and, when page breaks are on and messages follow,
            // ends with a break.
            if (PfTOptions.IncludeCoverPageInOutput)
            {
                AddCoverPageToDoc(oWordApp, oDoc);
            }
            
            // Then add the messages
            if (PfTOptions.IncludeMessagesInOutput)
            {
                // Only rows flagged Selected are kept, sorted by SentOn ascending. Attachment rows
                // sit among messages at their own sent times.
                DataView dmMessages = new DataView(SelectedCorrespondence.dsCorrespondence.Messages, "[Selected]=true", "[SentOn] ASC", DataViewRowState.CurrentRows);

                // m indexes every row in the view, while messageIndex counts only non-attachment
                // messages. For rows [message, attachment, message], the messages get messageIndex
                // 0 and 1 and the attachment is m=1.
                int messageIndex = 0;
                // Where are the attachments?
                for (int m = 0; m < dmMessages.Count; m++)
                {
                    // The licence check is one-based on all rows. Under a limited licence only m=0
                    // passes, so only the earliest selected row of any kind is output.
                    if (ProcessingMessageIsAllowedByLicence(m + 1))
                    {
                        // Attachment rows are recognised by the "Attachment" prefix in the To
                        // column, not by a separate type column.
                        DataRowView dvrMessage = dmMessages[m];
                        // Is the message an attachment?
                        if (dvrMessage["To"].ToString().StartsWith("Attachment"))
                        {
                            // With attachments excluded, attachment rows add nothing, not even a
                            // page break.
                            if (PfTOptions.IncludeAttachmentsInDocument)
                            {
                                // Breaks use the row index m, so the first row gets none. A cover
                                // page already ends with its own break.
                                AddPageBreakAtEndOfDocumentIfRequired(oWordApp, m);
                                AddAttachmentToDoc(oDoc, dvrMessage, m, dmMessages.Count);
                            }
                        }
                        else
                        {
                            // The message is not an attachment, so it goes with the main HTML into
                            // the Word document
                            AddPageBreakAtEndOfDocumentIfRequired(oWordApp, m); // Ensure the Word document starts a new page.
                            // itemCount is the total of all rows, attachments included, so
                            // progress text can read "item 2 of 5" even when fewer messages exist.
                            AddMessageToDoc(oDoc, dvrMessage, messageIndex, dmMessages.Count);
                            // messageIndex is incremented only after a message is added, so
                            // attachments never advance it.
                            messageIndex++;
                        }
                    }
                }
            }

            // The document is returned unsaved since creation. Callers save or export it after
            // further formatting.
            return oDoc;
        }

        /// <summary>
        /// Writes the complete single-file HTML to AppData under the cleaned title, with no
        /// extension. An existing file of that name is replaced.
        /// </summary>
        private static void SaveHtmlTextToAppData(string htmlText)
        {
            // The path is AppData plus the cleaned title text only.
            string filePath = Info.AppDataFolderPath + @"\" + Utils.GetFilenameWithoutIllegalCharacters(PfTOptions.SelectedTitleText);
            Log.Record("Saving htm text to " + filePath);
            WriteTextToFile(htmlText, filePath);
        }

        /// <summary>
        /// Writes the cover HTML to AppData and inserts it into the document through Word's file
        /// import.
        /// </summary>
        private static void AddCoverPageToDoc(Word.Application oWord, Word.Document oDoc)
        {
            FeedbackAndLog("Adding cover Page");

            string html = HTMLBuilder.GetCoverPage();
            string filePath = Info.AppDataFolderPath + @"\CoverPage.html";
            WriteTextToFile(html, filePath);

            // Inserting into the range of the whole document places the cover at the start. The
            // ConfirmConversions argument is false, so Word does not prompt about the HTML
            // conversion.
            oDoc.Range(Type.Missing, Type.Missing).InsertFile(filePath, Type.Missing, false, Type.Missing, Type.Missing);
            // -1 marks the cover page. A break follows only when page breaks are on and messages
            // are included.
            AddPageBreakAtEndOfDocumentIfRequired(oWord, -1);
        }

        /// <summary>
        /// Renders one message to HTML, saves it to AppData under a sender-and-date name, and
        /// imports it at the end of the document.
        /// </summary>
        private static void AddMessageToDoc(Word.Document oDoc, DataRowView dvrMessage, int messageIndex, int itemCount)
        {
            Log.BlankLine();
            try
            {
                // Two messages from the same sender in the same minute get the same name, so the
                // later one overwrites the earlier working file before it is imported.
                string filenameWithExtension = FileNameForDataViewRow(dvrMessage) + ".html";

                FeedbackAndLog("Adding item " + (messageIndex + 1).ToString() + " of "
                                                            + itemCount.ToString()
                                                            + " : " + filenameWithExtension);

                // The message HTML is assembled from the row's stored fragments plus a generated
                // header.
                string htmlText = MessageHtmlText(dvrMessage, messageIndex);
                // Any remaining " X " placeholder becomes the zero-based message index. For index
                // 2, " X " becomes " 2 ".
                htmlText = htmlText.Replace(" X ", " " + messageIndex.ToString() + " ");
                // The attachments list in the header is replaced by link text built from the row's
                // MessageID.
                htmlText = ReplaceAttachmentNamesWithLinks(htmlText, (int)dvrMessage["MessageID"]);

                string filePath = Info.AppDataFolderPath + @"\" + filenameWithExtension;
                WriteTextToFile(htmlText, filePath);

                // InsertFile on the last word appends the HTML after the existing content.
                oDoc.Words.Last.InsertFile(filePath, Type.Missing, false, Type.Missing, Type.Missing);
            }
            catch (Exception ex)
            {
                // Failures are logged and the loop continues, so a bad message is left out of the
                // document without stopping the rest.
                Log.Error(ex);
            }
        }

        /// <summary>
        /// Replaces attachment in message with link to attachment document.
        /// </summary>
        private static string ReplaceAttachmentNamesWithLinks(string messageText, int messageID)
        {
            // Rebuilds the message as first + new link text + second. The original attachment
            // names in between are dropped.
            string first = string.Empty;
            string last = string.Empty;
            string second = string.Empty;

            // Messages without the attachments marker are returned unchanged.
            if (messageText.Contains("<B>Attachments"))
            {
                // Attachment names are in a string between '<B>Attachment' and '<BR/>'
                int startPoint = messageText.IndexOf("<B>Attachments:") + 24;
                // first runs from the start up to a fixed offset past the marker. The new link
                // text is placed at that point.
                first = messageText.Substring(0, startPoint);
                last = messageText.Substring(startPoint);
                // The original names end at the first "<BR/>" after the split point. That tag and
                // everything after it are kept as second.
                int pos = last.IndexOf("<BR/>");
                second = last.Substring(pos);
                last = last.Substring(0, pos);

                // Make hrefs
                last = SelectedCorrespondence.dsCorrespondence.HRefTextForAttachmentsForMessage(messageID);

                // Rebuild the message text
                messageText = first + last + second;
            }
            // The result is the rebuilt text, or the original text when there was no marker.
            return messageText;
        }

        /// <summary>
        /// Builds the working-file name from the sender plus the short date and short time in the
        /// current culture, then cleans it.
        /// </summary>
        private static string FileNameForDataViewRow(DataRowView message)
        {
            string result = string.Empty;

            // SentOn must hold a DateTime. The cast throws on DBNull, and AddMessageToDoc catches
            // and logs that.
            var dt = (DateTime)message["SentOn"];
            // The null-conditional guards only a null object. A DBNull From still gives an empty
            // string through ToString.
            result = message["From"]?.ToString() + " " + dt.ToShortDateString() + " " + dt.ToShortTimeString();
            result = Utils.GetFilenameWithoutIllegalCharacters(result);
            return result;
        }

        /// <summary>
        /// Assembles one message page as: HTML before the body, header, body, optional back link,
        /// HTML after the body.
        /// </summary>
        private static string MessageHtmlText(DataRowView dvrMessage, int messageIndex)
        {
            StringBuilder sbHtmlText = new StringBuilder();

            // Add part of page up to message BODY
            string bodyStart = dvrMessage["HtmlBeforeBody"].ToString();
            // The before-body fragment comes from the row as stored and is not altered.
            sbHtmlText.Append(bodyStart);

            // Add message header
            Log.BlankLine();
            // Number must be an integer in text form. Convert.ToInt32 throws otherwise, and
            // AddMessageToDoc logs it.
            string numberString = dvrMessage["Number"].ToString();
            int messageNumber = Convert.ToInt32(numberString);
            // The header gets the row's Number, not the caller's index. The third argument is
            // false, which the method name ties to the optional bookmark and page break.
            string header = HTMLBuilder.MessageHeaderWithOptionalBookMarkAndPagebreak(dvrMessage["From"].ToString(),
                                                                                            (DateTime)dvrMessage["SentOn"],
                                                                                            false,
                                                                                            messageNumber,
                                                                                            dvrMessage["Subject"].ToString()
                                                                                      );
            // The replacement has no surrounding spaces, so " X " becomes the bare number. Message
            // 7 turns "Item X of" into "Item7of".
            header = header.Replace(" X ", numberString);
            sbHtmlText.Append(header);

            // Then add body content
            sbHtmlText.Append(dvrMessage["HTMLBody"].ToString());

            // with hyperlink back to top if required
            if (PfTOptions.AddHyperlinks)
            {
                // The back link targets the message list anchor, matching the attachment link to
                // "#MessageList".
                sbHtmlText.Append(HTMLBuilder.HTMLHyperlinkBackToMessageList);
            }

            // Add part of page end of message BODY
            sbHtmlText.Append(dvrMessage["HtmlAfterBody"].ToString());

            return sbHtmlText.ToString();
        }

        /// <summary>
        /// Page breaks apply only when the option is set. No page break is required before
        /// the first message unless a cover page is included.
        /// </summary>
        public static bool PageBreakIsRequiredBeforeMessage(int zeroBasedMessageIndex)
        {
            // Truth table: page breaks off gives false; with a cover page every message, including
            // index 0, gets true; without one only index 0 gives false.
            if (PfTOptions.UsePagebreaks)
            {
                if (PfTOptions.IncludeCoverPageInOutput)
                {
                    return true;
                }
                else
                {
                    // For example, with breaks on and no cover page, index 0 returns false and
                    // index 1 returns true.
                    if (zeroBasedMessageIndex == 0) return false;
                    else return true;
                }
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Appends an attachment to the combined document: an intro paragraph with a bookmark, then
        /// the attachment's own content imported by Word, then an optional back link.
        /// </summary>
        private static void AddAttachmentToDoc(Word.Document oDoc, DataRowView dvrMessage, int messageIndex, int itemCount)
        {
            // For attachment rows the Subject column holds the attachment's file name.
            string fileName = dvrMessage["Subject"].ToString();

            string attachmentIntroParagraph = @"***** Attachment: %FileName% *****";
            attachmentIntroParagraph = attachmentIntroParagraph.Replace("%FileName%", fileName);

            FeedbackAndLog("Adding item " + (messageIndex + 1).ToString() + " of " + itemCount.ToString() + " : attachment - " + fileName);
            string bookMarkName = string.Empty;
            try
            {
                // The two boolean arguments are passed as they stand to
                // WordUtils.AddFinalParagraph.
                var paragraph = WordUtils.AddFinalParagraph(oDoc, attachmentIntroParagraph, true, true);
                // The raw name goes through ValidatedBookmarkName because file names can contain
                // characters Word rejects in bookmark names.
                bookMarkName = WordUtils.ValidatedBookmarkName("Attachment:_" + fileName);
                oDoc.Bookmarks.Add(bookMarkName, paragraph.Range);
            }
            catch (Exception ex)
            {
                Log.Error(ex, "Adding bookmark: " + bookMarkName);
            }

            // The .msg test ignores case. Such files get a note in place of imported content.
            if (fileName.ToLower().EndsWith(".msg"))
            {
                WordUtils.AddFinalParagraph(oDoc, "The text of an Outlook .msg file has not been added.", true, false);
            }
            else
            {
                // For attachment rows PlainTextBody holds the path of the attachment file on disk,
                // not message text.
                string attachmentFilePath = dvrMessage["PlainTextBody"].ToString();
                try
                {
                    // This option is checked again here, although the only caller in this class
                    // already required it.
                    if (PfTOptions.IncludeAttachmentsInDocument)
                    {
                        oDoc.Words.Last.InsertFile(attachmentFilePath, Type.Missing, false, Type.Missing, Type.Missing);
                    }
                }
                catch (Exception ex)
                {
                    Log.Error(ex, "fileName: " + fileName, "filePath: " + attachmentFilePath);
                    // A failed import shows a message box naming the attachment, then continues,
                    // so the bookmark and back link are still added.
                    MessageBox.Show("PrintForTrial was unable to import the attachment " + fileName + " into the Word document.", "Print for Trial");
                }
            }

            // back to top hyperlink?
            if (PfTOptions.AddHyperlinks)
            {
                // The back link is added for every attachment, including .msg ones and those whose
                // import failed.
                WordUtils.AddFinalParagraphAsHyperlink(oDoc, "Back to message list", "#MessageList", true);
            }
        }

        /// <summary>
        /// Adds a break after row m unless it is the last row. Row 0 still gets none, because the
        /// check below skips index 0.
        /// </summary>
        private static void AddPageBreakAfterEveryMessageExceptTheLast(Word.Application oWord, DataView dvMessages, int m)
        {
            // With 3 rows, m values 0 and 1 pass this test and m=2 does not.
            if (m < dvMessages.Count - 1)
            {
                AddPageBreakAtEndOfDocumentIfRequired(oWord, m);
            }
        }

        /// <summary>
        /// Page break are only required if the option has been set to use page breaks, and
        /// the matter page is present or this message is not the first selected message.
        /// </summary>
        private static void AddPageBreakAtEndOfDocumentIfRequired(Word.Application oWord, int messageIndex)
        {
            // Page breaks apply only when the option is set.
            if (PfTOptions.UsePagebreaks)
            {
                // -1 is the cover-page marker and needs messages to follow. Index 0 is skipped
                // because nothing precedes the first row unless there is a cover page, and that
                // page adds its own break.
                if ((messageIndex == -1 && PfTOptions.IncludeMessagesInOutput) || messageIndex > 0)
                {
                    AddPageBreakToEndOfDocument(oWord);
                }
            }
        }

        /// <summary>
        /// Moves the selection to the end of the active document and inserts a page break there.
        /// </summary>
        private static void AddPageBreakToEndOfDocument(Word.Application oWord)
        {
            // ActiveDocument is used, not a passed document, so this relies on the document being
            // built being the active one in that Word instance.
            oWord.ActiveDocument.Characters.Last.Select();
            Word.Selection myselect = oWord.Selection;
            myselect.Collapse();
            // The break goes at the last word, which appends after all existing content.
            oWord.ActiveDocument.Words.Last.InsertBreak(Microsoft.Office.Interop.Word.WdBreakType.wdPageBreak);
        }

        /// <summary>
        /// Writes one output file per selected message plus an optional CSV list and cover page,
        /// then opens File Explorer on the folder.
        /// </summary>
        private static void ProcessAsMultipleFiles()
        {
            // Save simple message List as CSV if required
            SaveMessageListAsCSVIfRequired();

            // If it is a WORD or PDF output type, create an instance of Word to 
            // use as the output conduit
            Word.Application oWord;
            // HTML output gets null here. Every Word-based helper below runs only for Word or PDF
            // output, so that null is never used.
            oWord = CreateWordObjectIfNeeded();

            try
            {
                // Do cover page first if necessary
                CreateCoverPageAsFile(oWord);

                // Constuct the file name for each file using the chosen format
                int messageCount = 0;
                // Export each of the messages
                foreach (CyviTia.AddinUtils.DataSets.Correspondence.MessagesRow message in SelectedCorrespondence.dsCorrespondence.Messages)
                {
                    // Rows come in the table's own order, with no sort by date. Rows with an empty
                    // HtmlBeforeBody are skipped and take no number.
                    if (message.Selected && !string.IsNullOrEmpty(message.HtmlBeforeBody))
                    {
                        // messageCount is one-based and incremented before the save, so the first
                        // saved message is 1. That lets the licence check pass only the first
                        // under a limited licence.
                        messageCount++;
                        // The count also becomes the header number, so numbers stay consecutive
                        // even when rows are skipped.
                        SaveMessageAsFile(oWord, messageCount, message);
                    }
                }
            }
            finally
            {
                // Word is quit even when an error escapes, so no hidden instance is left running.
                QuitWordIfNecessary(oWord);
            }

            // Open explorer for output display
            ShowFilesInExplorer();
        }

        /// <summary>
        /// Lists only the top level of the output folder. Subfolders and their files are never
        /// counted or deleted.
        /// </summary>
        private static void CheckFolderForFilesAndOfferUserChanceToDeleteThem()
        {
            // The count covers only files directly in the chosen folder. Subfolder contents are
            // ignored.
            string[] filePaths = Directory.GetFiles(UserSelectedOutputFolderPath, "*", System.IO.SearchOption.TopDirectoryOnly);
            int filesDeleted = 0;
            if (filePaths.Length > 0)
            {
                StringBuilder sb = new StringBuilder();
                if (filePaths.Length == 1)
                {
                    sb.AppendLine("There is one file in this folder.");
                    sb.AppendLine();
                    sb.AppendLine("Do you want to delete it?");
                }
                else
                {
                    sb.AppendLine("There are " + filePaths.Length.ToString() + " files in this folder.");
                    sb.AppendLine();
                    sb.AppendLine("Do you want to delete them?");
                }

                // No is the default button, so pressing Enter keeps the files.
                if (MessageBox.Show(sb.ToString(), "Chosen folder is not empty.", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) == DialogResult.Yes)
                {
                    DirectoryInfo dir = new DirectoryInfo(UserSelectedOutputFolderPath);

                    // The folder is listed again here, so the deleted count is measured against
                    // the earlier total even if the contents changed in between.
                    foreach (FileInfo fi in dir.GetFiles())
                    {
                        try
                        {
                            // Files go to the Recycle Bin with every shell dialog shown. If the
                            // user cancels one, the library throws, and the catch below logs that
                            // file and moves on.
                            FileSystem.DeleteFile(fi.FullName, UIOption.AllDialogs, RecycleOption.SendToRecycleBin);
                            filesDeleted++;
                        }
                        catch (Exception ex)
                        {
                            Log.Error(ex, "File: " + fi.FullName);
                        }
                    }
                    // The summary compares the first listing's total with the number actually
                    // moved.
                    ShowDeletionCompleteMessage(filePaths.Length, filesDeleted);
                }
            }
        }

        /// <summary>
        /// Reports the outcome: full success, a single failure, or a partial result with the count
        /// of failures.
        /// </summary>
        private static void ShowDeletionCompleteMessage(int fileCount, int filesDeleted)
        {
            if (filesDeleted == fileCount)
            {
                if (fileCount == 1)
                {
                    MessageBox.Show("The file has been moved to the Recycle Bin", "Done", MessageBoxButtons.OK);
                }
                else
                {
                    MessageBox.Show(filesDeleted.ToString() + " files have moved to the Recycle Bin", "Done", MessageBoxButtons.OK);
                }
            }
            else
            {
                // A lone file that failed gets a short message. All other shortfalls go to the
                // general branch.
                if (fileCount == 1 && filesDeleted == 0)
                {
                    MessageBox.Show("The file has not been deleted", "Problem", MessageBoxButtons.OK);
                }
                else
                {
                    // For example, 3 files with 2 moved gives "2 files have been moved ... a
                    // problem with 1".
                    MessageBox.Show(filesDeleted.ToString() + " files have been moved to the Recycle Bin but there was a problem with " + (fileCount - filesDeleted).ToString());
                }
            }
        }

        /// <summary>
        /// Writes "Message List.csv" to the output folder when the option is on. Rows are sorted by
        /// SentOn and filtered by the chosen CSV option.
        /// </summary>
        private static void SaveMessageListAsCSVIfRequired()
        {
            if (!PfTOptions.CreateCSVList) return;
            // The empty filter takes every row, selected or not. Each option's test below does the
            // selecting.
            DataView dvMessages = new DataView(SelectedCorrespondence.dsCorrespondence.Messages, string.Empty, "[SentOn] ASC", DataViewRowState.CurrentRows);

            var sb = new StringBuilder();
            // The header names four columns, matching the four values AddCSVRow writes.
            sb.AppendLine("Sent on, From,To,Subject");

            foreach (DataRowView drvMessage in dvMessages)
            {
                switch (PfTOptions.SelectedCSVFilter)
                {
                    // Every attachment row is listed whether or not it is selected, along with
                    // every selected row.
                    case PfTOptions.CSVFilter.SelectedMessagesWithAllAttachments:
                        // The prefix test comes first, so attachment rows never need a valid
                        // Selected value to pass here.
                        if (drvMessage["To"].ToString().StartsWith("Attachment") || (bool)drvMessage["Selected"])
                        {
                            AddCSVRow(sb, drvMessage);
                        }
                        break;

                    case PfTOptions.CSVFilter.SelectedMessagesWithoutAttachments:
                        if ((bool)drvMessage["Selected"] && !drvMessage["To"].ToString().StartsWith("Attachment"))
                        {
                            AddCSVRow(sb, drvMessage);
                        }
                        break;

                    case PfTOptions.CSVFilter.SelectedMessagesWithSelectedAttachments:
                        // Both branches together accept any selected row, message or attachment.
                        // Unselected attachments are left out.
                        if ((bool)drvMessage["Selected"] && !drvMessage["To"].ToString().StartsWith("Attachment"))
                        {
                            AddCSVRow(sb, drvMessage);
                        }
                        else if (drvMessage["To"].ToString().StartsWith("Attachment") && (bool)drvMessage["Selected"])
                        {
                            AddCSVRow(sb, drvMessage);
                        }
                        break;


                }
            }

            // An existing list in the folder is replaced. A write error is logged, not shown.
            WriteTextToFile(sb.ToString(), UserSelectedOutputFolderPath + @"\Message List.csv");

        }

        /// <summary>
        /// Writes one CSV line in the order SentOn, From, To, Subject. Values are written as they
        /// stand, with no quoting.
        /// </summary>
        private static void AddCSVRow(StringBuilder sb, DataRowView drvMessage)
        {
            sb.Append(drvMessage["SentOn"].ToString() + ",");
            sb.Append(drvMessage["From"].ToString() + ",");
            sb.Append(drvMessage["To"].ToString() + ",");
            sb.AppendLine(drvMessage["Subject"].ToString());
        }

        /// <summary>
        /// Writes the cover page as its own file in the working folder, in the chosen output
        /// format.
        /// </summary>
        private static void CreateCoverPageAsFile(Word.Application oWord)
        {
            if (PfTOptions.IncludeCoverPageInOutput)
            {
                // The AppData copy is the import source for Word when PDF or Word output is
                // chosen.
                string coverPageContent = HTMLBuilder.GetCoverPage();
                string filePath = Info.AppDataFolderPath + @"\CoverPage.html";
                // The same AppData file name is shared with the single-file path, so each run
                // overwrites it.
                WriteTextToFile(coverPageContent, filePath);

                FeedbackAndLog("Creating Cover Page");
                switch (PfTOptions.SelectedOutputType)
                {
                    case PfTOptions.OutputType.HTML:
                        // The cover page is written twice: once to AppData as Word's import
                        // source, and once into the output folder for HTML output.
                        WriteTextToFile(coverPageContent, Output.TempWorkingFolderPath + @"\CoverPage.html");
                        break;
                    case PfTOptions.OutputType.PDF:
                        // Word imports the AppData HTML and exports CoverPage.pdf, using the Word
                        // instance shared with the message files.
                        Output.CreatePdfFile(oWord, Output.TempWorkingFolderPath + @"\CoverPage.pdf", filePath);
                        break;
                    case PfTOptions.OutputType.Word:
                        // Word imports the same HTML and saves CoverPage.doc. The output folder is
                        // where the user-facing copy lands.
                        Output.CreateWordFile(oWord, Output.TempWorkingFolderPath + @"\CoverPage.doc", filePath);
                        break;
                }
            }
        }

        /// <summary>
        /// Saves one message as its own file. fileCount is the message's one-based position among
        /// saved messages and is used for the licence check and the header number.
        /// </summary>
        private static void SaveMessageAsFile(Word.Application oWord, int fileCount, CyviTia.AddinUtils.DataSets.Correspondence.MessagesRow message)
        {
            // Under a limited licence only fileCount 1 passes. Later messages are skipped without
            // any message.
            if (ProcessingMessageIsAllowedByLicence(fileCount))
            {
                // The path follows the chosen naming option and gets a numeric suffix when the
                // name is already taken.
                string filePath = FilePathForMessage(message, UserSelectedOutputFolderPath);

                ShowFeedbackOnDocumentCreation(filePath);

                // The header gets an empty subject and the running count as its number, unlike the
                // single-file path, which uses the row's Number.
                string header = HTMLBuilder.MessageHeaderWithOptionalBookMarkAndPagebreak(message.From, message.SentOn, false, fileCount, "");
                string htmlText = message.HtmlBeforeBody + header + message.HTMLBody + message.HtmlAfterBody;
                htmlText = ReplaceAttachmentNamesWithLinks(htmlText, (int)message["MessageID"]);

                // The working HTML shares the output file's base name, so the AppData copy and the
                // output file are easy to match.
                string htmlWorkingPath = Info.AppDataFolderPath + @"\" + Path.GetFileNameWithoutExtension(filePath) + ".html";
                WriteTextToFile(htmlText, htmlWorkingPath);

                switch (PfTOptions.SelectedOutputType)
                {
                    case PfTOptions.OutputType.HTML:
                        // HTML output writes the same text straight to the output path. Word is
                        // not involved.
                        WriteTextToFile(htmlText, filePath);
                        break;
                    case PfTOptions.OutputType.PDF:
                        Output.CreatePdfFile(oWord, filePath, htmlWorkingPath);
                        break;
                    case PfTOptions.OutputType.Word:
                        Output.CreateWordFile(oWord, filePath, htmlWorkingPath);
                        break;
                }
            }
        }

        /// <summary>
        /// Shows the output type and the bare file name in the feedback label.
        /// </summary>
        private static void ShowFeedbackOnDocumentCreation(string filePath)
        {
            string informationFragment = string.Empty;
            switch (PfTOptions.SelectedOutputType)
            {
                case PfTOptions.OutputType.HTML:
                    informationFragment = "Creating file: ";
                    break;
                case PfTOptions.OutputType.PDF:
                    informationFragment = "Creating PDF document: ";
                    break;
                case PfTOptions.OutputType.Word:
                    informationFragment = "Creating Word document: ";
                    break;
            }

            string filename = Path.GetFileName(filePath);

            FeedbackAndLog(informationFragment + filename);
        }

        /// <summary>
        /// Starts Word only for Word or PDF output. The caller must hand the result to
        /// QuitWordIfNecessary when done.
        /// </summary>
        private static Word.Application CreateWordObjectIfNeeded()
        {
            // This test matches QuitWordIfNecessary's test, so Quit runs only when an instance was
            // created, as long as the output type is unchanged in between.
            if (PfTOptions.SelectedOutputType == PfTOptions.OutputType.Word || PfTOptions.SelectedOutputType == PfTOptions.OutputType.PDF)
            {
                FeedbackAndLog("Creating Word object");
                return new Word.Application();
            }
            else return null;
        }

        /// <summary>
        /// Ends the shared Word instance used for separate-file output. Documents are closed one by
        /// one earlier, so none is left open at this point.
        /// </summary>
        private static void QuitWordIfNecessary(Word.Application oWord)
        {
            // For HTML output oWord is null, and this check keeps Quit from being called on it.
            if (PfTOptions.SelectedOutputType == PfTOptions.OutputType.Word || PfTOptions.SelectedOutputType == PfTOptions.OutputType.PDF)
            {
                oWord.Quit(Type.Missing, Type.Missing, Type.Missing);
            }
        }
        /// <summary>
        /// Opens the output folder so the user can see the files.
        /// </summary>
        private static void ShowFilesInExplorer()
        {
            // Open explorer to show output
            FeedbackAndLog("Opening File Explorer to show files");
            // The folder path is passed as an unquoted argument to explorer.exe.
            System.Diagnostics.Process.Start("explorer.exe", UserSelectedOutputFolderPath);
        }

        /// <summary>
        /// Builds the output path for a message, adding a numeric suffix when the first choice
        /// already exists.
        /// </summary>
        private static string FilePathForMessage(CyviTia.AddinUtils.DataSets.Correspondence.MessagesRow message, string folderPath)
        {
            string fileName = FileNameForMessageReflectingSelectedOption(message);

            string pathAndFile = folderPath + @"\" + fileName + FileExtension();

            // Files that survived the folder clear-out, or earlier messages in this run, can cause
            // the clash.
            if (File.Exists(pathAndFile))
            {
                // FileNameWithSuffix keeps trying until it finds a free name.
                pathAndFile = FileNameWithSuffix(pathAndFile);
            }
            return pathAndFile;
        }

        /// <summary>
        /// Builds a name from date, sender and optionally recipients, following the user's format
        /// option, then cleans it.
        /// </summary>
        private static string FileNameForMessageReflectingSelectedOption(CyviTia.AddinUtils.DataSets.Correspondence.MessagesRow message)
        {
            StringBuilder sb = new StringBuilder();
            // An option not listed here leaves the name empty, so the file becomes just the
            // extension.
            switch (PfTOptions.SelectedFileNameFormatOption)
            {
                case PfTOptions.FileNameOption.StandardShortDateSenderName:
                    sb.Append(ShortDateAndTimeString(message.SentOn));
                    sb.Append(" ");
                    sb.Append(message.From);
                    break;
                case PfTOptions.FileNameOption.SenderNameStandardShortDate:
                    sb.Append(message.From);
                    sb.Append(" ");
                    sb.Append(ShortDateAndTimeString(message.SentOn));
                    break;
                case PfTOptions.FileNameOption.SortableDateSenderName:
                    sb.Append(SortableDateString(message.SentOn));
                    sb.Append(" ");
                    sb.Append("from " + message.From);
                    break;
                case PfTOptions.FileNameOption.SortableDateSenderNameToName:
                    sb.Append(SortableDateString(message.SentOn));
                    sb.Append(" ");
                    sb.Append(message.From);
                    sb.Append(" to ");
                    sb.Append(message._To);
                    break;
                case PfTOptions.FileNameOption.StandardShortDateSenderNameToName:
                    sb.Append(ShortDateAndTimeString(message.SentOn));
                    sb.Append(" ");
                    sb.Append(message.From);
                    sb.Append(" to ");
                    sb.Append(message._To);
                    break;
            }

            // Date and time separators in the built name are left to the cleaner to handle.
            return Utils.GetFilenameWithoutIllegalCharacters(sb.ToString());
        }

        /// <summary>
        /// Joins the culture's short date ("d") and short time ("t") patterns with a space.
        /// </summary>
        private static string ShortDateAndTimeString(DateTime dt)
        {
            StringBuilder sb = new StringBuilder();
            // The date text follows the current culture, so names built this way sort by date only
            // in cultures whose short date runs year-month-day.
            sb.Append(dt.ToString("d"));
            sb.Append(" ");
            sb.Append(dt.ToString("t"));
            return sb.ToString();
        }

        /// <summary>
        /// Builds year-month-day with zero-padded month and day, so names sort by date in any
        /// culture.
        /// </summary>
        private static string SortableDateString(DateTime dt)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(dt.Year.ToString());
            sb.Append("-");
            // Padding matters for sorting: month 3 becomes "03", so it sorts before "10".
            sb.Append(dt.Month.ToString("00"));
            sb.Append("-");
            sb.Append(dt.Day.ToString("00"));
            sb.Append(" ");
            // The time part uses the culture's short time pattern, so ordering within one day
            // depends on that pattern.
            sb.Append(dt.ToString("t"));
            return sb.ToString();
        }

        /// <summary>
        /// Finds a free name by adding or raising a one-digit "-n" suffix, and calls itself until
        /// the name does not exist.
        /// </summary>
        private static string FileNameWithSuffix(string pathAndFile)
        {
            string result = string.Empty;
            string suffix = string.Empty;

            string folderPath = Path.GetDirectoryName(pathAndFile);
            string fileName = Path.GetFileNameWithoutExtension(pathAndFile);
            // Only the last two characters are examined, so a name must be at least two characters
            // long to pass this line.
            string fileNamePostfix = fileName.Substring(fileName.Length - 2);
            if (fileNamePostfix.StartsWith("-"))
            {
                string numberPart = fileNamePostfix.Substring(1);
                // A name ending in "-" and a digit gets that digit plus one, added after the
                // current name.
                if (char.IsDigit(numberPart, 0))
                {
                    // Worked trace: a clash on "A.pdf" tries "A-2.pdf". If that exists, the
                    // recursion sees "-2", and n becomes 3, giving "A-2-3.pdf", because the suffix
                    // is added to the whole current name.
                    int n = int.Parse(numberPart);
                    n++;
                    suffix = "-" + n.ToString();
                }
                else
                {
                    suffix = "-2";
                }
            }
            else
            {
                // Names not ending in "-digit" start at "-2".
                suffix = "-2";
            }

            // The extension comes from the current output type, not from the path passed in.
            result = folderPath + @"\" + fileName + suffix + FileExtension();

            // Recursion continues until File.Exists is false.
            if (File.Exists(result))
            {
                return FileNameWithSuffix(result);
            }
            return result;
        }

        /// <summary>
        /// Imports an HTML file into a new document in the shared Word instance, normalises its
        /// spacing, and saves it to outputFilePath.
        /// </summary>
        private static void CreateWordFile(Word.Application oWord, string outputFilePath, string htmlFilePath)
        {
            // This call is outside the try, so any exception thrown here reaches the caller. A
            // null result is still passed to the spacing helper.
            Word.Document oDoc = WordDocFromHtmlFile(oWord, htmlFilePath);
            oDoc = WordUtils.DocumentWithSingleSpacingAndSpaceBeforeAndAfterParagraphsRemoved(oDoc);

            try
            {
                // Save the word file
                oDoc.SaveAs(outputFilePath,
                            Type.Missing,
                            Type.Missing,
                            Type.Missing,
                            Type.Missing,
                            Type.Missing,
                            Type.Missing,
                            Type.Missing,
                            Type.Missing,
                            Type.Missing,
                            Type.Missing,
                            Type.Missing,
                            Type.Missing,
                            Type.Missing,
                            Type.Missing,
                            Type.Missing
                            );
                // Closing after saving keeps the shared instance from piling up documents across
                // many messages.
                oDoc.Close(Type.Missing, Type.Missing, Type.Missing);
            }
            catch (Exception ex)
            {
                // Save or close errors go to the shared error handler, and the loop carries on
                // with the next message.
                ErrorHandler.Handle(ex);
            }
            finally
            {
                if (oDoc != null) if (Marshal.IsComObject(oDoc)) Marshal.ReleaseComObject(oDoc);
            }
        }

        /// <summary>
        /// Imports the HTML into a new document, normalises its spacing, exports a PDF to
        /// outputPath, and closes the document without saving.
        /// </summary>
        private static void CreatePdfFile(Word.Application oWord, string outputPath, string htmlFilePath)
        {
            Word.Document oDoc = null;
            try
            {
                oDoc = WordDocFromHtmlFile(oWord, htmlFilePath);
                oDoc = WordUtils.DocumentWithSingleSpacingAndSpaceBeforeAndAfterParagraphsRemoved(oDoc);

                // The third argument (open after export) is false, so exporting many message files
                // does not open a viewer for each one.
                oDoc.ExportAsFixedFormat(outputPath, Word.WdExportFormat.wdExportFormatPDF, false, Microsoft.Office.Interop.Word.WdExportOptimizeFor.wdExportOptimizeForPrint, Microsoft.Office.Interop.Word.WdExportRange.wdExportAllDocument, 1, 1, Microsoft.Office.Interop.Word.WdExportItem.wdExportDocumentContent, false, true, Microsoft.Office.Interop.Word.WdExportCreateBookmarks.wdExportCreateWordBookmarks, true, true, false, Type.Missing);
                oDoc.Close(false, Type.Missing, Type.Missing);
            }
            catch (Exception ex)
            {
                // The check matches Word's exact message text, including its curly apostrophes.
                // The box shows the HTML source path above Word's message.
                if (ex.Message.StartsWith("We can’t save this file because it’s read-only."))
                {
                    MessageBox.Show(htmlFilePath + Environment.NewLine + Environment.NewLine + ex.Message, "Problem saving PDF file");
                }
                else
                {
                    ErrorHandler.Handle(ex);
                }
            }
            finally
            {
                if (oDoc != null) if (Marshal.IsComObject(oDoc)) Marshal.ReleaseComObject(oDoc);
            }
        }

        /// <summary>
        /// Unlimited allows every item. Limited allows only counts below 2, so one-based count 1
        /// passes and 2 fails. Any other state allows none.
        /// </summary>
        public static bool ProcessingMessageIsAllowedByLicence(int fileCount)
        {
            if (PfTOptions.SetOutputAllowedByLicenceAndOutputType == PfTOptions.OutputAllowed.Unlimited)
            {
                return true;
            }
            else if (PfTOptions.SetOutputAllowedByLicenceAndOutputType == PfTOptions.OutputAllowed.Limited && fileCount < 2)
            {
                // Callers count from one, so this passes just the first item.
                return true;
            }
            else return false;
        }

        /// <summary>
        /// Chooses ".html" or ".pdf" for those output types and ".doc" for Word or any other value.
        /// </summary>
        private static string FileExtension()
        {
            switch (PfTOptions.SelectedOutputType)
            {
                case PfTOptions.OutputType.HTML:
                    return ".html";
                case PfTOptions.OutputType.PDF:
                    return ".pdf";
            }
            // The fallback makes Word the default for any output type not matched above.
            return ".doc";
        }

        /// <summary>
        /// Returns a new document holding the imported HTML, or null when the file is missing or
        /// the import fails. Callers must allow for null.
        /// </summary>
        private static Microsoft.Office.Interop.Word.Document WordDocFromHtmlFile(Word.Application oWord, string pathToHtmlFile)
        {
            // Write errors upstream are only logged, so a missing working file is caught here and
            // does not reach Word.
            if (!File.Exists(pathToHtmlFile))
            {
                return null;
            }
            else
            {
                Word.Document oDoc = null;

                try
                {
                    // The new document joins the shared Word instance, which the caller must later
                    // close or quit.
                    oDoc = oWord.Documents.Add(Type.Missing, Type.Missing, Type.Missing, Type.Missing);

                    // ConfirmConversions is false, so Word imports the HTML without a prompt.
                    oDoc.Range(Type.Missing, Type.Missing).InsertFile(pathToHtmlFile, Type.Missing, false, Type.Missing, Type.Missing);
                    return oDoc;
                }
                catch (Exception ex)
                {
                    Log.Error(ex);
                    // On failure the half-built document's reference is released but the document
                    // is not closed, and null is returned.
                    if (oDoc != null) if (Marshal.IsComObject(oDoc)) Marshal.ReleaseComObject(oDoc);
                    return null;
                }
            }
        }

        /// <summary>
        /// Replaces any existing file with the given text. Errors are logged and swallowed, so
        /// callers check existence if they need to know.
        /// </summary>
        private static void WriteTextToFile(string text, string filePath)
        {
            try
            {
                // The delete-then-create sequence always produces a fresh file, with no stale
                // trailing content.
                if (File.Exists(filePath))
                {
                    File.Delete(filePath);
                }
                // File.CreateText writes UTF-8 without a byte-order mark.
                StreamWriter writer = File.CreateText(filePath);
                writer.Write(text);
                writer.Flush();
                writer.Close();
            }
            catch (Exception ex)
            {
                // The path is logged so the failed file can be traced. The caller is not told.
                Log.Error(ex, " filePath: " + filePath);
            }
        }

        /// <summary>
        /// Prints the correspondence.
        /// </summary>
        /// <param name="browser">Browser.</param>
        public static void Print(WebBrowser browser)
        {
            // The browser document's title is set to the selected title before any dialog opens.
            browser.Document.Title = PfTOptions.SelectedTitleText;
            // When the page-setup dialog is shown here, the header, footer and margin settings are
            // later left as the user set them.
            if (PfTOptions.ShowPageSetupDialog)
            {
                browser.ShowPageSetupDialog();
            }
            if (PfTOptions.ShowPrintDialog)
            {
                using (PrintDialog printDialog1 = new PrintDialog())
                {
                    // An empty saved printer is filled with the current Windows default, which is
                    // also persisted to the options.
                    if (string.IsNullOrEmpty(PfTOptions.SelectedPrinterName))
                    {
                        // If there is still no default printer, the dialog opens on its own
                        // default.
                        PfTOptions.SelectedPrinterName = Printer.CurrentWindowsDefaultPrinterName;
                    }
                    if (!string.IsNullOrEmpty(PfTOptions.SelectedPrinterName))
                    {
                        printDialog1.PrinterSettings.PrinterName = PfTOptions.SelectedPrinterName;
                    }
                    // Cancelling the print dialog prints nothing, neither messages nor
                    // attachments.
                    if (printDialog1.ShowDialog() == DialogResult.OK)
                    {
                        // WebBrowser.Print has no printer argument and prints to the Windows
                        // default, so the chosen printer is made the system default first. That
                        // change remains after printing.
                        Printer.SetWindowsDefaultPrinter(printDialog1.PrinterSettings.PrinterName);
                        PfTOptions.SelectedPrinterName = printDialog1.PrinterSettings.PrinterName;
                        Log.Record("Selected printer: " + printDialog1.PrinterSettings.PrinterName);
                        Log.Record("Windows printer: " + Printer.CurrentWindowsDefaultPrinterName);
                        // Messages print through the browser, and attachments are then sent
                        // through the shell print verb when that option is on.
                        PrintMessagesUsingBrowser(browser);
                        if (PfTOptions.PrintAttachments) PrintAttachments();
                    }
                }

            }
            else
            {
                // No dialog, so we will be printing directly with the named printer.
                PrintMessagesUsingBrowser(browser);
                if (PfTOptions.PrintAttachments) PrintAttachments();
            }
        }

        /// <summary>
        /// Sets header, footer and margins for browser printing unless the user just set them in
        /// page setup, then prints.
        /// </summary>
        private static void PrintMessagesUsingBrowser(WebBrowser browser)
        {
            // This mirrors the check in Print: a shown setup dialog means its settings stand.
            if (PfTOptions.ShowPageSetupDialog)
            {
                // Do not reset headers and footers as they were set when the dialog was shown.
            }
            else
            {

                // The page-numbering option decides the header and footer written for the print.
                InternetExplorerUtils.SetInternetExplorerHeaderAndFooterForPrinting(PfTOptions.ShowPageNumbering);
                InternetExplorerUtils.SetInternetExplorerMarginsIfNecessary();
            }
            // The browser prints its current document.
            browser.Print();
        }

        /// <summary>
        /// Collects the file paths of selected attachment rows and prints each one through the
        /// shell.
        /// </summary>
        private static void PrintAttachments()
        {
            List<string> fileList = new List<string>();
            // The list is filled from the dataset in table order, so files print in that order.
            AddAttachmentFilePathsToList(fileList);
            PrintFilesWithoutDialog(fileList);
        }

        /// <summary>
        /// Adds the file path of every selected attachment row. Attachment rows are those whose To
        /// starts with "Attachment".
        /// </summary>
        private static void AddAttachmentFilePathsToList(List<string> fileList)
        {
            foreach (CyviTia.AddinUtils.DataSets.Correspondence.MessagesRow message in SelectedCorrespondence.dsCorrespondence.Messages)
            {
                if (message.Selected)
                {
                    // Selection is checked on each attachment row itself, not on its parent
                    // message.
                    if (message._To.StartsWith("Attachment"))
                    {
                        // PlainTextBody holds the attachment's file path for attachment rows.
                        fileList.Add(message.PlainTextBody);
                    }
                }
            }
        }

        /// <summary>
        /// Print a collection of files quickly without possibility of user intervention.
        /// </summary>
        /// <param name="filePaths">File paths.</param>
        public static void PrintFilesWithoutDialog(List<string> filePaths)
        {
            // Each file is tried on its own, so one failure does not stop the rest.
            int i = 0;
            while (i < filePaths.Count)
            {
                try
                {
                    // Each print request is started through the shell and the loop does not wait
                    // for it.
                    Output.PrintFile(filePaths[i]);
                }
                catch (Exception ex)
                {
                    // Failures go to the shared error handler, then the next file is tried.
                    ErrorHandler.Handle(ex);
                }
                i++;
            }
        }

        /// <summary>
        /// Starts the application registered for the file's "Print" verb, hidden, and returns at
        /// once.
        /// </summary>
        public static void PrintFile(string filePath)
        {
            string fileName = Path.GetFileName(filePath);

            var info = new ProcessStartInfo(filePath);

            // The "Print" verb hands the job to whatever application the shell associates with the
            // file type.
            info.Verb = "Print";
            info.WindowStyle = ProcessWindowStyle.Hidden;
            info.CreateNoWindow = true;
            // Shell execution is required for a verb to be used. Without it the verb is ignored.
            info.UseShellExecute = true;

            using (Process printProcess = new Process { StartInfo = info })
            {
                try
                {
                    // The Process object is disposed right after Start, which does not end the
                    // started application.
                    printProcess.Start();
                }
                catch (Exception ex)
                {
                    // Only this exact English message produces a notice. Any other start failure
                    // is caught and dropped here.
                    if (ex.Message == "No application is associated with the specified file for this operation")
                    {
                        NotifyNoApplicationAssociatedWithTheSpecifiedFileForThisOperation(fileName);
                    }
                }
            }
        }

        /// <summary>
        /// Tells the user that no application can print this file type and suggests printing
        /// separately.
        /// </summary>
        private static void NotifyNoApplicationAssociatedWithTheSpecifiedFileForThisOperation(string fileName)
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("It seems that your computer does not have a Windows application setting that allows it to print " + fileName);
            sb.AppendLine();
            sb.AppendLine("Try printing the messages and the attachments separately as PrintForTrial uses a different process when you do this.");
            MessageBox.Show(sb.ToString(), "Print for Trail");
        }

        /// <summary>
        /// Copies the attachments to chosen output folder.
        /// </summary>
        public static void CopyAttachmentsToOutputFolder()
        {
            // Each immediate subfolder of AppData is scanned. Files directly in AppData, and
            // deeper levels, are not.
            string[] tempDirectories = System.IO.Directory.GetDirectories(Info.AppDataFolderPath);
            foreach (string d in tempDirectories)
            {
                // All files in a subfolder are listed, whatever their type.
                string[] files = System.IO.Directory.GetFiles(d);
                foreach (string f in files)
                {
                    string filename = System.IO.Path.GetFileName(f);
                    // The dataset maps file names to attachment rows. Files with no matching row
                    // are ignored.
                    var attachment = SelectedCorrespondence.dsCorrespondence.GetAttachmentRowFromFileName(filename);
                    if (attachment != null)
                    {
                        CopyAttachmentToOutputFolder(attachment);
                    }
                }
            }
        }

        /// <summary>
        /// Copies one attachment into the output folder unless a file of that name is already there
        /// or the attachment is embedded.
        /// </summary>
        private static void CopyAttachmentToOutputFolder(CyviTia.AddinUtils.DataSets.Correspondence.AttachmentsRow attachment)
        {
            string outputFilePath = string.Empty;
            string sourceFilePath = string.Empty;

            // The target name follows the file-organisation and naming options.
            outputFilePath = OutputPathForAttachment(attachment);
            // An existing target causes a warning box and a skip, never an overwrite.
            if (FileHasNotBeenCreated(outputFilePath))
            {
                try
                {
                    // Embedded attachments are skipped, so no file is written for them.
                    if (!attachment.Embedded)
                    {
                        sourceFilePath = Info.AppDataFolderPath + @"\" + attachment.TempFolderName + @"\" + attachment.FileName;

                        Log.Record("Copy " + sourceFilePath + " to " + outputFilePath);
                        // The source is the attachment's temp subfolder under AppData plus its
                        // original file name. File.Copy is called without overwrite.
                        File.Copy(sourceFilePath, outputFilePath);
                    }
                }
                catch (Exception ex)
                {
                    Log.Error(ex, "Saving " + outputFilePath);
                }
            }
        }

        private static string OutputPathForAttachment(CyviTia.AddinUtils.DataSets.Correspondence.AttachmentsRow attachment)
        {
            // If we are not using message files we only want the original file name, otherwise the date, sender and received on reference.
            if (PfTOptions.SelectedFileOrganisation == PfTOptions.FileOrganisation.AllSelectedMessageInSingleFile)
            {
                // Path.GetFullPath normalises the folder before the original file name is added.
                return Path.GetFullPath(UserSelectedOutputFolderPath) + @"\" + attachment.FileName;
            }
            else
            {
                // Separate-file output gives the attachment a name based on date and sender,
                // following the user's naming option.
                return UserSelectedOutputFolderPath + @"\" + FileNameForAttachmentReflectingSelectedOption(attachment);
            }
        }

        /// <summary>
        /// Builds an attachment file name from date, sender and original name, following the naming
        /// option, then cleans it. The result is empty when cleaning throws.
        /// </summary>
        public static string FileNameForAttachmentReflectingSelectedOption(CyviTia.AddinUtils.DataSets.Correspondence.AttachmentsRow attachment)
        {
            StringBuilder sb = new StringBuilder();
            switch (PfTOptions.SelectedFileNameFormatOption)
            {
                // An attachment has no recipients of its own, so each "to name" option names it as
                // the same option without the recipients does.
                case PfTOptions.FileNameOption.StandardShortDateSenderName:
                // The "꞉" used after the sender here and below is a colon-like character, not the
                // ASCII colon that Windows file names forbid.
                case PfTOptions.FileNameOption.StandardShortDateSenderNameToName:
                    // This branch and the sender-first one use the utility's local date format,
                    // not the ShortDateAndTimeString used for messages.
                    sb.Append(Utils.DateTimeAsStringInLocalFormat(attachment.SentOn));
                    sb.Append(" ");
                    // An attachment named report.pdf gets a name ending "Attachment from" plus the
                    // sender, then "꞉ report.pdf".
                    sb.Append("Attachment from " + attachment.From + "꞉ ");
                    sb.Append(attachment.FileName);
                    break;
                case PfTOptions.FileNameOption.SenderNameStandardShortDate:
                    sb.Append(attachment.From);
                    sb.Append(" ");
                    sb.Append(Utils.DateTimeAsStringInLocalFormat(attachment.SentOn));
                    sb.Append(" ");
                    sb.Append("Attachment꞉ ");
                    sb.Append(attachment.FileName);
                    break;
                case PfTOptions.FileNameOption.SortableDateSenderName:
                case PfTOptions.FileNameOption.SortableDateSenderNameToName:
                    // The sortable form spells out zero-padded year, month, day, hour and minute,
                    // with " at " between the date and a 24-hour time.
                    sb.Append(attachment.SentOn.Year.ToString());
                    sb.Append("-");
                    sb.Append(attachment.SentOn.Month.ToString("00"));
                    sb.Append("-");
                    sb.Append(attachment.SentOn.Day.ToString("00"));
                    sb.Append(" at ");
                    sb.Append(attachment.SentOn.Hour.ToString("00"));
                    sb.Append(":");
                    sb.Append(attachment.SentOn.Minute.ToString("00"));
                    sb.Append(" ");
                    sb.Append("Attachment from " + attachment.From);
                    sb.Append("꞉ ");
                    sb.Append(attachment.FileName);
                    break;
            }

            string result = string.Empty;
            try
            {
                // Cleaning errors are logged, and the empty result then produces a path that is
                // just the folder plus a backslash.
                result = Utils.GetFilenameWithoutIllegalCharacters(sb.ToString());
            }
            catch (Exception ex)
            {
                Log.Error(ex);
            }

            // An unmatched naming option also gives an empty string.
            return result;
        }

        /// <summary>
        /// Returns true when the path is free. Otherwise it warns the user and returns false, which
        /// tells the caller to skip the file.
        /// </summary>
        private static bool FileHasNotBeenCreated(string filePath)
        {
            // The check is only for existence. The file is never compared or replaced.
            if (File.Exists(filePath))
            {
                StringBuilder sb = new StringBuilder();
                sb.AppendLine("There is already a file named ");
                sb.AppendLine(filePath);
                sb.AppendLine();
                sb.AppendLine("PfT will not try to create another with the same name.");
                sb.AppendLine();
                sb.Append("Should you have selected another folder or opted to delete the contents of the selected folder when PfT asked?");
                MessageBox.Show(sb.ToString(), "PfT");
                return false;
            }
            else
            {
                return true;
            }
        }

        /// <summary>
        /// Uses the saved folder if it still exists and the user confirms it. Otherwise it opens
        /// the folder browser. An empty result means no folder.
        /// </summary>
        private static string OutputPathSelectedByUser()
        {
            string selectedFolderPath = string.Empty;
            // The saved folder comes from the options and is refreshed by
            // CreateFolderforCorrespondence.
            selectedFolderPath = PfTOptions.OutputFolderPath;
            if (string.IsNullOrEmpty(selectedFolderPath))
            {
                return CreateFolderforCorrespondence();
            }
            else
            {
                if (Directory.Exists(selectedFolderPath))
                {
                    // The message body shows only the path, while the caption asks the question.
                    DialogResult result = MessageBox.Show(selectedFolderPath, "Save output to this folder?", MessageBoxButtons.YesNo);
                    if (result == DialogResult.Yes)
                    {
                        return selectedFolderPath;
                    }
                    else
                    {
                        return CreateFolderforCorrespondence();
                    }
                }
                else
                {
                    // A saved folder that no longer exists leads straight to the folder browser.
                    return CreateFolderforCorrespondence();
                }
            }
        }

        /// <summary>
        /// Opens the folder browser with a New Folder button. The chosen folder is saved to the
        /// options for next time, and cancelling returns an empty string.
        /// </summary>
        private static string CreateFolderforCorrespondence()
        {
            string result = string.Empty;
            FolderBrowserDialog fd = new FolderBrowserDialog();
            fd.Description = "Select a folder or create a new one in a suitable location to contain the files in this correspondence.";
            fd.ShowNewFolderButton = true;
            // The dialog is modal and blocks until the user chooses or cancels.
            DialogResult dr = fd.ShowDialog();
            if (dr == DialogResult.OK)
            {
                result = fd.SelectedPath;
                Log.Record("folderPath: " + result);
                // The choice is saved at once, so the next run offers it for confirmation.
                PfTOptions.OutputFolderPath = result;
            }
            return result;
        }

        /// <summary>
        /// Opens the save dialog and switches to the wait cursor once it closes. An empty string
        /// means the user cancelled.
        /// </summary>
        private static string GetUserDefinedLocationForSaving(string htmlText)
        {
            string result = string.Empty;
            result = GetValidFileNameFromUserWithFileSaveDialog();
            // The wait cursor is set after the dialog returns, whatever the user chose.
            Cursor.Current = Cursors.WaitCursor;
            return result;
        }

        /// <summary>
        /// Invokes the save file dialog.
        /// </summary>
        /// <returns>The valid file name from user with file save dialog.</returns>
        private static string GetValidFileNameFromUserWithFileSaveDialog()
        {
            // The filter offers only the extension of the current output type. Any other type
            // leaves the filter empty.
            var dialog = new SaveFileDialog();

            string filter = string.Empty;
            switch (PfTOptions.SelectedOutputType)
            {
                case PfTOptions.OutputType.HTML:
                    filter = "HTML|*.html";
                    break;

                case PfTOptions.OutputType.PDF:
                    filter = "PDF|*.pdf";
                    break;

                case PfTOptions.OutputType.Word:
                    filter = "DOC|*.doc";
                    break;
            }
            dialog.Filter = filter;
            dialog.Title = "Save: confirm or edit the filename and folder location";

            // The suggested name is the cleaned title. The dialog adds the filter's extension.
            dialog.FileName = Utils.GetFilenameWithoutIllegalCharacters(PfTOptions.SelectedTitleText);
            DialogResult dialogResult = dialog.ShowDialog();

            if (dialogResult == DialogResult.OK)
            {
                return dialog.FileName;
            }
            else
            {
                // Cancel or close returns an empty string, which callers treat as no location.
                return string.Empty;
            }
        }

        /// <summary>
        /// Shows progress in the label and logs it. An empty string clears the label instead and is
        /// not logged. The label must be set first, as AsFile does.
        /// </summary>
        private static void FeedbackAndLog(string feedback)
        {
            // Clearing uses the empty string and never logs a blank entry.
            if (string.IsNullOrEmpty(feedback))
            {
                // The transparent background marks the idle state. Coral marks work in progress.
                feedbackLabel.BackColor = System.Drawing.Color.Transparent;
                feedbackLabel.Text = string.Empty;
            }
            else
            {
                feedbackLabel.Text = feedback;
                feedbackLabel.BackColor = System.Drawing.Color.Coral;
                Log.Record(feedback.Trim());
            }
            // DoEvents processes pending window messages so the label repaints during long
            // synchronous work. It also lets other queued UI input run partway through output.
            Application.DoEvents();
        }
    }
}
