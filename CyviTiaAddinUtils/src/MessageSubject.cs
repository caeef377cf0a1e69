using System;
using System.Linq;

namespace CyviTia.AddinUtils
{
    /// <summary>
    /// Reads the subject of a quoted message and returns "None" when none is found.
    /// </summary>
    public static class MessageSubject
    {
        public static string Line(string[] lines)
        {
            string subject = string.Empty;
            try
            {
                for (int index = 0; index < lines.Length; index++)
                {
                    if (!string.IsNullOrEmpty(lines[index]))
                    {
                        if ((MessageUtils.LineIsSubjectLine(lines[index])))
                        {
                            // The text after the first colon from the label that matched, so
                            // "Betreff: x" and "Objet: x" give "x" as "Subject: x" does.
                            string label = MessageUtils.openingsForSubjectLine.First(item => lines[index].Contains(item));
                            subject = lines[index].Substring(lines[index].IndexOf(':', lines[index].IndexOf(label)) + 1).Trim();
                        }
                    }
                }
                if (subject == string.Empty)
                {
                    // Some emails have the subject line without "Subject:", so look for "re:" in the lines.
                    for (int index = 0; index < lines.Length; index++)
                    {
                        // Matches "re:" as a word anywhere on the line, in any case, and the last
                        // matching line wins.
                        if (System.Text.RegularExpressions.Regex.IsMatch(lines[index], @"\bre:", System.Text.RegularExpressions.RegexOptions.IgnoreCase))
                        {
                            subject = lines[index].Trim();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Log.Error(ex, "lines: " + string.Join(Environment.NewLine, lines), "", false);
            }
            if (string.IsNullOrEmpty(subject))
            {
                subject = "None";
            }
            return subject;
        }
    }
}
