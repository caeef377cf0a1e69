/*
 * Finds the recipient in header lines. The first line MessageUtils recognises as a sent-to line
 * has its To prefix removed and is reduced by MessageUtils.PersonOrPeople, with showAll passed
 * through. If no line matches, or an exception occurs (the joined lines are logged), an empty
 * string is returned.
 */
using System;

namespace CyviTia.AddinUtils
{
    public static class MessageSentTo
    {
        public static string Name(string[] lines, bool showAll)
        {
            string sentTo = string.Empty;
            try
            {
                for (int index = 0; index < lines.Length; index++)
                {
                    if (MessageUtils.LineIsSentToLine(lines[index]))
                    {
                        sentTo = lines[index];
                        sentTo = MessageUtils.NameLineWithToPrefixRemoved(lines[index]);
                        sentTo = MessageUtils.PersonOrPeople(sentTo, showAll);
                        break;
                    }
                }
            }
            catch (Exception ex)
            {
                Log.Error(ex, "lines: " + string.Join(Environment.NewLine, lines), "", false);
            }
            return sentTo;
        }
        private static string RemoveOpeningTo(string line)
        {
            string name = line.Substring(line.IndexOf(":") + 1).Trim();
            return name;
        }
    }
}
