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
                            // The offset 8 is the length of "Subject:"; a match on "Betreff" or
                            // "Objet:" alone gives an IndexOf of -1, so the text from character 7
                            // is taken.
                            subject = lines[index].Substring(lines[index].IndexOf("Subject:") + 8).Trim();
                        }
                    }
                }
                if (subject == string.Empty)
                {
                    // Some emails have the subject line without "Subject:", so look for "re:" in the lines.
                    for (int index = 0; index < lines.Length; index++)
                    {
                        // Matches anywhere on the line, in any case, and the last matching line
                        // wins.
                        if (lines[index].ToLower().Contains("re:"))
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
