/*
 * Loads the Outlook emails that are selected, or the one open in an inspector, into a fresh
 * Correspondence dataset, then reports what was loaded. Process resets the shared static state,
 * empties the temp folder and hands off to a single-email or multi-email path. Each path splits an
 * HTML body into sub-messages with HTMLMessageSplitter and adds rows to the dataset. Progress goes
 * to a caller-supplied label through UpdateFeedbackAndLog, and the CancelProcess flag is checked
 * between steps. ShowSummary and the date-warning methods read the counters and the dataset
 * afterwards, so they must run after Process.
 */
namespace CyviTia.AddinUtils
{
    using Microsoft.Office.Interop.Outlook;
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Text;
    using System.Windows.Forms;
    using Application = System.Windows.Forms.Application;

    /// <summary>
    /// All state is static and shared between calls, so only one load can run at a time, and each
    /// call to Process overwrites the results of the previous one.
    /// </summary>
    public static class SelectedCorrespondence
    {
        /// <summary>
        /// The dataset is replaced by a new instance on each Process call, so any reference taken
        /// before that call still points at the old data.
        /// </summary>
        public static DataSets.Correspondence dsCorrespondence;
        /// <summary>
        /// Counts every body the splitter returns, both main and appended messages, across all
        /// emails. For example, 3 emails that each split into 4 bodies give 12.
        /// </summary>
        private static int subMessageCount;
        /// <summary>
        /// Incremented only in the multi-email appended pass, so after a single-email load it stays
        /// zero.
        /// </summary>
        private static int duplicatesCount;
        /// <summary>
        /// Public so that code run during Application.DoEvents can set it; the loops stop at their
        /// next check, and Process then returns false.
        /// </summary>
        public static bool CancelProcess;
        /// <summary>
        /// Taken once at the start of Process and used as the total in the progress text for the
        /// multi-email path.
        /// </summary>
        internal static int emailCount;
        public static int TriggerToPromptForNotShowingImages = 5;
        private static string firstFeedbackLine = string.Empty;
        private static string secondFeedbackLine = string.Empty;
        private static string mailInfo = string.Empty;
        /// <summary>
        /// Holds the split bodies of the email currently being processed in the multi-email passes;
        /// the single-email path uses a local variable with the same name instead.
        /// </summary>
        private static List<string> messages;
        private static Label lblProcessInfo;
        private static HTMLMessageSplitter.SplitMethod selectedSplitMethod;
        /// <summary>
        /// Created afresh by each populate path and filled across every processed email, so
        /// AttachmentFileNameFromCID can only resolve CIDs after one of those paths has run.
        /// </summary>
        private static List<clsAttachment> Attachments;
        private static string suggestedReportTitle;

        public static string SuggestedReportTitle
        {
            get { return suggestedReportTitle; }
            set { suggestedReportTitle = value; }
        }

        /// <summary>
        /// Resets the counters and creates a new dataset before any email is read, so counts and
        /// rows from an earlier run never mix into this one. It returns false only when the run was
        /// cancelled.
        /// </summary>
        public static bool Process(Label progressReportingLabel,
            HTMLMessageSplitter.SplitMethod splitMethodPassedIn)
        {
            CancelProcess = false;
            subMessageCount = 0;
            duplicatesCount = 0;
            emailCount = OLUtils.SelectedEmailsCount();
            lblProcessInfo = progressReportingLabel;
            selectedSplitMethod = splitMethodPassedIn;
            // Emptied before attachments are saved, so files left over from a previous run are not
            // picked up with this run's attachments.
            ClearTempFolder();
            dsCorrespondence = new DataSets.Correspondence();
            PfTOptions.LogLoadingProcessOptions();
            ProcessSelectedEmails();
            if (CancelProcess) return false;
            return true;
        }

        /// <summary>
        /// Deletes every file and, recursively, every subfolder under the app data folder path, but
        /// keeps the folder itself.
        /// </summary>
        public static void ClearTempFolder()
        {
            var di = new System.IO.DirectoryInfo(Info.AppDataFolderPath);
            foreach (var fi in di.GetFiles())
            {
                fi.Delete();
            }
            foreach (var di2 in di.GetDirectories())
            {
                di2.Delete(true);
            }
        }

        /// <summary>
        /// Does nothing for a single email or after a cancel. Otherwise it shows, logs and writes
        /// to file a summary of the counts. For example, 10 messages with 2 duplicates produce "2
        /// of these messages were rejected as duplicates" and "This left 8 unique messages."
        /// </summary>
        public static void ShowSummary()
        {
            if (CancelProcess) return;
            if (OLUtils.SelectedEmailsCount() > 1)
            {
                var attCount = dsCorrespondence.AttachmentCount();
                StringBuilder sb = new StringBuilder();
                sb.AppendLine(OLUtils.SelectedEmailsCount() + " emails have been processed.");
                sb.AppendLine();
                sb.Append($"They included {subMessageCount} messages");
                if (attCount == 1)
                {
                    sb.Append(" and 1 attachment");
                }
                else if (attCount > 0)
                {
                    sb.Append(" and " + attCount + " attachments");
                }
                sb.AppendLine(".");
                sb.AppendLine();
                if (duplicatesCount == 1)
                {
                    sb.AppendLine("1 of the messages was rejected as a duplicate.");
                    sb.AppendLine();
                }
                else if (duplicatesCount > 1)
                {
                    sb.AppendLine(duplicatesCount + " of these messages were rejected as duplicates.");
                    sb.AppendLine();
                }
                int uniqueMessageCount = subMessageCount - duplicatesCount;
                if (duplicatesCount > 0)
                {
                    sb.AppendLine("This left " + uniqueMessageCount + " unique messages.");
                }
                MessageBox.Show(sb.ToString(), "Loading and intial processing complete.");
                // The log copy is the same text with its double line breaks removed, so the
                // listing takes up fewer lines.
                string txt = StringExtensions.RemoveDoubleNewLineCharacters(sb.ToString());
                Log.BlankLine();
                Log.Record("*** Loading and Initial Processing Complete. ***");
                Log.List(txt);
                Log.WriteToFile();
                // The summary builder is handed on and cleared for reuse, so the warning box
                // replaces its text rather than adding to it.
                if (dsCorrespondence.MinDateMessageInfo.Count > 0)
                {
                    ShowInvalidDatesWarning(sb);
                    ReportMinDateEvents();
                }
            }
        }

        /// <summary>
        /// A single email always has its appended messages processed; with more than one, the user
        /// option decides.
        /// </summary>
        public static bool AppendedMessagesShouldBeProcessed()
        {
            if (OLUtils.EmailCount() == 1)
            {
                return true;
            }
            return PfTOptions.ProcessAppendedMessages;
        }

        private static void ProcessSelectedEmails()
        {
            UpdateFeedbackAndLog($"PfT is now loading and processing email 1 of {OLUtils.EmailCount()} emails", "", true, true);
            // An open inspector takes priority, so one email is loaded even when several are
            // selected in the explorer.
            if (OLUtils.IsInspectorActive())
            {
                PopulateDatasetFromSingleEmail();
            }
            else
            {
                if (emailCount == 1)
                {
                    PopulateDatasetFromSingleEmail();
                }
                else
                {
                    PopulateDatasetFromMultipleEmails();
                }
            }
        }

        /// <summary>
        /// Sets CancelProcess when the current item is not a mail item, so Process reports failure
        /// without adding any rows.
        /// </summary>
        private static void PopulateDatasetFromSingleEmail()
        {
            MailItem olMail = OLUtils.GetCurrentMailItem();
            Attachments = new List<clsAttachment>();
            if (OLUtils.IsItemMailItem(olMail, true))
            {
                string msg = "PfT is checking the contents of the email to find messages contained within it";
                UpdateFeedbackAndLog(msg, "", false, false);

                string body = olMail.HTMLBody;
                Mail.SaveAttachmentsToTempFolderIfRequired(olMail);
                CreateListOfAttachmentsWithProperties(olMail, Attachments);
                // After the split, index 0 is treated as the email's own message and the higher
                // indexes as appended ones. With 4 bodies, the reversed list is processed at
                // indexes 0 to 2, the three appended messages, oldest first. Reversing again puts
                // the main message back at index 0.
                var messages = HTMLMessageSplitter.MessageBodies(body, selectedSplitMethod);
                subMessageCount += messages.Count;
                messages.Reverse(); // to process the oldest first                 
                for (int i = 0; i < messages.Count - 1; i++)
                {
                    if (CancelProcess) return;
                    // Process resets subMessageCount to zero, so here it equals this email's body
                    // count. With 4 bodies the text reads "of 3".
                    msg = $"Processing message {i + 1} of {subMessageCount - 1} appended sub-messages";
                    UpdateFeedbackAndLog(msg, "", false, true);
                    // The return value is ignored here, so a duplicate rejected in this path is
                    // not added to duplicatesCount.
                    dsCorrespondence.AddMessageRowForAppendedMessageIfNotAlreadyInTable(messages[i], i);
                }
                messages.Reverse(); // to process the last message in the collection which is the current message
                if (CancelProcess) return;
                UpdateFeedbackAndLog("Processing main message ", "", false, true);
                dsCorrespondence.AddMessageRowsForEmailMessageAndAttachments(olMail, messages[0]);
                // Save the subject for use in the report recipe because we don't know which on we are on because Dispose is called so Globals.ThisAddIn.Application.ActiveExplorer is destroyed  
                suggestedReportTitle = olMail.Subject;
            }
            else
            {
                CancelProcess = true;
            }
        }

        /// <summary>
        /// Adds one entry per attachment to the given list. The CID is read through the MAPI
        /// property accessor so that inline HTML references can later be matched to file paths. The
        /// temp folder ID comes from the email's sent time in ticks.
        /// </summary>
        private static void CreateListOfAttachmentsWithProperties(Microsoft.Office.Interop.Outlook.MailItem olMail, List<clsAttachment> attachments)
        {
            foreach (Attachment attachment in olMail.Attachments)
            {
                clsAttachment at = new clsAttachment
                {
                    DisplayName = attachment.DisplayName,
                    CID = attachment.PropertyAccessor.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3712001F"),
                    FileExtension = Path.GetExtension(attachment.FileName),
                    FilePath = attachment.FileName,
                    IsNotEmbedded = !Mail.AttachmentIsEmbedded(attachment),
                    TempFolderID = olMail.SentOn.Ticks.ToString()
                };
                attachments.Add(at);
            }
        }

        /// <summary>
        /// Returns the path of the first attachment whose CID matches exactly, or an empty string
        /// when none match.
        /// </summary>
        public static string AttachmentFileNameFromCID(string cid)
        {
            foreach (var at in Attachments)
            {
                if (cid == at.CID)
                {
                    return at.FilePath;
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// Runs two passes over the same selection. The second pass, for appended messages, starts
        /// only after every main message is in the dataset, so appended messages are checked
        /// against a table that already holds all the main ones.
        /// </summary>
        private static void PopulateDatasetFromMultipleEmails()
        {
            Selection emailsSelected = OLUtils.SelectedEmails();
            if (emailsSelected == null) return;
            ProcessEachMainEmailMessage(emailsSelected);
            if (AppendedMessagesShouldBeProcessed())
            {
                AddDataRowForEachAppendedMessage(emailsSelected);
            }
        }

        /// <summary>
        /// mailCount counts only mail items, so the progress numbers skip meeting items and any
        /// other item types. Each item has its own try block, so an exception in one email is
        /// handled and the loop moves on to the next.
        /// </summary>
        private static void ProcessEachMainEmailMessage(Selection olMails)
        {
            int mailCount = 1;
            Attachments = new List<clsAttachment>();
            foreach (var item in olMails)
            {
                if (CancelProcess) return;
                try
                {
                    if (item is MailItem)
                    {
                        MailItem mail = (MailItem)item;
                        mailInfo = $"{mail.Subject} from {mail.SenderName} on {mail.SentOn}";
                        Log.Record($"MailInfo: {mailInfo}");

                        Mail.SaveAttachmentsToTempFolderIfRequired(mail);
                        CreateListOfAttachmentsWithProperties(mail, Attachments);
                        AddDataRowsForEmailAndAttachments(mailCount, mail);
                        mailCount++;
                    }

                    if (item is MeetingItem)
                    {
                        MeetingItem meeting = (MeetingItem)item;
                        Log.Record("Meeting item: " + meeting.Subject);
                    }
                    Log.Clear();
                }
                catch (Exception ex)
                {
                    ErrorHandler.Handle(ex, "", "");
                }
            }
        }

        /// <summary>
        /// Only the first split body, the email's own message, is added here. Appended bodies are
        /// left to the second pass, but all of them still count towards subMessageCount.
        /// </summary>
        private static void AddDataRowsForEmailAndAttachments(int count, MailItem oMail)
        {
            string where = string.Empty;
            string feedback = "PfT will get the details of each email before then looking at the appended messages within each email.";

            UpdateFeedbackAndLog($"Processing email {count} of {emailCount} emails", feedback, true, true);

            try
            {
                var body = oMail.HTMLBody;
                where = "While splitting messages";
                messages = HTMLMessageSplitter.MessageBodies(body, selectedSplitMethod);
                subMessageCount += messages.Count;

                where = "While Adding";
                dsCorrespondence.AddMessageRowsForEmailMessageAndAttachments(oMail, messages[0]);
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex, mailInfo, "");
            }
        }

        /// <summary>
        /// Splits each email again, because the first pass keeps only the last email's split
        /// results. Index 0 is skipped since it is the main message added in the first pass. A
        /// false return from the dataset counts as a duplicate.
        /// </summary>
        private static void AddDataRowForEachAppendedMessage(Selection olMails)
        {
            string statusReportMsg = string.Empty;
            int mailCount = 0;

            foreach (var item in olMails)
            {
                if (!CancelProcess)
                {
                    try
                    {
                        if (item is Microsoft.Office.Interop.Outlook.MailItem OLItem)
                        {
                            // The temp files folder is set for this email before its appended
                            // messages are added to the dataset.
                            Mail.CreateAndSetTempFilesFolder(OLItem);

                            messages = HTMLMessageSplitter.MessageBodies(OLItem.HTMLBody, selectedSplitMethod);
                            mailCount++;

                            // The total here is olMails.Count, which includes items that are not
                            // mail items, while mailCount counts only mail items.
                            statusReportMsg = $"Looking for messages appended to email {mailCount} of {olMails.Count}";
                            
                            // With 4 bodies the text shows 1 to 3 "of 4", because the total
                            // includes the main message that is skipped.
                            for (int subMsg = 1; subMsg < messages.Count; subMsg++)
                            {
                                UpdateFeedbackAndLog(statusReportMsg, $"Processing message {subMsg} of {messages.Count} sub-messages", false, true);
                                if (!dsCorrespondence.AddMessageRowForAppendedMessageIfNotAlreadyInTable(messages[subMsg], subMsg))
                                {
                                    duplicatesCount++;
                                }
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        ErrorHandler.Handle(ex, "", "");
                    }
                }
            }
        }
      
        /// <summary>
        /// Both label lines are cleared first, so an empty argument blanks that line rather than
        /// leaving the previous text. Only the first line is logged.
        /// </summary>
        private static void UpdateFeedbackAndLog(string feedback1, string feedback2, bool blankLineBefore, bool log)
        {
            StringBuilder sb = new StringBuilder();
            firstFeedbackLine = string.Empty;
            secondFeedbackLine = string.Empty;
            if (!string.IsNullOrEmpty(feedback1))
            {
                firstFeedbackLine = feedback1;
            }
            if (!string.IsNullOrEmpty(feedback2))
            {
                secondFeedbackLine = feedback2;
            }
            sb.AppendLine(firstFeedbackLine);
            sb.AppendLine(secondFeedbackLine);
            lblProcessInfo.Text = sb.ToString();
            // Lets the label repaint and pending UI messages run during long loops, which is also
            // how CancelProcess can change mid-run.
            Application.DoEvents();
            if (log)
            {
                if (blankLineBefore) Log.BlankLine();
                Log.Record(firstFeedbackLine);

            }
        }

        /// <summary>
        /// Builds a report of the headers of messages whose date could not be read, replaces
        /// addresses in it, and opens it as a new Outlook mail to the support address. The mail is
        /// only displayed, not sent, and the explanation box is shown first so the user reads it
        /// before the draft appears.
        /// </summary>
        public static void ReportMinDateEvents()
        {
            StringBuilder sb = new StringBuilder();
            string msg;
            MailItem warningEmail;
            if (dsCorrespondence.MinDateMessageInfo.Count == 1)
            {
                sb.AppendLine("Below are the first few lines of an appended message in which PfT could not find a valid date.");
                sb.AppendLine();
                sb.AppendLine("Email addresses have been removed.");
                sb.AppendLine();
                sb.AppendLine(dsCorrespondence.MinDateMessageInfo[0].MessageHeader);
            }
            else
            {
                sb.AppendLine("Below are the first few lines of two or more appended messages in which PfT could not find a valid date.");
                sb.AppendLine();
                sb.AppendLine("Email addresses have been removed.");
                sb.AppendLine();
                // The list is numbered from 1 for the reader, so the message at index 0 appears as
                // "Message 1".
                for (int i = 0; i < dsCorrespondence.MinDateMessageInfo.Count; i++)
                {
                    sb.AppendLine("Message " + (i + 1));
                    sb.AppendLine(dsCorrespondence.MinDateMessageInfo[i].MessageHeader);
                    sb.AppendLine();
                }
            }
            msg = string.Empty;
            msg = $"{sb}";
            msg = StringWithEmailAddressesRemoved(msg);
            warningEmail = Info.OutlookApplication.CreateItem(OlItemType.olMailItem);
            warningEmail.Subject = "Minimum Date Value in Print For Trial";
            warningEmail.To = Info.SupportEmailAddress;
            warningEmail.Body = msg;
            MessageBox.Show(EmailWarningMessageText(), "PfT could not parse date");
            warningEmail.Display();
        }

        /// <summary>
        /// Clears the caller's builder and reuses it for the warning text, so the summary text in
        /// it is lost after this call.
        /// </summary>
        private static void ShowInvalidDatesWarning(StringBuilder sb)
        {
            string invalidBuilds = dsCorrespondence.MinDateMessageInfo.Count.ToString();
            sb.Length = 0;
            sb.AppendLine("PfT has been unable to read the date of one or more appended messages.");
            sb.AppendLine();
            sb.Append("As PfT uses these dates to sort the messages when more than one email is ");
            sb.AppendLine("processed this will cause the messages to be in the WRONG ORDER.");
            sb.AppendLine();
            sb.AppendLine("To see the effect and to enter a valid date go to the Messages(Grid) tab.");
            MessageBox.Show(sb.ToString(), "WARNING - INVALID DATES", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }

        /// <summary>
        /// Splits only on spaces, so any token containing "@" is swapped whole for a fixed
        /// placeholder address. A token that spans a line break is replaced along with the text
        /// joined to it. Empty tokens from repeated spaces are kept, and the final trim removes the
        /// trailing separator.
        /// </summary>
        private static string StringWithEmailAddressesRemoved(string body)
        {
            StringBuilder sb = new StringBuilder();
            string[] bodyWords = body.Split(' ');
            for (int i = 0; i < bodyWords.Length; i++)
            {
                if (bodyWords[i].Contains("@"))
                {
                    bodyWords[i] = "someone@somewhere.com";
                }
                sb.Append(bodyWords[i]);
                sb.Append(" ");
            }
            return sb.ToString().Trim();
        }

        /// <summary>
        /// Gives the user the reason for the draft email and asks them to click Send, since
        /// ReportMinDateEvents only displays it.
        /// </summary>
        private static string EmailWarningMessageText()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("Print for Trial has not correctly recognised the date of one of the appended messages.");
            sb.AppendLine();
            sb.Append("An email has been prepared to let CyviTia about this ");
            sb.AppendLine("so they can see if it is possible to improve the software to deal with it correctly.");
            sb.AppendLine();
            sb.AppendLine("The text includes the headings of the message but actual email addresses have been removed.");
            sb.AppendLine();
            sb.AppendLine("When it is displayed please click the Send button.");
            return $"{sb}";
        }
    }
}
