/*
 * Maps month and day names in English, French, German and Spanish, in full and abbreviated forms,
 * to English full names. It also strips an am/pm tail from text lines. Init must run before any
 * lookup, because until then the dictionaries and the list are null. Matching uses the default
 * ordinal, case-sensitive comparer, so "janvier" matches but "Janvier" does not, and accented keys
 * need their accents.
 */
namespace CyviTia.AddinUtils
{
    #region using ...

    using System;
    using System.Collections.Generic;
    using System.Linq;
    #endregion using ...

    public static class DateUtils
    {
        #region variables, init
        /// <summary>
        /// The keys are the surface forms that appear in text. The values are always the English
        /// full name.
        /// </summary>
        static IDictionary<string, string> monthNames;
        static IDictionary<string, string> dayNames;
        /// <summary>
        /// Spaced am/pm markers, searched in list order by TrimmedAfterAMorPM.
        /// </summary>
        static List<string> amORpm;

        public enum Languages
        {
            NotKnown,
            English,
            French,
            German,
            Spanish
        }

        public static Languages EmailLanguages = Languages.NotKnown;

        /// <summary>
        /// Each call replaces all three collections with fresh instances, so a second call resets
        /// them rather than adding to them. Keys must be unique within each dictionary, because Add
        /// throws on a repeat.
        /// </summary>
        public static void Init()
        {
            monthNames = new Dictionary<string, string>();

            // The identity entries let English full names pass through Translate unchanged and
            // count as month names.
            monthNames.Add("January", "January");
            monthNames.Add("Jan.", "January");
            monthNames.Add("Jan", "January");

            monthNames.Add("February", "February");
            monthNames.Add("Feb.", "February");
            monthNames.Add("Feb", "February");

            monthNames.Add("March", "March");
            monthNames.Add("Mar.", "March");
            monthNames.Add("Mar", "March");

            monthNames.Add("April", "April");
            monthNames.Add("Apr.", "April");
            monthNames.Add("Apr", "April");

            // May gets only one key because the full name is already three letters.
            monthNames.Add("May", "May");

            monthNames.Add("June", "June");
            monthNames.Add("Jun.", "June");
            monthNames.Add("Jun", "June");

            monthNames.Add("July", "July");
            monthNames.Add("Jul.", "July");
            monthNames.Add("Jul", "July");

            monthNames.Add("August", "August");
            monthNames.Add("Aug.", "August");
            monthNames.Add("Aug", "August");

            monthNames.Add("September", "September");
            monthNames.Add("Sept", "September");
            monthNames.Add("Sep.", "September");
            monthNames.Add("Sep", "September");

            monthNames.Add("October", "October");
            monthNames.Add("Oct.", "October");
            monthNames.Add("Oct", "October");

            monthNames.Add("November", "November");
            monthNames.Add("Nov.", "November");
            monthNames.Add("Nov", "November");

            monthNames.Add("December", "December");
            monthNames.Add("Dec.", "December");
            monthNames.Add("Dec", "December");


            //French
            monthNames.Add("janvier", "January");
            monthNames.Add("janv.", "January");

            // Accented keys such as "février" match only with the accent, so "fevrier" is not
            // found.
            monthNames.Add("février","February");
            monthNames.Add("févr.","February");

            monthNames.Add("mars","March");
            // "mar." is also a dayNames key for Tuesday. Translate checks months first, so "mar."
            // translates to March.
            monthNames.Add("mar.","March");

            monthNames.Add("avril","April");
            monthNames.Add("avr.", "April");
            monthNames.Add("mai", "May");
            monthNames.Add("juin", "June");
            monthNames.Add("juillet", "July");
            monthNames.Add("juil.", "July");
            monthNames.Add("août", "August");
            monthNames.Add("septembre", "September");
            monthNames.Add("sept.", "September");
            monthNames.Add("octobre", "October");
            monthNames.Add("oct.", "October");
            monthNames.Add("novembre", "November");
            monthNames.Add("nov.", "November");
            monthNames.Add("décembre", "December");
            monthNames.Add("déc.", "December");

            //Spanish
            monthNames.Add("enero", "January");
            monthNames.Add("ene.", "January");
            monthNames.Add("ene", "January");

            monthNames.Add("febrero", "February");
            monthNames.Add("feb.", "February");
            monthNames.Add("feb", "February");

            monthNames.Add("marzo", "March");

            monthNames.Add("abril", "April");
            monthNames.Add("abr.", "April");
            monthNames.Add("abr", "April");

            monthNames.Add("mayo", "May");
            monthNames.Add("junio", "June");
            monthNames.Add("jun.", "June");
            monthNames.Add("jun", "June");
            monthNames.Add("julio", "July");
            monthNames.Add("jul.", "July");
            monthNames.Add("jul", "July");

            monthNames.Add("agosto", "August");

            monthNames.Add("septiembre", "September");
            // "set." and "set" are extra Spanish abbreviations for September, alongside the full
            // name.
            monthNames.Add("set.", "September");
            monthNames.Add("set", "September");

            monthNames.Add("octubre", "October");
            monthNames.Add("oct", "October");

            monthNames.Add("noviembre", "November");
            monthNames.Add("nov", "November");

            monthNames.Add("diciembre", "December");
            monthNames.Add("dic.", "December");
            monthNames.Add("dic", "December");

            //German
            monthNames.Add("Januar", "January");

            monthNames.Add("Jän.", "January");

            monthNames.Add("Februar", "February");

            monthNames.Add("März", "March");

            // "Mai" is a separate key from the French "mai" because keys are case-sensitive.
            monthNames.Add("Mai", "May");

            monthNames.Add("Juni", "June");

            monthNames.Add("Juli", "July");

            monthNames.Add("Juil.", "July");

            // "Sept." differs from English "Sept" by the period and from French "sept." by case,
            // so all three are distinct keys.
            monthNames.Add("Sept.", "September");

            monthNames.Add("Oktober", "October");
            monthNames.Add("Okt.", "October");
            monthNames.Add("Dez.", "December");


            //Day translations

            dayNames = new Dictionary<string, string>();

            // Day keys follow the same rules as month keys: exact, case-sensitive, and mapped to
            // English full names.
            dayNames.Add("Sunday", "Sunday");
            dayNames.Add("Sun", "Sunday");


            dayNames.Add("Monday", "Monday");
            dayNames.Add("Mon", "Monday");

            dayNames.Add("Tuesday", "Tuesday");
            dayNames.Add("Tues", "Tuesday");
            dayNames.Add("Tue", "Tuesday");

            dayNames.Add("Wednesday", "Wednesday");
            dayNames.Add("Wed", "Wednesday");

            dayNames.Add("Thursday", "Thursday");
            dayNames.Add("Thurs", "Thursday");
            dayNames.Add("Thur", "Thursday");
            dayNames.Add("Thu", "Thursday");

            dayNames.Add("Friday", "Friday");
            dayNames.Add("Fri", "Friday");

            dayNames.Add("Saturday", "Saturday");
            dayNames.Add("Sat", "Saturday");

            //French
            dayNames.Add("dimanche", "Sunday");

            dayNames.Add("lundi", "Monday");

            dayNames.Add("mardi", "Tuesday");

            dayNames.Add("mercredi", "Wednesday");

            dayNames.Add("jeudi", "Thursday");

            dayNames.Add("vendredi", "Friday");

            dayNames.Add("samedi","Saturday");

            dayNames.Add("dim.", "Sunday");

            dayNames.Add("lun.", "Monday");

            dayNames.Add("mar.", "Tuesday");

            dayNames.Add("mer.", "Wednesday");

            dayNames.Add("jeu.", "Thursday");

            dayNames.Add("ven.", "Friday");

            dayNames.Add("sam.", "Saturday");

            //German
            dayNames.Add("Sonntag", "Sunday");

            dayNames.Add("Montag", "Monday");

            dayNames.Add("Dienstag", "Tuesday");

            dayNames.Add("Mittwoch", "Wednesday");

            dayNames.Add("Donnerstag", "Thursday");

            dayNames.Add("Freitag", "Friday");

            dayNames.Add("Samstag","Saturday");

            dayNames.Add("Son", "Sunday");

            // The two-letter German and Spanish forms match only when the whole word passed in is
            // exactly that string, never part of a longer word.
            dayNames.Add("Mo", "Monday");

            dayNames.Add("Di", "Tuesday");

            dayNames.Add("Mi","Wednesday");

            dayNames.Add("Do", "Thursday");

            dayNames.Add("Fr", "Friday");

            dayNames.Add("Sa", "Saturday");

            //Spanish
            dayNames.Add("domingo", "Sunday");

            dayNames.Add("lunes", "Monday");

            dayNames.Add("martes","Tuesday");

            dayNames.Add("miércoles", "Wednesday");

            dayNames.Add("jueves", "Thursday");

            dayNames.Add("viernes", "Friday");

            dayNames.Add("sábado","Saturday");

            dayNames.Add("Lu", "Monday");

            dayNames.Add("Ma", "Tuesday");

            dayNames.Add("Ju","Thursday");

            dayNames.Add("Vi", "Friday");



            // Each marker is padded with spaces so that letters inside words such as "Amsterdam"
            // are not matched. The comma variants cover a time followed by more text.
            amORpm = new List<string>();

            amORpm.Add(" am ");
            amORpm.Add(" AM ");
            amORpm.Add(" am, ");
            amORpm.Add(" AM, ");

            amORpm.Add(" pm ");
            amORpm.Add(" PM ");
            amORpm.Add(" pm, ");
            amORpm.Add(" PM, ");

        }
        #endregion variables, init

        #region Month Name functions ...
        /// <summary>
        /// True only for an exact key, so "january" or "Jan," returns false.
        /// </summary>
        public static bool IsMonthName(string word)
        {
            if (monthNames.ContainsKey(word))
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Same exact-match rule as IsMonthName, applied to the day table.
        /// </summary>
        public static bool IsDayName(string word)
        {
            if (DateUtils.dayNames.ContainsKey(word))
            {
                return true;
            }
            else
            {
                return false;
            }

        }

        /// <summary>
        /// Months are tried before days. An unknown word returns null, because a failed TryGetValue
        /// sets the out value to null. A null word makes each lookup throw; the exception is logged
        /// and the string.Empty start value is returned.
        /// </summary>
        public static string Translate(string word)
        {
            string translation = string.Empty;

            try
            {
                monthNames.TryGetValue(word, out translation);
            }
            catch (Exception ex)
            {
                Log.Error(ex, "Key:" + word, "", false);
            }

            // The day lookup runs only if the month lookup found nothing. A word present in both
            // tables therefore always resolves to the month.
            if (string.IsNullOrEmpty(translation))
            {
                try
                {
                    dayNames.TryGetValue(word, out translation);
                }
                catch (Exception ex)
                {
                    Log.Error(ex, "Key:" + word, "", false);
                }
            }

            return translation;
        }


        #endregion Month Name functions ...

        #region Remove am/pm ...
        /// <summary>
        /// Only the first marker found in list order is handled. A line with both " am " and " pm "
        /// is processed for " am " alone, and a line with no marker comes back unchanged.
        /// </summary>
        public static string TrimmedAfterAMorPM(string line)
        {
            foreach (string item in amORpm)
            {
                // Contains is case-sensitive, which is why both "am" and "AM" variants are listed.
                if (line.Contains(item))
                {
                    // The line is passed through TrimmedFromEndOfGivenCharacters with the matched
                    // marker and then trimmed of whitespace.
                    line = line.TrimmedFromEndOfGivenCharacters(item);
                    line = line.Trim();
                    //When AM/pm in the middle of "... to ..."
                    if (line.EndsWith(","))
                    {
                        // Removes exactly one trailing comma. For example, "9:00 - 10:00," becomes
                        // "9:00 - 10:00".
                        line = line.Substring(0, line.Length - 1);
                    }

                    return line;
                }
            }

            return line;
        }
        #endregion Remove am/pm ...
    }
}
