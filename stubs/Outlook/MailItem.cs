// Stand-in for Microsoft Office Outlook's interop assembly: a mail item is an .eml or .msg file read with MsgReader;
// Save, Send, Copy and Move write .eml files (MIME built here), PrintOut writes the HTML it prints to "Printed".
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using MsgStorage = MsgReader.Outlook.Storage;

namespace Microsoft.Office.Interop.Outlook
{
    public class MailItem
    {
        static readonly DateTime NoDate = new DateTime(4501, 1, 1); // Outlook's "none" date
        readonly _Application app;
        string path, html, text;
        string senderName = "", senderAddress = "", behalfName = "", behalfAddress = "";
        MAPIFolder folder;
        List<Recipient> recipients = new List<Recipient>();
        List<Attachment> attachments = new List<Attachment>();

        internal MailItem(_Application app) { this.app = app; }

        internal MailItem(_Application app, string path, MAPIFolder folder)
        {
            this.app = app;
            this.path = path;
            this.folder = folder;
            if (path.EndsWith(".msg", StringComparison.OrdinalIgnoreCase)) LoadMsg(); else LoadEml();
            BodyFormat = html != null ? OlBodyFormat.olFormatHTML : OlBodyFormat.olFormatPlain;
        }

        internal static bool IsItemFile(string file) =>
            file.EndsWith(".eml", StringComparison.OrdinalIgnoreCase) || file.EndsWith(".msg", StringComparison.OrdinalIgnoreCase);

        public string Subject { get; set; } = "";
        public DateTime SentOn { get; private set; } = NoDate;
        public string SenderName => senderName;
        public string SenderEmailAddress => senderAddress;
        public string SentOnBehalfOfName => behalfName;
        public string Categories { get; set; } = "";
        public OlBodyFormat BodyFormat { get; set; } = OlBodyFormat.olFormatHTML;
        /// <summary>
        /// EntryID here is the item's file path, or "" for an item never written to a file, unlike
        /// Outlook, where it is a hexadecimal identifier assigned by the store.
        /// </summary>
        public string EntryID => path ?? "";
        public object Parent => folder;
        public Recipients Recipients => new Recipients(recipients);
        public Attachments Attachments => new Attachments(attachments);
        public string To { get => Names(1); set => SetNames(1, value); }
        public string CC { get => Names(2); set => SetNames(2, value); }
        public string BCC { get => Names(3); set => SetNames(3, value); }

        /// <summary>A plain-text mail gives its text escaped, with a BR at each line end.</summary>
        public string HTMLBody
        {
            get => BodyFormat == OlBodyFormat.olFormatHTML && html != null ? html
                : "<HTML><BODY>" + WebUtility.HtmlEncode(Body).Replace("\r\n", "\n").Replace("\n", "<BR>\r\n") + "</BODY></HTML>";
            set { html = value; text = null; BodyFormat = OlBodyFormat.olFormatHTML; }
        }

        public string Body
        {
            get => text ?? HtmlToText(html ?? "");
            set { text = value; html = null; }
        }

        public dynamic Copy()
        {
            var copy = (MailItem)MemberwiseClone();
            copy.recipients = new List<Recipient>(recipients);
            copy.attachments = new List<Attachment>(attachments);
            if (path != null)
            {
                copy.path = UniquePath(Path.GetDirectoryName(path), Path.GetFileNameWithoutExtension(path), Path.GetExtension(path));
                File.Copy(path, copy.path);
            }
            return copy;
        }

        public object Move(MAPIFolder DestFldr)
        {
            if (path == null) WriteInto(DestFldr);
            else
            {
                var newPath = UniquePath(DestFldr.Dir, Path.GetFileNameWithoutExtension(path), Path.GetExtension(path));
                File.Move(path, newPath);
                path = newPath;
                folder = DestFldr;
            }
            return this;
        }

        /// <summary>Moves the item to Deleted Items; an item already there is removed for good.</summary>
        public void Delete()
        {
            var deleted = app.Folder("Deleted Items");
            if (folder == null || folder.Dir != deleted.Dir) { Move(deleted); return; }
            File.Delete(path);
            path = null;
            folder = null;
        }

        /// <summary>Writes the item back to its file (a .msg becomes an .eml), a new item into Drafts.</summary>
        public void Save()
        {
            var old = path;
            if (old == null) { WriteInto(app.Folder("Drafts")); return; }
            path = Path.ChangeExtension(old, ".eml");
            File.WriteAllBytes(path, ToMime());
            if (path != old) File.Delete(old);
        }

        /// <summary>
        /// Modal is ignored, and an item with no file is first saved into Drafts; Outlook's Display
        /// opens the item without saving it and makes the window modal when asked.
        /// </summary>
        public void Display(object Modal = null)
        {
            if (path == null) Save();
            app.Open(this);
        }

        /// <summary>
        /// Nothing is delivered in this stub. The mail is written as an .eml into Outbox, and any
        /// earlier file of it is deleted. The sender is set to the application's user, and SentOn
        /// is set to the current time truncated to the second. Outlook submits the mail for sending
        /// instead.
        /// </summary>
        public void Send()
        {
            senderName = behalfName = app.UserName;
            senderAddress = behalfAddress = app.UserAddress;
            var now = DateTime.Now;
            SentOn = now.AddTicks(-(now.Ticks % TimeSpan.TicksPerSecond));
            var old = path;
            WriteInto(app.Folder("Outbox"));
            if (old != null) File.Delete(old);
        }

        /// <summary>
        /// Any type other than olHTML, including no type, writes a MIME .eml file here, whereas
        /// Outlook saves a .msg when no type is given.
        /// </summary>
        public void SaveAs(string Path, object Type = null)
        {
            if (Type is OlSaveAsType t && t == OlSaveAsType.olHTML) File.WriteAllText(Path, HTMLBody, Encoding.UTF8);
            else File.WriteAllBytes(Path, ToMime());
        }

        /// <summary>Writes the HTML that would be printed into the mailbox's "Printed" folder.</summary>
        public void PrintOut()
        {
            var printed = Path.Combine(app.Root, "Printed");
            Directory.CreateDirectory(printed);
            File.WriteAllText(UniquePath(printed, FileName(Subject), ".html"), HTMLBody, Encoding.UTF8);
        }

        void WriteInto(MAPIFolder destination)
        {
            path = UniquePath(destination.Dir, FileName(Subject), ".eml");
            File.WriteAllBytes(path, ToMime());
            folder = destination;
        }

        string Names(int type) => string.Join("; ", recipients.Where(r => r.Type == type).Select(r => r.Name));

        void SetNames(int type, string value)
        {
            recipients.RemoveAll(r => r.Type == type);
            foreach (var entry in (value ?? "").Split(';').Select(e => e.Trim()).Where(e => e.Length > 0))
            {
                var m = Regex.Match(entry, @"^""?(.*?)""?\s*<([^>]+)>$");
                recipients.Add(m.Success ? new Recipient(m.Groups[1].Value, m.Groups[2].Value, type) : new Recipient(entry, entry, type));
            }
        }

        void LoadEml()
        {
            var message = MsgReader.Mime.Message.Load(new FileInfo(path));
            var h = message.Headers;
            var sender = h.Sender ?? h.From;
            senderName = sender?.DisplayName ?? "";
            senderAddress = sender?.Address ?? "";
            behalfName = h.From?.DisplayName ?? "";
            behalfAddress = h.From?.Address ?? "";
            if (senderName == "") senderName = senderAddress;
            if (behalfName == "") behalfName = behalfAddress;
            foreach (var (list, type) in new[] { (h.To, 1), (h.Cc, 2), (h.Bcc, 3) })
                recipients.AddRange(list.Select(a => new Recipient(a.DisplayName, a.Address ?? a.Raw, type)));
            Subject = h.Subject ?? "";
            if (!string.IsNullOrEmpty(h.Date)) SentOn = h.DateSent.LocalDateTime;
            Categories = string.Join(", ", h.Keywords);
            html = message.HtmlBody?.GetBodyAsText();
            text = html == null ? message.TextBody?.GetBodyAsText() ?? "" : null;
            var raw = Encoding.UTF8.GetString(message.RawMessage ?? new byte[0]);
            foreach (var part in message.Attachments ?? Enumerable.Empty<MsgReader.Mime.MessagePart>())
                attachments.Add(new Attachment(part.FileName, part.Body, part.ContentId, ContentLocation(raw, part), 1, html));
        }

        // MsgReader does not give a part's Content-Location: read it from that part's header block.
        static string ContentLocation(string raw, MsgReader.Mime.MessagePart part)
        {
            var key = part.ContentId ?? part.FileName;
            if (string.IsNullOrEmpty(key)) return "";
            var block = Regex.Split(raw, @"\r?\n\r?\n").FirstOrDefault(b => b.Contains(key) && Regex.IsMatch(b, @"(?im)^Content-Type:"));
            var m = block == null ? Match.Empty : Regex.Match(block, @"(?im)^Content-Location:[ \t]*(.*?)\s*$");
            return m.Success ? m.Groups[1].Value : "";
        }

        void LoadMsg()
        {
            using (var message = new MsgStorage.Message(path))
            {
                senderName = message.Sender?.DisplayName ?? message.Sender?.Email ?? "";
                senderAddress = message.Sender?.Email ?? "";
                behalfName = message.SenderRepresenting?.DisplayName ?? senderName;
                behalfAddress = message.SenderRepresenting?.Email ?? senderAddress;
                foreach (var r in message.Recipients)
                    recipients.Add(new Recipient(r.DisplayName, r.Email, r.Type == MsgReader.Outlook.RecipientType.Cc ? 2 : r.Type == MsgReader.Outlook.RecipientType.Bcc ? 3 : 1));
                Subject = message.Subject ?? "";
                if (message.SentOn.HasValue) SentOn = message.SentOn.Value.LocalDateTime;
                Categories = string.Join(", ", message.Categories ?? Enumerable.Empty<string>());
                html = string.IsNullOrEmpty(message.BodyHtml) ? null : message.BodyHtml;
                text = html == null ? message.BodyText ?? "" : null;
                foreach (var a in message.Attachments)
                {
                    if (a is MsgStorage.Attachment file)
                        attachments.Add(new Attachment(file.FileName, file.Data, file.ContentId, "", 1, html));
                    else if (a is MsgStorage.Message embedded)
                    {
                        var bytes = new MemoryStream();
                        embedded.Save(bytes);
                        attachments.Add(new Attachment(embedded.FileName, bytes.ToArray(), null, "", 5, html));
                    }
                }
            }
        }

        internal byte[] ToMime()
        {
            var boundary = "=_" + Guid.NewGuid().ToString("N");
            var sb = new StringBuilder();
            void Header(string name, string value) { if (!string.IsNullOrEmpty(value)) sb.Append(name).Append(": ").Append(value).Append("\r\n"); }
            string Recipients(int type) => string.Join(", ", recipients.Where(r => r.Type == type).Select(r => Address(r.Name, r.Address)));
            Header("From", Address(behalfName, behalfAddress));
            if (senderAddress != behalfAddress) Header("Sender", Address(senderName, senderAddress));
            Header("To", Recipients(1));
            Header("Cc", Recipients(2));
            Header("Bcc", Recipients(3));
            Header("Subject", Encoded(Subject));
            if (SentOn != NoDate) Header("Date", SentOn.ToString("ddd, dd MMM yyyy HH:mm:ss ", CultureInfo.InvariantCulture) + SentOn.ToString("zzz").Replace(":", ""));
            Header("Keywords", Categories);
            Header("MIME-Version", "1.0");
            Header("Content-Type", "multipart/mixed; boundary=\"" + boundary + "\"");
            sb.Append("\r\n--").Append(boundary).Append("\r\n");
            var isHtml = BodyFormat == OlBodyFormat.olFormatHTML;
            Header("Content-Type", (isHtml ? "text/html" : "text/plain") + "; charset=utf-8");
            Base64(sb, Encoding.UTF8.GetBytes(isHtml ? HTMLBody : Body));
            foreach (var a in attachments)
            {
                sb.Append("--").Append(boundary).Append("\r\n");
                Header("Content-Type", "application/octet-stream; name=\"" + Encoded(a.FileName) + "\"");
                Header("Content-Disposition", (a.Flags == 4 ? "inline" : "attachment") + "; filename=\"" + Encoded(a.FileName) + "\"");
                Header("Content-ID", a.ContentId == "" ? null : "<" + a.ContentId + ">");
                Header("Content-Location", a.ContentLocation);
                Base64(sb, a.Data);
            }
            sb.Append("--").Append(boundary).Append("--\r\n");
            return Encoding.ASCII.GetBytes(sb.ToString());
        }

        static void Base64(StringBuilder sb, byte[] data)
        {
            sb.Append("Content-Transfer-Encoding: base64\r\n\r\n");
            var b64 = Convert.ToBase64String(data);
            for (int i = 0; i < b64.Length; i += 76) sb.Append(b64, i, Math.Min(76, b64.Length - i)).Append("\r\n");
        }

        static string Encoded(string s) =>
            s.All(c => c >= ' ' && c < 127 && c != '"') ? s : "=?utf-8?B?" + Convert.ToBase64String(Encoding.UTF8.GetBytes(s)) + "?=";

        static string Address(string name, string address) =>
            string.IsNullOrEmpty(name) || name == address ? address : (Encoded(name) == name ? "\"" + name + "\"" : Encoded(name)) + " <" + address + ">";

        static string FileName(string subject)
        {
            var name = new string((subject ?? "").Where(c => !Path.GetInvalidFileNameChars().Contains(c) && c != '\\' && c != ':').ToArray()).Trim();
            return name.Length == 0 ? "Untitled" : name.Length > 60 ? name.Substring(0, 60) : name;
        }

        static string UniquePath(string dir, string name, string extension)
        {
            var candidate = Path.Combine(dir, name + extension);
            for (int n = 2; File.Exists(candidate); n++) candidate = Path.Combine(dir, name + " (" + n + ")" + extension);
            return candidate;
        }

        static string HtmlToText(string html)
        {
            html = Regex.Replace(html, @"(?is)<(head|style|script)\b.*?</\1\s*>", "");
            html = Regex.Replace(html, @"\s+", " ");
            html = Regex.Replace(html, @"(?i)<br\s*/?>|</p\s*>|</div\s*>|</tr\s*>", "\r\n");
            html = WebUtility.HtmlDecode(Regex.Replace(html, "<[^>]*>", ""));
            return string.Join("\r\n", html.Split(new[] { "\r\n" }, StringSplitOptions.None).Select(l => l.Trim())).Trim();
        }
    }

    public class Attachments : IEnumerable
    {
        readonly List<Attachment> list;
        internal Attachments(List<Attachment> list) { this.list = list; }

        public int Count => list.Count;
        public Attachment this[object Index] => list[Convert.ToInt32(Index) - 1];
        public IEnumerator GetEnumerator() => list.GetEnumerator();

        /// <summary>Source is a file path or a MailItem (attached as .eml); Type and Position are ignored.</summary>
        public Attachment Add(object Source, object Type = null, object Position = null, object DisplayName = null)
        {
            var attachment = Source is MailItem mail
                ? new Attachment(mail.Subject + ".eml", mail.ToMime(), null, "", 5, null)
                : new Attachment(Path.GetFileName((string)Source), File.ReadAllBytes((string)Source), null, "", 1, null);
            if (DisplayName is string name) attachment.DisplayName = name;
            list.Add(attachment);
            return attachment;
        }
    }

    public class Attachment
    {
        internal readonly byte[] Data;
        internal readonly string ContentId, ContentLocation;
        internal readonly int Method, Flags;

        internal Attachment(string fileName, byte[] data, string contentId, string contentLocation, int method, string html)
        {
            FileName = DisplayName = fileName ?? "";
            Data = data ?? new byte[0];
            ContentId = contentId ?? "";
            ContentLocation = contentLocation ?? "";
            Method = method;
            // ATT_MHTML_REF: the HTML body refers to the attachment by its content id.
            Flags = ContentId != "" && html != null && html.Contains("cid:" + ContentId) ? 4 : 0;
        }

        public string FileName { get; }
        public string DisplayName { get; internal set; }
        public PropertyAccessor PropertyAccessor => new PropertyAccessor(this);
        public void SaveAsFile(string Path) => File.WriteAllBytes(Path, Data);
    }

    public class PropertyAccessor
    {
        readonly Attachment attachment;
        internal PropertyAccessor(Attachment attachment) { this.attachment = attachment; }

        /// <summary>Answers PR_ATTACH_CONTENT_ID, _CONTENT_LOCATION (both "" when absent), _FLAGS and _METHOD.</summary>
        public dynamic GetProperty(string SchemaName)
        {
            switch (SchemaName.Substring(SchemaName.LastIndexOf('/') + 1).ToUpperInvariant())
            {
                case "0X3712001E": case "0X3712001F": return attachment.ContentId;
                case "0X3713001E": case "0X3713001F": return attachment.ContentLocation;
                case "0X37140003": return attachment.Flags;
                case "0X37050003": return attachment.Method;
                default: throw new COMException("The property \"" + SchemaName + "\" is unknown or cannot be found.");
            }
        }
    }
}
