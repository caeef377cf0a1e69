/*
 * Works out when an email was sent from its header lines, with DateTime.MinValue meaning "no date
 * found" throughout. On scans the lines for one that MessageUtils accepts as a date line, and the
 * first one GetDateFromLine can parse wins. GetDateFromLine strips English, Spanish and French
 * reply wrappers, keeps only date-like words, translates month names and parses the result; if
 * that fails it inserts a missing time colon and swaps the first two slash fields, then parses
 * again. If no header date is found, the first line naming a month is tried. If that fails too and
 * more than one email is selected, the text is added to the shared dataset and the user is asked
 * to enter the date.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.Web;

namespace CyviTia.AddinUtils
{
    public static class MessageSent
    {
        public static DateTime On(string[] lines)
        {
            string linesAsString = LinesAsString(lines);
            // MinValue is the "not found" marker checked below; an exception in the scan also
            // leaves it here.
            DateTime sentOn = DateTime.MinValue;
            try
            {
                // A date line that fails to parse does not stop the scan; later lines are still
                // tried.
                for (int index = 0; index < lines.Length; index++)
                {
                    if (!string.IsNullOrEmpty(lines[index]))
                    {
                        if (MessageUtils.LineIsDateLine(lines[index]))
                        {
                            sentOn = GetDateFromLine(lines[index]);
                        }
                    }
                    if (sentOn != DateTime.MinValue) break;
                }
                if (sentOn == DateTime.MinValue)
                {
                    sentOn = SentOnFromMessageIfNoHeaderFound(lines);
                }
            }
            catch (Exception ex)
            {
                // The whole joined text is logged, so a failed parse can be reproduced from the
                // log.
                Log.Error(ex, "lines: " + linesAsString, "", false);
            }
            if (sentOn == DateTime.MinValue)
            {
                // With one email or fewer selected, nobody is prompted and MinValue is returned to
                // the caller.
                if (SelectedCorrespondence.emailCount > 1)
                {
                    sentOn = RespondToMinDateTime(sentOn, linesAsString);
                }
            }
            return sentOn;
        }
        private static DateTime GetDateFromLine(string line)
        {
            line = line.Trim();
            // Remove the extra stuff which some emails have after the date in the Sent line.
            if (line.Contains("To:"))
            {
                // Everything from the first "To:" onward is dropped, e.g. "Sent: 3 May 2021 10:22
                // To: x" becomes "Sent: 3 May 2021 10:22 ".
                line = line.Substring(0, line.IndexOf("To:"));
            }
            if (line.StartsWith("El") && line.EndsWith("escribió:"))
            {
                // Keeps the text after the first comma, where the date starts in this Spanish
                // reply form.
                line = line.Substring(line.IndexOf(",") + 1);
            }
            if (line.StartsWith("Le ") && (line.EndsWith("a écrit :") || line.EndsWith("a écrit:")))
            {
                line = ChangeFrenchFormatTimeToEnglish(line);
            }
            if (line.StartsWith("On ") && line.Contains("wrote:"))
            {
                // Words before and after the date are removed later by
                // DateTimeStringWithUnwantedWordsRemoved.
                line = line.Substring(0, line.IndexOf("wrote:") + 6);// 6 is length of "wrote:"
            }
            line = DateUtils.TrimmedAfterAMorPM(line);
            DateTime sentOn = DateTime.MinValue;
            line = DateTimeStringWithUnwantedWordsRemoved(line);
            line = MessageUtils.TranslateMonth(line);
            // DateTime.TryParse reads the text in the current culture.
            if (DateTime.TryParse(line, out var parsedDate))
            {
                sentOn = parsedDate;
            }
            else // Some emails have the colon omitted from the time element.
            {
                // The colon is only inserted when the text has no colon at all.
                if (!line.Contains(":"))
                {
                    line = InsertColonMissingFromTimeElement(line);
                }
                if (line.Contains("/"))
                {
                    string[] bits = line.Split('/');
                    // Swaps the first two slash fields: "05/03/2021 10:22 AM" gives "03-05-2021
                    // 10:22 AM"; any fourth field is appended with no separator.
                    line = bits[1] + "-" + bits[0] + "-" + bits[2];
                    if (bits.Length > 3)
                    {
                        line += bits[3];
                    }
                }
                if (sentOn == DateTime.MinValue)
                {
                    if (DateTime.TryParse(line, out var parsedDateWithDayAndMonthSwapped))
                    {
                        sentOn = parsedDateWithDayAndMonthSwapped;
                    }
                }
            }
            return sentOn;
        }
        /// <summary>
        /// Turns a three- or four-digit number followed by AM or PM into a time, e.g. "1022 AM"
        /// becomes "10:22 AM" and "945 PM" becomes "9:45 PM". Only words with at least two words
        /// after them are checked. Text from DateTimeStringWithUnwantedWordsRemoved ends with a
        /// space, so splitting "3 May 2021 1022 AM " gives a trailing empty word and "1022" still
        /// qualifies.
        /// </summary>
        private static string InsertColonMissingFromTimeElement(string line)
        {
            var words = line.Split(' ');
            for (int index = 0; index < words.Count(); index++)
            {
                if (words.Contains("AM") || words.Contains("PM")) // some emails mistakenly have the time with no colon eg. 1022
                {
                    if (index < words.Count() - 2)
                    {
                        if (words[index + 1] == "AM" || words[index + 1] == "PM")
                        {
                            if (words[index].IsFourDigitNumber())
                            {
                                words[index] = words[index].Substring(0, 2) + ":" + words[index].Substring(2);
                            }
                            else if (words[index].IsThreeDigitNumber())
                            {
                                words[index] = words[index].Substring(0, 1) + ":" + words[index].Substring(1);
                            }
                            // The line is rebuilt from the edited words after each match, so the
                            // returned text carries every conversion.
                            var sb = new System.Text.StringBuilder();
                            for (int j = 0; j < words.Count(); j++)
                            {
                                sb.Append(words[j]);
                                sb.Append(" ");
                            }
                            line = sb.ToString().Trim();
                        }
                    }
                }
            }
            return line;
        }
        /// <summary>
        /// The joined text is used both for the error log and for the dialog and dataset row.
        /// </summary>
        private static string LinesAsString(string[] lines)
        {
            var sb = new System.Text.StringBuilder();
            for (int i = 0; i < lines.Length; i++)
            {
                sb.AppendLine(lines[i]);
            }
            return sb.ToString();
        }
        private static DateTime SentOnFromMessageIfNoHeaderFound(string[] lines)
        {
            var sentOn = DateTime.MinValue;
            for (int index = 0; index < lines.Length; index++)
            {
                if (lines[index].ContainsMonthName())
                {
                    // The first line naming a month decides the result; if it does not parse,
                    // TryParse sets sentOn to MinValue and later lines are not tried.
                    DateTime.TryParse(lines[index], out sentOn);
                    return sentOn;
                }
            }
            return sentOn;
        }
        private static DateTime RespondToMinDateTime(DateTime sentOn, string lines)
        {
            var dataSet = SelectedCorrespondence.dsCorrespondence;
            // The unparsed text is recorded in the shared dataset's MinDateMessageInfo table
            // before the user is asked.
            dataSet.MinDateMessageInfo.AddMinDateMessageInfoRow(lines);
            DateTime newSentOn = AskUserToEnterDate(sentOn, lines);
            return newSentOn;
        }
        private static DateTime AskUserToEnterDate(DateTime sentOn, string lines)
        {
            using (frmDateTimeEdit frm = new frmDateTimeEdit())
            {
                // DateTimePicker.MinimumDateTime is the lowest minimum a picker accepts.
                frm.datePicker.MinDate = DateTimePicker.MinimumDateTime;
                frm.timePicker.MinDate = DateTimePicker.MinimumDateTime;
                // Both pickers open at their lowest allowed value, not at any guessed date.
                frm.datePicker.Value = frm.datePicker.MinDate;
                frm.timePicker.Value = frm.timePicker.MinDate;
                frm.txtMessageHeading.Text = lines;
                frm.ShowDialog();
                if (frm.DialogResult == DialogResult.OK)
                {
                    // Joins the date part of one picker with the time of day of the other; a date
                    // of 3 May 2021 and a time of 10:22 give 3 May 2021 10:22.
                    return frm.datePicker.Value.Date + frm.timePicker.Value.TimeOfDay;
                }
                else
                {
                    // On cancel, the value passed in is returned, which is MinValue as On calls
                    // it.
                    return sentOn;
                }
            }
        }
        /// <summary>
        /// Keeps only words that look like numbers, AM/PM, month names, or slash- or
        /// colon-separated numbers, each followed by a space. Commas are removed first, so "3 May,
        /// 2021" keeps "2021"; "&amp;nbsp;" leaves a lone "&amp;", which the filter then drops.
        /// </summary>
        private static string DateTimeStringWithUnwantedWordsRemoved(string str)
        {
            str = str.Replace(",", "");
            str = str.Replace("&#160;", " ");
            str = str.Replace("nbsp;", " ");
            string[] words = str.Split(' ');
            var sb = new System.Text.StringBuilder();
            string suffix = string.Empty;
            for (int i = 0; i < words.Length; i++)
            {
                words[i] = MessageUtils.NumberWithAlphaSuffixRemoved(words[i]);
                if (words[i].IsNumber() || words[i].IsAMorPM()
                    || DateUtils.IsMonthName(words[i]) || words[i].IsNumberWithSlashSeparator()
                    || words[i].IsNumberWithColonSeparator())
                {
                    sb.Append(words[i]);
                    sb.Append(" ");
                }
            }
            return sb.ToString();
        }
        /// <summary>
        /// Rewrites a French time such as "10 h 22 a.m.," as "10:22 AM". In "Le lun. 3 mai 2021 à
        /// 10 h 22 a.m., X a écrit :" the "h" is found at index 7, and the words before the hour
        /// and after the "a.m.," word are kept around the new time. Text with no such pattern is
        /// returned unchanged.
        /// </summary>
        private static string ChangeFrenchFormatTimeToEnglish(string str)
        {
            string[] words = str.Split(' ');
            string time = string.Empty;
            var sb = new System.Text.StringBuilder();
            string firstBit = string.Empty;
            string secondBit = string.Empty;
            for (int i = 0; i < words.Length; i++)
            {
                if (words[i] == "h" && (words[i + 2].StartsWith("a.m.") || words[i + 2].StartsWith("p.m.")))
                {
                    time = words[i - 1] + ":" + words[i + 1];
                    if (words[i + 2].StartsWith("a.m.")) time += " AM";
                    if (words[i + 2].StartsWith("p.m.")) time += " PM";
                    firstBit = AssembleWordsBeforeDateTime(words, i);
                    secondBit = AssembleWordsAfterDateTime(words, i + 3);
                    return firstBit + " " + time + " " + secondBit;
                }
            }
            return str;
        }
        private static string AssembleWordsBeforeDateTime(string[] words, int limit)
        {
            var sb = new System.Text.StringBuilder();
            // limit is the index of "h", so stopping at limit - 1 leaves out the hour word that is
            // already in the time.
            for (int index = 0; index < limit - 1; index++)
            {
                sb.Append(words[index]);
                sb.Append(" ");
            }
            return sb.ToString();
        }
        private static string AssembleWordsAfterDateTime(string[] words, int start)
        {
            var sb = new System.Text.StringBuilder();
            for (int index = start; index < words.Length; index++)
            {
                sb.Append(words[index]);
                sb.Append(" ");
            }
            return sb.ToString();
        }
    }
}
