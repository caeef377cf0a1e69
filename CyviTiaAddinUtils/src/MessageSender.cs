using System;
using System.Text;

namespace CyviTia.AddinUtils
{
    /// <summary>
    /// Reads the sender's name from the first From line (or its French or German equivalent), or
    /// from an "On ... wrote:" line.
    /// </summary>
    public static class MessageSender
    {
        /// <summary>
        /// Returns an empty string when no sender line is found. The e-mail address is dropped, and
        /// so is a "Sent:" part that shares the From line.
        /// </summary>
        public static string Name(string[] lines)
        {
            string sender = string.Empty;
            try
            {
                for (int index = 0; index < lines.Length; index++)
                {
                    if (MessageUtils.LineIsSenderLine(lines[index]))
                    {
                        if (MessageUtils.LineStartsWithFromOrEquivalent(lines[index]))
                        {
                            sender = MessageUtils.NameLineWithSenderPrefixesRemoved(lines[index]);
                            sender = MessageUtils.LineTrimmedFromItemInList(sender, MessageUtils.openingsForSentOnLine);
                        }
                        else
                        {
                            // "On 3 March 2014 10:15, John Smith <john@x.com> wrote:" keeps
                            // "John Smith".
                            sender = MessageUtils.LineWithLeadingOnAndTrailingWroteRemoved(lines[index]);
                            sender = NameWithDateWordsRemoved(sender);
                        }
                        sender = MessageUtils.NameWithoutEmailAddress(sender);
                        break;
                    }
                }
            }
            catch (Exception ex)
            {
                Log.Error(ex, "lines: " + string.Join(Environment.NewLine, lines), "", false);
            }
            return sender;
        }

        private static string NameWithDateWordsRemoved(string line)
        {
            var sb = new StringBuilder();
            foreach (string word in line.Split(' ', ','))
            {
                if (word.Length > 0 && word != "at" && !word.IsNumber() && !word.IsAMorPM()
                    && !DateUtils.IsMonthName(word) && !DateUtils.IsDayName(word)
                    && !word.IsNumberWithColonSeparator() && !word.IsNumberWithSlashSeparator())
                {
                    sb.Append(word);
                    sb.Append(" ");
                }
            }
            return sb.ToString().Trim();
        }
    }
}
