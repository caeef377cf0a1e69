using System;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;

namespace CyviTia.AddinUtils
{
    /// <summary>
    /// Word and line tests used when reading quoted message headers, and the cuts used on HTML
    /// elements and header lines. Text is matched as it stands (ordinal), except file extensions
    /// and AM/PM, which match in any case.
    /// </summary>
    public static class StringExtensions
    {
        // ".jpeg" before ".jpg" and ".tiff" before ".tif", so the longer form wins at the same place.
        private static readonly string[] imageFileExtensions = { ".jpeg", ".jpg", ".png", ".gif", ".bmp", ".tiff", ".tif" };

        #region Image file names
        public static bool ContainsImageFileExtension(this string str)
        {
            return str.IndexOfEndOfImageFileName() > -1;
        }

        /// <summary>
        /// The index just after the first image extension, or -1 when there is none:
        /// "image001.png@01D3" gives 12, so Substring(0, 12) is "image001.png".
        /// </summary>
        public static int IndexOfEndOfImageFileName(this string str)
        {
            int start = int.MaxValue;
            int end = -1;
            foreach (string extension in imageFileExtensions)
            {
                int index = str.IndexOf(extension, StringComparison.OrdinalIgnoreCase);
                if (index > -1 && index < start)
                {
                    start = index;
                    end = index + extension.Length;
                }
            }
            return end;
        }

        public static bool IsImageFileName(this string str)
        {
            return imageFileExtensions.Any(extension => str.Trim().EndsWith(extension, StringComparison.OrdinalIgnoreCase));
        }
        #endregion

        #region Date and number words
        public static bool ContainsMonthName(this string line)
        {
            return line.Split(' ', ',').Any(DateUtils.IsMonthName);
        }

        /// <summary>
        /// True when the line holds a clock time such as "9:05" or "14:05:00".
        /// </summary>
        public static bool ContainsTime(this string line)
        {
            return Regex.IsMatch(line, @"\b\d{1,2}:\d{2}\b");
        }

        public static bool IsAMorPM(this string word)
        {
            return word.Equals("AM", StringComparison.OrdinalIgnoreCase) || word.Equals("PM", StringComparison.OrdinalIgnoreCase);
        }

        public static bool IsFourDigitNumber(this string word)
        {
            return word.Length == 4 && word.All(char.IsDigit);
        }

        public static bool IsThreeDigitNumber(this string word)
        {
            return word.Length == 3 && word.All(char.IsDigit);
        }

        /// <summary>
        /// A whole number, optionally signed: "2014" and "-3", not "3.5" or "1st".
        /// </summary>
        public static bool IsInteger(this string word)
        {
            return int.TryParse(word, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, out _);
        }

        /// <summary>
        /// Digits with at most one decimal point: "3", "2014" and "3.5", not "1st" or "3/4".
        /// </summary>
        public static bool IsNumber(this string word)
        {
            return double.TryParse(word, NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, out _);
        }

        /// <summary>
        /// A time such as "10:15" or "10:15:00".
        /// </summary>
        public static bool IsNumberWithColonSeparator(this string word)
        {
            return Regex.IsMatch(word, @"^\d+(:\d+)+$");
        }

        /// <summary>
        /// A date such as "3/4/2013".
        /// </summary>
        public static bool IsNumberWithSlashSeparator(this string word)
        {
            return Regex.IsMatch(word, @"^\d+(/\d+)+$");
        }
        #endregion

        #region Cleaning
        /// <summary>
        /// Keeps letters and white space only, so quotes, commas and digits go: "'Smith, John'"
        /// gives "Smith John".
        /// </summary>
        public static string CharactersAndSpacesOnly(this string str)
        {
            return new string(str.Where(c => char.IsLetter(c) || char.IsWhiteSpace(c)).ToArray());
        }

        public static string RemoveNewLineCharacters(this string str)
        {
            return str.Replace("\r", "").Replace("\n", "");
        }

        public static string WithNewLineReturnRemoved(this string str)
        {
            return str.RemoveNewLineCharacters();
        }

        /// <summary>
        /// Collapses every run of blank lines, so no empty line is left between lines of text.
        /// </summary>
        public static string RemoveDoubleNewLineCharacters(this string str)
        {
            string doubleNewLine = Environment.NewLine + Environment.NewLine;
            while (str.Contains(doubleNewLine))
            {
                str = str.Replace(doubleNewLine, Environment.NewLine);
            }
            return str;
        }
        #endregion

        #region Cuts
        /// <summary>
        /// The text between the first pair of matching quotes, double or single: for
        /// "src=\"cid:image001.png\" alt=x" it is "cid:image001.png". Empty when there is no pair.
        /// </summary>
        public static string TextWithinFirstSetOfQuotes(this string str)
        {
            int start = str.IndexOfAny(new[] { '"', '\'' });
            int end = start < 0 ? -1 : str.IndexOf(str[start], start + 1);
            return end < 0 ? string.Empty : str.Substring(start + 1, end - start - 1);
        }

        /// <summary>
        /// Cuts at the first '@' or space: "image001.png@01D3" gives "image001.png". Null stays null.
        /// </summary>
        public static string TrimToAtOrSpace(this string str)
        {
            int index = str == null ? -1 : str.IndexOfAny(new[] { '@', ' ' });
            return index < 0 ? str : str.Substring(0, index);
        }

        /// <summary>
        /// Drops what follows the given characters, keeping them: "10:15 AM (UTC)" with " AM"
        /// gives "10:15 AM".
        /// </summary>
        public static string TrimmedFromEndOfGivenCharacters(this string str, string characters)
        {
            int index = str.IndexOf(characters, StringComparison.Ordinal);
            return index < 0 ? str : str.Substring(0, index + characters.Length);
        }

        /// <summary>
        /// Drops the given characters and what follows them: "John Cc: Fred" with "Cc: " gives
        /// "John ".
        /// </summary>
        public static string TrimmedOfTextFromGivenCharacters(this string str, string characters)
        {
            int index = str.IndexOf(characters, StringComparison.Ordinal);
            return index < 0 ? str : str.Substring(0, index);
        }

        /// <summary>
        /// Drops what comes before the given characters, keeping them: "Sent: Monday To: John"
        /// with "To: " gives "To: John".
        /// </summary>
        public static string TrimmedToStartOfGivenCharacters(this string str, string characters)
        {
            int index = str.IndexOf(characters, StringComparison.Ordinal);
            return index < 0 ? str : str.Substring(index);
        }
        #endregion
    }
}
