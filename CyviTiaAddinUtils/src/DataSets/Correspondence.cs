/*
 * Collects one Outlook email, the messages quoted inside it and its attachment files into three
 * tables that the output code reads. Each add takes the next number from lastMessageID and then
 * renumbers the messages by SentOn. Messages holds the emails, the quoted messages and the
 * attachment files, and a To value starting with AttachmentMark marks an attachment row. The
 * selection, count and link members all work on the two filtered sequences MessageRows and
 * AttachmentRows. Attachment rows get their Subject renamed to the output file name only when
 * UpdateAttachmentFileNamesToReflectSelectedFileFormat is called.
 */
namespace CyviTia.AddinUtils.DataSets
{
    using Microsoft.Office.Interop.Outlook;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using System.Net;
    using System.Windows.Forms;

    /// <summary>
    /// The messages of the selected correspondence: one Messages row for each message, each
    /// quoted (appended) message and each attachment (To starting with "Attachment", Subject the
    /// file name, PlainTextBody the saved file's path); an Attachments row for each file of an
    /// email; a MinDateMessageInfo row for each quoted header whose date could not be read.
    /// Rows of one email, its attachments included, share the email's MessageID.
    /// </summary>
    public class Correspondence : DataSet
    {
        /// <summary>
        /// IsAttachment checks the To column for this prefix, so any row whose To begins with it is
        /// treated as an attachment, whatever its source.
        /// </summary>
        private const string AttachmentMark = "Attachment";
        // Selected when loaded: Word, PDF and text files.
        private static readonly string[] SelectedByDefault = { ".doc", ".docx", ".pdf", ".txt" };
        // Never selected automatically: Excel spreadsheets and Outlook emails.
        private static readonly string[] Ineligible = { ".xls", ".xlsx", ".xlsm", ".msg" };
        /// <summary>
        /// Set only through SelectedMessagesOnly, and read only when SortedMessagesDataView builds
        /// its filter.
        /// </summary>
        private bool selectedMessagesOnly;
        /// <summary>
        /// Starts at 0 and is pre-incremented, so the first email gets 1. A quoted message takes
        /// its own number, but attachments reuse their email's number.
        /// </summary>
        private int lastMessageID;

        /// <summary>
        /// The tables are made with the data set and never replaced, so callers may keep references
        /// to them.
        /// </summary>
        public MessagesDataTable Messages { get; } = new MessagesDataTable();
        public AttachmentsDataTable Attachments { get; } = new AttachmentsDataTable();
        public MinDateMessageInfoDataTable MinDateMessageInfo { get; } = new MinDateMessageInfoDataTable();

        public Correspondence()
        {
            DataSetName = "Correspondence";
            // The tables are added in this order, which sets their index in Tables.
            Tables.Add(Messages);
            Tables.Add(Attachments);
            Tables.Add(MinDateMessageInfo);
        }

        #region Loading

        /// <summary>
        /// Adds the email's own (newest) message and a row for each of its attachments. Embedded
        /// images get an Attachments row only, marked Embedded.
        /// </summary>
        public void AddMessageRowsForEmailMessageAndAttachments(MailItem mail, string html)
        {
            // One id for the email and everything taken from it. This is what lets the output code
            // find an email's attachment links by MessageID.
            int id = ++lastMessageID;
            var message = Messages.AddRow(id, mail.SenderName, mail.To, mail.Subject, mail.SentOn);
            message.HTMLBody = HTMLBuilder.GetEmailProperties(mail) + Mail.TidyBody(html, true);
            message.PlainTextBody = MessagePlainTextBody.WithoutHeadings(html);
            message.HtmlBeforeBody = HTMLMessageSplitter.HtmlEverythingNeededBeforeBody;
            message.HtmlAfterBody = HTMLMessageSplitter.HtmlEverythingNeededAfterBody;
            // Embedded images are left out of this count, so it matches the attachment rows added
            // to Messages below.
            message["AttachmentCount"] = Mail.CountOfNonEmbeddedAttachments(mail);
            // The folder Mail saves this email's attachments in.
            string tempFolderName = Mail.SetMessageID(mail) + "_files";
            foreach (Attachment attachment in mail.Attachments)
            {
                bool embedded = Mail.AttachmentIsEmbedded(attachment);
                // Already saved by the caller; SaveAttachment gives back the path it is saved at.
                string path = embedded ? null : Mail.SaveAttachment(attachment);
                string fileName = embedded ? Utils.GetFilenameWithoutIllegalCharacters(attachment.FileName) : FileNameOf(path);
                // The values are given by position and must follow the column order set in the
                // AttachmentsDataTable constructor: MessageID, Embedded, TempFolderName, FileName,
                // From, SentOn.
                Attachments.Rows.Add(id, embedded, tempFolderName, fileName, mail.SenderName, mail.SentOn);
                if (embedded) continue;
                // The attachment row takes the email's sender and SentOn, so it sorts with its
                // email, and AddRow leaves it selected until the next line decides.
                var row = Messages.AddRow(id, mail.SenderName, AttachmentMark, fileName, mail.SentOn);
                // For attachment rows this column holds the saved file's path, not text.
                row.PlainTextBody = path;
                // For example, "Report.PDF" stays selected, while "Budget.xlsx" and "photo.jpg"
                // are deselected.
                row.Selected = HasExtension(fileName, SelectedByDefault);
            }
            // Renumbering after each email keeps Number consistent with SentOn order as rows
            // arrive.
            Renumber();
        }

        /// <summary>
        /// Returns false, adding nothing, when a message from the same sender sent in the same
        /// minute is already in the table (quoted headers give no seconds).
        /// </summary>
        public bool AddMessageRowForAppendedMessageIfNotAlreadyInTable(string html, int index)
        {
            var subMessage = new clsSubMessage(html);
            // Only message rows are compared. A null SentBy never matches, because string.Equals
            // with null is false. Both times are cut to the minute, so 10:15:42 and 10:15:00 count
            // as the same.
            if (MessageRows.Any(m => string.Equals(m.From.Trim(), subMessage.SentBy?.Trim(), StringComparison.OrdinalIgnoreCase)
                                  && ToMinute(m.SentOn) == ToMinute(subMessage.SentOn)))
            {
                // The index is used only in this log line.
                Log.Record($"Sub-message {index} from {subMessage.SentBy} on {subMessage.SentOn} is a duplicate");
                return false;
            }
            // A null sender, recipient or subject becomes "" in AddRow.
            var row = Messages.AddRow(++lastMessageID, subMessage.SentBy, subMessage.SentTo, subMessage.Subject, subMessage.SentOn);
            // Marks the row as taken from quoted text; CountSummary counts these.
            row["Appended"] = true;
            row.HTMLBody = subMessage.BodyHTML;
            row.PlainTextBody = subMessage.BodyText;
            row.HtmlBeforeBody = HTMLMessageSplitter.HtmlEverythingNeededBeforeBody;
            row.HtmlAfterBody = HTMLMessageSplitter.HtmlEverythingNeededAfterBody;
            Renumber();
            return true;
        }

        #endregion

        #region Views and selection

        /// <summary>Only the selected rows are shown in the sorted view while this is true.</summary>
        public bool SelectedMessagesOnly { set { selectedMessagesOnly = value; } }

        /// <summary>
        /// Rows in order of SentOn (an email's attachments after its message), numbered again
        /// first in case a date was changed.
        /// </summary>
        public DataView SortedMessagesDataView()
        {
            Renumber();
            // A new view is built on every call. The filter only hides unselected rows and does
            // not change their numbers.
            return new DataView(Messages, selectedMessagesOnly ? "[Selected]=true" : string.Empty, "[SentOn] ASC", DataViewRowState.CurrentRows);
        }

        /// <summary>
        /// Messages are numbered from 1 in order of SentOn, whatever is selected; attachment rows
        /// have no number.
        /// </summary>
        private void Renumber()
        {
            // Example: messages sent at 9:00 and 11:00 plus an attachment at 9:00 get 1 and 2, and
            // the attachment keeps DBNull.
            int number = 0;
            // This view has no filter, so numbers ignore selection and stay the same when
            // SelectedMessagesOnly changes.
            foreach (DataRowView row in new DataView(Messages, string.Empty, "[SentOn] ASC", DataViewRowState.CurrentRows))
            {
                // The counter moves on for every message, but the column is written only when its
                // value differs, so rows already numbered right are left alone.
                if (!IsAttachment((MessagesRow)row.Row) && !Equals(row["Number"], ++number)) row["Number"] = number;
            }
        }

        public DataRowView LastSortedMessage
        {
            // The view must hold at least one row, otherwise the index -1 is out of range.
            get { var view = SortedMessagesDataView(); return view[view.Count - 1]; }
        }

        public MessagesRow GetMessageRowFromNumber(string number)
        {
            // Number is compared as text with the argument trimmed, so " 3" finds message 3.
            // Attachment rows give "" and are never found by a number.
            return MessageRows.FirstOrDefault(m => m["Number"].ToString() == number.Trim());
        }

        public void SetSelectedValueOfMessagesFrom(string name, bool selected)
        {
            // The name is compared exactly and case-sensitively; attachment rows are not touched.
            foreach (var message in MessageRows.Where(m => m.From == name)) message.Selected = selected;
        }

        public CheckState SenderSelectionState(string name)
        {
            // Distinct leaves zero, one or two values: no rows gives Unchecked, mixed gives
            // Indeterminate.
            var states = MessageRows.Where(m => m.From == name).Select(m => m.Selected).Distinct().ToList();
            if (states.Count != 1) return states.Count == 0 ? CheckState.Unchecked : CheckState.Indeterminate;
            return states[0] ? CheckState.Checked : CheckState.Unchecked;
        }

        public void SelectAll() { foreach (var message in MessageRows) message.Selected = true; }

        public void DeSelectAll() { foreach (var message in MessageRows) message.Selected = false; }

        /// <summary>
        /// Attachment rows are not considered, and with no messages this is true.
        /// </summary>
        public bool AllEligibleMessagesAreSelected { get { return MessageRows.All(m => m.Selected); } }

        /// <summary>Selects every attachment but Excel files and Outlook emails; returns how many of those there are.</summary>
        public int SelectAllEligibleAttachments()
        {
            int ineligible = 0;
            foreach (var attachment in AttachmentRows)
            {
                // Subject holds the file name, or the renamed output name once
                // UpdateAttachmentFileNamesToReflectSelectedFileFormat has run. Ineligible files
                // keep their current selection.
                if (HasExtension(attachment["Subject"].ToString(), Ineligible)) ineligible++;
                else attachment.Selected = true;
            }
            return ineligible;
        }

        public void DeselectAttachments() { foreach (var attachment in AttachmentRows) attachment.Selected = false; }

        #endregion

        #region Counts and texts

        public int AttachmentCount() { return AttachmentRows.Count(); }

        public int SelectedAttachmentCount { get { return AttachmentRows.Count(a => a.Selected); } }

        public bool HasAttachments { get { return AttachmentCount() > 0; } }

        public bool HasSelectedAttachments { get { return SelectedAttachmentCount > 0; } }

        public string SelectedMessageNumbers
        {
            // Only selected rows with a number are listed, so attachments never appear. Example:
            // "Selected messages: 1, 3"; with none, only the prefix remains.
            get { return "Selected messages: " + string.Join(", ", from DataRowView m in SortedMessagesDataView() where (bool)m["Selected"] && m["Number"] != DBNull.Value select m["Number"]); }
        }

        public string CountSummary
        {
            get
            {
                int attachments = AttachmentCount();
                // Example: "5 messages (2 appended) and 3 attachments"; with no attachments the
                // tail is left off.
                return $"{MessageRows.Count()} messages ({MessageRows.Count(m => (bool)m["Appended"])} appended)"
                    + (attachments == 0 ? "" : attachments == 1 ? " and 1 attachment" : $" and {attachments} attachments");
            }
        }

        public string SelectedMessagesInfo
        {
            get { return $"{MessageRows.Count(m => m.Selected)} of {MessageRows.Count()} messages are selected."; }
        }

        public string SelectedMessagesTitle
        {
            get { return $"Check selected messages: {MessageRows.Count(m => m.Selected)} of {MessageRows.Count()}"; }
        }

        #endregion

        #region Attachment files

        /// <summary>
        /// Names each attachment row after the file it is copied to in the output folder, as
        /// the chosen file-name format gives it.
        /// </summary>
        public void UpdateAttachmentFileNamesToReflectSelectedFileFormat()
        {
            foreach (var row in AttachmentRows)
            {
                // The attachment is matched by email id, not embedded, and the file name taken
                // from the saved path in PlainTextBody, so renaming Subject does not break later
                // matches.
                var attachment = Attachments.FirstOrDefault(a => a.MessageID == (int)row["MessageID"] && !a.Embedded
                                                              && a.FileName == FileNameOf(row.PlainTextBody));
                // Rows with no match keep their current Subject.
                if (attachment != null) row["Subject"] = Output.FileNameForAttachmentReflectingSelectedOption(attachment);
            }
        }

        /// <summary>Links to the attachment files of the given message, separated by commas.</summary>
        public string HRefTextForAttachmentsForMessage(int messageID)
        {
            // The encoded name is used as both the link target and the text, so links work when
            // the files sit in the same folder as the message. With no attachments the result is
            // "".
            return string.Join(", ", AttachmentRows.Where(a => (int)a["MessageID"] == messageID)
                .Select(a => WebUtility.HtmlEncode(a["Subject"].ToString()))
                .Select(name => $"<a href=\"{name}\">{name}</a>"));
        }

        public AttachmentsRow GetAttachmentRowFromFileName(string fileName)
        {
            // Embedded rows are included, and with two names that differ only in case, the first
            // one is returned.
            return Attachments.FirstOrDefault(a => string.Equals(a.FileName, fileName, StringComparison.OrdinalIgnoreCase));
        }

        #endregion

        /// <summary>
        /// Re-evaluated on each use, so it always reflects the current rows.
        /// </summary>
        private IEnumerable<MessagesRow> MessageRows { get { return Messages.Where(m => !IsAttachment(m)); } }

        private IEnumerable<MessagesRow> AttachmentRows { get { return Messages.Where(IsAttachment); } }

        private static bool IsAttachment(MessagesRow row) { return row._To.StartsWith(AttachmentMark); }

        private static bool HasExtension(string fileName, string[] extensions)
        {
            // ".doc" does not match "a.docx", which is why both extensions are listed; case is
            // ignored, so "A.PDF" matches.
            return extensions.Any(e => fileName.EndsWith(e, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// With no separator, LastIndexOfAny gives -1 and the whole string is returned.
        /// </summary>
        private static string FileNameOf(string path) { return path.Substring(path.LastIndexOfAny(new[] { '\\', '/' }) + 1); }

        /// <summary>
        /// Drops seconds and smaller by removing the remainder of ticks in a minute. The result's
        /// Kind is unspecified, but == compares ticks only.
        /// </summary>
        private static DateTime ToMinute(DateTime t) { return new DateTime(t.Ticks - t.Ticks % TimeSpan.TicksPerMinute); }

        #region Tables and rows

        /// <summary>
        /// Gives typed row enumeration and indexing on top of DataTable. Subclasses must override
        /// NewRowFromBuilder to create TRow, or the casts here fail.
        /// </summary>
        public abstract class Table<TRow> : DataTable, IEnumerable<TRow> where TRow : DataRow
        {
            protected Table(string name, Type type, object defaultValue, params string[] columns) : base(name)
            {
                AddColumns(type, defaultValue, columns);
            }

            protected void AddColumns(Type type, object defaultValue, params string[] columns)
            {
                // Columns are appended in call order, and that order is what positional Rows.Add
                // relies on.
                foreach (var column in columns) Columns.Add(column, type).DefaultValue = defaultValue;
            }

            public int Count { get { return Rows.Count; } }

            public TRow this[int index] { get { return (TRow)Rows[index]; } }

            public IEnumerator<TRow> GetEnumerator() { return Rows.Cast<TRow>().GetEnumerator(); }

            IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }

            /// <summary>
            /// Tells DataTable which row type its rows have, to go with NewRowFromBuilder in each
            /// subclass.
            /// </summary>
            protected override Type GetRowType() { return typeof(TRow); }
        }

        public class MessagesDataTable : Table<MessagesRow>
        {
            public MessagesDataTable() : base("Messages", typeof(string), "", "From", "To", "SentOnAsText", "Subject",
                "PlainTextBody", "HTMLBody", "HtmlBeforeBody", "HtmlAfterBody", "HtmlBookmark")
            {
                AddColumns(typeof(bool), false, "Selected", "Appended");
                AddColumns(typeof(int), 0, "AttachmentCount", "MessageID");
                // DBNull default, so rows have no number until Renumber; attachment rows keep it
                // for good.
                AddColumns(typeof(int), DBNull.Value, "Number");
                // Rows not yet dated sort first in SentOn order.
                AddColumns(typeof(DateTime), DateTime.MinValue, "SentOn");
            }

            internal MessagesRow AddRow(int messageID, string from, string to, string subject, DateTime sentOn)
            {
                var row = (MessagesRow)NewRow();
                row["MessageID"] = messageID;
                row.From = from ?? "";
                row._To = to ?? "";
                row["Subject"] = subject ?? "";
                row.SentOn = sentOn;
                // The text form uses the current culture's default date and time format.
                row["SentOnAsText"] = sentOn.ToString();
                // Every new row starts selected; callers clear it as needed.
                row.Selected = true;
                Rows.Add(row);
                return row;
            }

            protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new MessagesRow(builder); }
        }

        public class MessagesRow : DataRow
        {
            internal MessagesRow(DataRowBuilder builder) : base(builder) { }
            public bool Selected { get { return (bool)this["Selected"]; } set { this["Selected"] = value; } }
            public string From { get { return (string)this["From"]; } set { this["From"] = value; } }
            /// <summary>
            /// Wraps the "To" column.
            /// </summary>
            public string _To { get { return (string)this["To"]; } set { this["To"] = value; } }
            public DateTime SentOn { get { return (DateTime)this["SentOn"]; } set { this["SentOn"] = value; } }
            public string PlainTextBody { get { return (string)this["PlainTextBody"]; } set { this["PlainTextBody"] = value; } }
            public string HTMLBody { get { return (string)this["HTMLBody"]; } set { this["HTMLBody"] = value; } }
            public string HtmlBeforeBody { get { return (string)this["HtmlBeforeBody"]; } set { this["HtmlBeforeBody"] = value; } }
            public string HtmlAfterBody { get { return (string)this["HtmlAfterBody"]; } set { this["HtmlAfterBody"] = value; } }
        }

        public class AttachmentsDataTable : Table<AttachmentsRow>
        {
            /// <summary>
            /// MessageID is the first column, then the columns below in order.
            /// </summary>
            public AttachmentsDataTable() : base("Attachments", typeof(int), 0, "MessageID")
            {
                AddColumns(typeof(bool), false, "Embedded");
                AddColumns(typeof(string), "", "TempFolderName", "FileName", "From");
                AddColumns(typeof(DateTime), DateTime.MinValue, "SentOn");
            }

            protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new AttachmentsRow(builder); }
        }

        public class AttachmentsRow : DataRow
        {
            internal AttachmentsRow(DataRowBuilder builder) : base(builder) { }
            /// <summary>
            /// The accessors are read-only; values are set only by positional Rows.Add.
            /// </summary>
            public int MessageID { get { return (int)this["MessageID"]; } }
            public bool Embedded { get { return (bool)this["Embedded"]; } }
            public string TempFolderName { get { return (string)this["TempFolderName"]; } }
            public string FileName { get { return (string)this["FileName"]; } }
            public string From { get { return (string)this["From"]; } }
            public DateTime SentOn { get { return (DateTime)this["SentOn"]; } }
        }

        public class MinDateMessageInfoDataTable : Table<MinDateMessageInfoRow>
        {
            /// <summary>
            /// Holds headers that failed to give a date; only the header text is kept.
            /// </summary>
            public MinDateMessageInfoDataTable() : base("MinDateMessageInfo", typeof(string), "", "MessageHeader") { }

            public MinDateMessageInfoRow AddMinDateMessageInfoRow(string messageHeader)
            {
                // Rows.Add builds the row through NewRowFromBuilder, so the cast to the typed row
                // holds.
                return (MinDateMessageInfoRow)Rows.Add(messageHeader);
            }

            protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new MinDateMessageInfoRow(builder); }
        }

        public class MinDateMessageInfoRow : DataRow
        {
            internal MinDateMessageInfoRow(DataRowBuilder builder) : base(builder) { }
            public string MessageHeader { get { return (string)this["MessageHeader"]; } }
        }

        #endregion
    }
}
