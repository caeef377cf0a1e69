/*
 * Reduces an HTML message body to plain text by tidying and converting it through Mail. It then
 * keeps only the body lines, dropping header lines such as From: or Objet: and lines that open a
 * quoted reply. Runs of blank lines collapse to a single blank line.
 */
using System;
using System.Linq;
using System.Text;

namespace CyviTia.AddinUtils
{
    public static class MessagePlainTextBody
    {
        static MessagePlainTextBody()
        {

        }

        public static string WithoutHeadings(string htmlBody)
        {
            htmlBody = Mail.TidyBody(htmlBody, true);
            string plainText = Mail.PlainText(htmlBody);
            // Lines holding only whitespace survive RemoveEmptyEntries because they are not empty,
            // and they become the paragraph breaks below.
            var lines = plainText.Split(new string[] { "\n", "\r\n" }, StringSplitOptions.RemoveEmptyEntries);
            StringBuilder sb = new StringBuilder();
            bool textLineAdded = false;
            for (int i = 0; i < lines.Length; i++)
            {
                if (!LineIsHeadingLine(lines[i]))
                {
                    if (!string.IsNullOrEmpty(lines[i].Trim()) && !TextLineStartsNewSubMessage(lines[i]))
                    {
                        sb.AppendLine(lines[i]);
                        textLineAdded = true;
                    }
                    // textLineAdded allows one blank line per run and only after kept text: text,
                    // blank, blank, text yields text, one empty line, text, while leading blanks
                    // are dropped.
                    if (string.IsNullOrEmpty(lines[i].Trim()) & textLineAdded)
                    {
                        sb.AppendLine();
                        textLineAdded = false;
                    }
                }
            }
            return sb.ToString();
        }

        private static bool LineIsHeadingLine(string line)
        {
            if (line.ToLower().StartsWith("from:")) return true;
            if (line.ToLower().StartsWith("sent:")) return true;
            if (line.ToLower().StartsWith("date:")) return true;
            if (line.ToLower().StartsWith("to:")) return true;
            if (line.ToLower().StartsWith("cc:")) return true;
            if (line.ToLower().StartsWith("bcc:")) return true;
            if (line.ToLower().StartsWith("subject:")) return true;
            if (line.ToLower().StartsWith("de:")) return true;
            if (line.ToLower().StartsWith("envoyé:")) return true;
            // Compared without lowering, since ToLower would turn À into à and this prefix could
            // then never match.
            if (line.StartsWith("À:")) return true;
            if (line.ToLower().StartsWith("objet:")) return true;
            return false;
        }


        private static bool TextLineStartsNewSubMessage(string line)
        {
            // Matches From: anywhere in the line and case-sensitively, catching lines that
            // LineIsHeadingLine misses because they do not start with it.
            if (line.Contains("From:"))
            {
                return true;
            }


            // Both parts are case-sensitive and may sit anywhere in the line, so "On Monday,
            // someone wrote:" matches.
            if (line.Contains("On") && line.Contains("wrote:"))
            {
                return true;
            }

            else
            {
                return false;
            }
        }

    }
}
