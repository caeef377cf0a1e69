/*
 * Holds the shared header vocabulary for quoted email headers and the string helpers built on it.
 * Init fills six static lists of openings and endings. The Line... predicates test a line against
 * those lists, by prefix or anywhere in the line. The name helpers strip header labels, email
 * addresses, quotes and HTML entities down to display names. TranslateMonth and the ordinal
 * helpers prepare words for date parsing. Every list-based check needs Init to have run first,
 * because the lists are static fields that no other code shown here initialises.
 */
using System;
using System.Linq;
using System.Collections.Generic;

namespace CyviTia.AddinUtils
{
    /// <summary>
    /// Recognises quoted header lines in English, German, French and Spanish.
    /// </summary>
    public static class MessageUtils
    {
        #region Declarations
        /// <summary>
        /// Tested by prefix in LineStartsWithFromOrEquivalent and
        /// NameLineWithSenderPrefixesRemoved, and anywhere in the line in
        /// LineContainsFromOrEquivalent; in the prefix stripper the first listed item that matches
        /// wins, so list order matters.
        /// </summary>
        internal static List<string> openingsForFromLine;
        /// <summary>
        /// A line matches the "On ... wrote:" form when it starts with any item here and contains
        /// any item of the ending list; the two lists are not paired, so "On ... escribió:" also
        /// matches.
        /// </summary>
        internal static List<string> openingForOnDateSenderWroteLine;
        internal static List<string> endingForOnDateSenderWroteLine;
        /// <summary>
        /// Used only by prefix in LineIsDateLine, so a sent label in the middle of a line does not
        /// mark it as a date line.
        /// </summary>
        internal static List<string> openingsForSentOnLine;
        /// <summary>
        /// Matched anywhere in the line by LineIsSentToLine, not only at its start.
        /// </summary>
        internal static List<string> openingsForToLine;
        /// <summary>
        /// MessageSubject uses the first item in this list that the line contains to find where the
        /// subject text begins, so list order decides which label is used.
        /// </summary>
        internal static List<string> openingsForSubjectLine;
        #endregion
        #region Init
        /// <summary>
        /// Must be called before any of the Line... checks; until then the lists are null and those
        /// checks throw.
        /// </summary>
        public static void Init()
        {
            // Each call builds fresh lists, so calling Init again resets the entries rather than
            // doubling them.
            openingsForFromLine = new List<string>();
            openingsForFromLine.Add("From:");
            openingsForFromLine.Add("On behalf of");
            openingsForFromLine.Add("Von:");
            openingsForFromLine.Add("De:");
            openingsForFromLine.Add("Expéditeur:");
            // Listed separately because the plain "De:" prefix does not match the HTML-encoded
            // form with a non-breaking space before the colon.
            openingsForFromLine.Add("De&nbsp;:");

            openingForOnDateSenderWroteLine = new List<string>();
            openingForOnDateSenderWroteLine.Add("On ");
            openingForOnDateSenderWroteLine.Add("El ");
            openingForOnDateSenderWroteLine.Add("Le ");

            endingForOnDateSenderWroteLine = new List<string>();
            endingForOnDateSenderWroteLine.Add("wrote:");
            endingForOnDateSenderWroteLine.Add("escribió:");
            endingForOnDateSenderWroteLine.Add("a écrit:");
            endingForOnDateSenderWroteLine.Add("a écrit :");

            openingsForSentOnLine = new List<string>();
            openingsForSentOnLine.Add("Sent:");
            openingsForSentOnLine.Add("Gesendet:");
            openingsForSentOnLine.Add("Datum:");
            // Any line starting with "Sent from" also counts as a date line, and MessageSent then
            // tries to parse a date from it.
            openingsForSentOnLine.Add("Sent from");
            // "Date" has no colon, so any line starting with that word counts as a date line.
            openingsForSentOnLine.Add("Date");
            // Has no colon, so it matches any line that begins with this word.
            openingsForSentOnLine.Add("Envoyé");
            openingsForSentOnLine.Add("Enviado el: ");

            openingsForSubjectLine = new List<string>();
            openingsForSubjectLine.Add("Subject:");
            // Has no colon; MessageSubject then looks for the first colon after the label's
            // position.
            openingsForSubjectLine.Add("Betreff");
            openingsForSubjectLine.Add("Objet:");

            openingsForToLine = new List<string>();
            openingsForToLine.Add("To:");
            openingsForToLine.Add("An:");
            // Both spaced and unspaced forms are needed because matching is an exact substring
            // search.
            openingsForToLine.Add("À:");
            openingsForToLine.Add("À :");
        }
        #endregion
        #region Line Is...
        internal static bool LineIsSenderLine(string line)
        {
            // A sender line either starts with a From-style label or has the whole "On ... wrote:"
            // shape.
            if (LineStartsWithFromOrEquivalent(line)
                || LineIsInOnDateSenderWroteFormat(line))
            {
                return true;
            }
            else
            {
                return false;
            }
        }
        internal static bool LineIsDateLine(string line)
        {
            // Checked in this order: a sent-date opening, then an "On ... wrote:" line, then any
            // line holding a time.
            if (LineStartsWithItemInList(line, openingsForSentOnLine))
            {
                return true;
            }
            else if (LineIsInOnDateSenderWroteFormat(line))
            {
                return true;
            }
            else if (line.ContainsTime())
            {
                // Any line for which ContainsTime is true is accepted, so a body line holding a
                // time can be taken as the date line when no header line comes before it.
                return true;
            }
            else return false;
        }
        internal static bool LineIsSentToLine(string line)
        {
            // Matches anywhere on the line rather than only at its start.
            if (LineContainsItemInList(line, openingsForToLine))
            {
                return true;
            }
            else
            {
                return false;
            }
        }
        internal static bool LineIsSubjectLine(string line)
        {
            // Found anywhere in the line, so "Betreff" inside ordinary text also marks a line as a
            // subject line.
            if (LineContainsItemInList(line, openingsForSubjectLine))
            {
                return true;
            }
            else
            {
                return false;
            }
        }
        #endregion
        #region Generic
        /// <summary>
        /// Returns at the first item found, in list order; an empty list gives false.
        /// string.Contains with a string argument is an ordinal, case-sensitive search.
        /// </summary>
        internal static bool LineContainsItemInList(string line, List<string> list)
        {
            foreach (var item in list)
            {
                if (line.Contains(item))
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// StartsWith with only a string argument compares using the current culture and is
        /// case-sensitive.
        /// </summary>
        internal static bool LineStartsWithItemInList(string line, List<string> list)
        {
            foreach (var item in list)
            {
                if (line.StartsWith(item))
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Only the first listed item the line contains is used; the line comes back unchanged when
        /// no item matches.
        /// </summary>
        internal static string LineTrimmedFromItemInList(string line, List<string> list)
        {
            foreach (var item in list)
            {
                if (line.Contains(item))
                {
                    return line.TrimmedOfTextFromGivenCharacters(item);
                }
            }
            return line;
        }
        internal static string LineTrimmedFromEndOfItemInList(string line, List<string> list)
        {
            foreach (var item in list)
            {
                if (line.Contains(item))
                {
                    return line.TrimmedFromEndOfGivenCharacters(item);
                }
            }
            return line;
        }
        #endregion
        #region HTML Specific
        /// <summary>
        /// Also tries the line with "&amp;nbsp;" turned into spaces, so "À&amp;nbsp;:" matches the
        /// "À :" entry.
        /// </summary>
        internal static bool HtmlLineContainsItemInList(string line, List<string> list)
        {
            return LineContainsItemInList(line, list)
                || LineContainsItemInList(line.Replace("&nbsp;", " "), list);
        }
        #endregion
        #region Sent From Line Specific
        internal static bool LineStartsWithFromOrEquivalent(string line)
        {
            return LineStartsWithItemInList(line, openingsForFromLine);
        }
        internal static bool LineContainsFromOrEquivalent(string line)
        {
            return LineContainsItemInList(line, openingsForFromLine);
        }
        /// <summary>
        /// Example: "Le 3 juin 2013, Ann a écrit :" starts with "Le " and contains "a écrit :", so
        /// it is true; "On Monday we met" fails the ending test.
        /// </summary>
        internal static bool LineIsInOnDateSenderWroteFormat(string line)
        {
            if (LineStartsWithItemInList(line, openingForOnDateSenderWroteLine)
                && LineContainsItemInList(line, endingForOnDateSenderWroteLine))
            {
                return true;
            }
            else
            {
                return false;
            }
        }
        #endregion
        #region Name Line
        internal static string NameLineWithToPrefixRemoved(string line)
        {
            // The line is cut down around the recipient text before any label is stripped.
            line = SentToNameLineExtractedFromLineWithoutLineBreaks(line);
            // Allow for To:Name rather than To: Name. Then index + 1 works.
            if (line.StartsWith("To:") || line.StartsWith("An:"))
            {
                // The text after the colon is returned untrimmed, so "To: Ann" and "To:Ann" both
                // give a name. Any leading space is removed later by NameWithoutEmailAddress
                // inside PersonOrPeople.
                return line.Substring(line.IndexOf(":") + 1);
            }
            else if (line.StartsWith("À"))// Need to remove À: because the colon has an accent on it.
            {
                // Skips "À:" or "À :" up to and including the colon.
                return line.Substring(line.IndexOf(":") + 1);
            }
            else return line.Trim();
        }
        internal static string SentToNameLineExtractedFromLineWithoutLineBreaks(string line)
        {
            line = line.Trim();
            // These trims include the space after the colon, so "To:Ann" is not matched here and
            // relies on the prefix checks that follow.
            line = line.TrimmedToStartOfGivenCharacters("To: ");
            line = line.TrimmedOfTextFromGivenCharacters("Cc: ");
            line = line.TrimmedOfTextFromGivenCharacters("Subject: ");
            return line;
        }

        internal static string NameLineWithSenderPrefixesRemoved(string line)
        {
            foreach (var item in openingsForFromLine)
            {
                if (line.StartsWith(item))
                {
                    // A line made up of only the label is skipped here, and the loop moves on to
                    // the next item, ending with the trimmed line.
                    if (line.Length > item.Length)
                    {
                        // Also skips the one character after the prefix, normally the space after
                        // the colon.
                        line = line.Substring(item.Length + 1);
                        return line;
                    }
                }
            }
            return line.Trim();
        }
        internal static string NameWithoutEmailAddress(string plainTextLine)
        {
            if (plainTextLine.Contains("<"))
            {
                plainTextLine = plainTextLine.Substring(0, plainTextLine.IndexOf("<"));
            }
            if (plainTextLine.Contains("&lt"))
            {
                plainTextLine = plainTextLine.Substring(0, plainTextLine.IndexOf("&lt"));
            }
            if (plainTextLine.Contains("["))
            {
                plainTextLine = plainTextLine.Substring(0, plainTextLine.IndexOf("["));
            }
            if (plainTextLine.Contains("@"))
            {
                plainTextLine = NameWithoutUnbracketedEmailAddress(plainTextLine);
            }
            plainTextLine = NameWithoutSingleQuotes(plainTextLine);
            return plainTextLine.Trim();
        }
        internal static string NameWithoutUnbracketedEmailAddress(string name)
        {
            name = name.Trim();
            if (name.Contains("@"))
            {
                var sb = new System.Text.StringBuilder();
                string[] bits = name.Split(' ');
                // A single word is kept even when it is an address, so the name is never empty
                // just because of that.
                if (bits.Length == 1)
                {
                    return name;
                }
                for (int index = 0; index < bits.Length; index++)
                {
                    if (bits[index].Contains("@"))
                    {
                        // Keeps only the words before the first one that contains "@".
                        return sb.ToString().Trim();
                    }
                    sb.Append(bits[index]);
                    sb.Append(" ");
                }
            }
            return name;
        }
        internal static string NameWithoutSingleQuotes(string name)
        {
            name = name.Trim();
            // At most one quote is removed from each end.
            if (name.StartsWith("'")) name = name.Substring(1);
            if (name.EndsWith("'")) name = name.Substring(0, name.Length -1);
            return name;
        }
        internal static string LineWithLeadingOnAndTrailingWroteRemoved(string line)
        {
            line = line.Trim();
            // Example: "Le 3 juin 2013, Ann a écrit :" loses "Le " and then everything from "a
            // écrit", giving "3 juin 2013, Ann". The Spanish ending is only matched when a space
            // comes before it.
            if (line.StartsWith("On ") || line.StartsWith("El ") || line.StartsWith("Le "))
            {
                line = line.Substring(3).Trim();
            }
            if (line.EndsWith("wrote:"))
            {
                line = line.Substring(0, line.IndexOf("wrote:"));
            }
            else if (line.EndsWith(" escribió:"))
            {
                line = line.Substring(0, line.IndexOf("escribió:"));
            }
            else if (line.EndsWith("a écrit:") || line.EndsWith("a écrit :"))
            {
                line = line.Substring(0, line.IndexOf("a écrit"));
            }
            return line.Trim();
        }

        /// <summary>
        /// Cleans HTML-encoded recipient text and splits it on ";". For "A &lt;a@x&gt;; B
        /// &lt;b@y&gt;", showAll gives "A; B" and otherwise "A ...".
        /// </summary>
        internal static string PersonOrPeople(string correspondents, bool showAll)
        {
            correspondents = correspondents.Replace("&lt;", "<");   // Replaces < because Outlook
            correspondents = correspondents.Replace("&gt;", ">");   // property data for OST file is encoded.
            correspondents = correspondents.Replace("\"", "");      // Mindless stupid quotation mark thing.
            correspondents = correspondents.Replace("&quot;", "");
            // The ampersand is removed rather than decoded.
            correspondents = correspondents.Replace("&amp;", "");   // Ampersand keyboard code
            correspondents = correspondents.Replace("quot;", "");
            if (correspondents.Contains(";"))
            {
                // Every part is kept, even an empty one. Example: "A; B;" splits into "A", " B"
                // and "", and showAll gives "A; B;".
                string[] bits = correspondents.Split(';');
                if (showAll)
                {
                    var corrs = new System.Text.StringBuilder();
                    for (int index = 0; index < bits.Length; index++)
                    {
                        // A space goes before each name and ";" after every name except the last;
                        // the final Trim removes the leading space.
                        corrs.Append(" ");
                        corrs.Append(NameWithoutEmailAddress(bits[index]));
                        if (index < bits.Length - 1)
                        {
                            corrs.Append(";");
                        }
                    }
                    return corrs.ToString().Trim();
                }
                else
                {
                    // Only the first recipient is shown, and " ..." is added even when the list
                    // held just one name before a trailing ";".
                    return NameWithEllipsisAdded(bits[0]);
                }
            }
            else
            {
                return NameWithoutEmailAddress(correspondents);
            }
        }
        #endregion
        #region Date
        /// <summary>
        /// Only the last month word found is replaced, and every occurrence of it on the line is
        /// replaced.
        /// </summary>
        internal static string TranslateMonth(string line)
        {
            // Words are split on single spaces. A month word that still has a comma attached may
            // fail IsMonthName and then not be translated.
            var words = line.Split(' ');
            string monthAsWritten = string.Empty;
            string monthInEnglish = string.Empty;
            foreach (var word in words)
            {
                if (DateUtils.IsMonthName(word))
                {
                    monthAsWritten = word;
                    monthInEnglish = DateUtils.Translate(word);
                }
            }
            if (monthAsWritten != string.Empty)
            {
                // string.Replace swaps the text wherever it appears in the line, including inside
                // longer words.
                line = line.Replace(monthAsWritten, monthInEnglish);
            }
            return line;
        }
        #endregion
        internal static string NameWithEllipsisAdded(string name)
        {
            // An empty cleaned name still gives " ...".
            return NameWithoutEmailAddress(name) + " ...";
        }
        /// <summary>
        /// "1st" becomes "1"; a word such as "first" is left unchanged because "fir" is not a
        /// number.
        /// </summary>
        internal static string NumberWithAlphaSuffixRemoved(string str)
        {
            string num = string.Empty;
            // Remove suffix from digits because april 1st 2013 io14
            if (str.EndsWith("st") || str.EndsWith("nd") || str.EndsWith("rd") || str.EndsWith("th"))
            {
                num = str.Substring(0, str.Length - 2);
                if (num.IsNumber())
                {
                    return num;
                }
            }
            return str;
        }
        /// <summary>
        /// Uses the same test as NumberWithAlphaSuffixRemoved but returns whether it matched; the
        /// two must be changed together to stay consistent.
        /// </summary>
        internal static bool IsNumberWithAlphaSuffix(string str)
        {
            string num = string.Empty;
            // Remove suffix from digits because april 1st 2013 io14
            if (str.EndsWith("st") || str.EndsWith("nd") || str.EndsWith("rd") || str.EndsWith("th"))
            {
                num = str.Substring(0, str.Length - 2);
                if (num.IsNumber())
                {
                    return true;
                }
            }
            return false;
        }
    }
}
