/*
 * Holds one message from an Outlook mail thread, taking its sender, recipient, subject, sent time,
 * tidied HTML and plain text either from a MailItem plus an HTML fragment or from the fragment
 * alone. Both constructors call PlainTextAndHeaderDetailsFromHTMLBody, which writes the header
 * fields and bodyHTML as side effects and returns the body text with its header lines removed. The
 * private helpers are static string filters for sender lines and date/time lines. They cut text at
 * known markers such as "From:", "On", " AM"/" PM" and "&lt", and drop words that date-related
 * predicates reject.
 */
using System;
using System.Text;
using System.Web;
using Microsoft.Office.Interop.Outlook;

namespace CyviTia.AddinUtils
{
    public class clsSubMessage
    {
        #region member variables

        private bool appended;
        private DateTime receivedOn;
        private int attachmentCount;
        private string bodyHTML;
        private string bodyText;
        private string sentFrom;
        private string sentOnText;
        private string sentTo;
        private string subject;

        #endregion

        #region properties

        public bool Appended
        {
            get { return appended; }
            set { appended = value; }
        }

        public int AttachmentCount
        {
            get { return attachmentCount; }
            set { attachmentCount = value; }
        }

        public string BodyHTML
        {
            get { return bodyHTML; }
            set { bodyHTML = value; }
        }

        public string BodyText
        {
            get { return bodyText; }
            set { bodyText = value; }
        }

        public DateTime ReceivedOn
        {
            get { return receivedOn; }
            set { receivedOn = value; }
        }

        /// <summary>
        /// Backed by the sentFrom field.
        /// </summary>
        public string SentBy
        {
            get { return sentFrom; }
            set { sentFrom = value; }
        }

        /// <summary>
        /// Backed by the sentOn field declared next to PlainTextAndHeaderDetailsFromHTMLBody, which
        /// starts at DateTime.MinValue.
        /// </summary>
        public DateTime SentOn
        {
            get { return sentOn; }
            set { sentOn = value; }
        }

        public string SentOnText
        {
            get { return sentOnText; }
            set { sentOnText = value; }
        }

        public string SentTo
        {
            get { return sentTo; }
            set { sentTo = value; }
        }

        public string Subject
        {
            get { return subject; }
            set { subject = value; }
        }

        #endregion

        #region CTORs and shared instance

        public clsSubMessage(MailItem olMail, string subMessageHTML)
        {
            sentFrom = olMail.SenderName;
            sentTo = olMail.To;
            subject = olMail.Subject;
            bodyHTML = Mail.TidyBody(subMessageHTML, true);
            bodyText = PlainTextAndHeaderDetailsFromHTMLBody(subMessageHTML);
            sentOn = olMail.SentOn;      
            sentOnText = olMail.SentOn.ToString();
            appended = false;
            attachmentCount = Mail.CountOfNonEmbeddedAttachments(olMail);
        }

        /// <summary>
        /// Builds a message quoted inside another mail, so every header value comes only from
        /// parsing the fragment. sentOnText and attachmentCount keep their defaults (null and 0).
        /// </summary>
        public clsSubMessage(string subMessageHTML)
        {      
            bodyText = PlainTextAndHeaderDetailsFromHTMLBody(subMessageHTML);       
            appended = true;   
        }

        #endregion

        #region exposed methods
        private DateTime sentOn = DateTime.MinValue;

        /// <summary>
        /// Parses the HTML once into tidied HTML and plain text, then hands the non-empty
        /// plain-text lines to the sender, date, recipient and subject parsers. Each parser scans
        /// the same line array. Callers depend on the field writes, not only on the returned text.
        /// </summary>
        public string PlainTextAndHeaderDetailsFromHTMLBody(string HTMLbody)
        {
            bodyHTML = Mail.TidyBody(HTMLbody, true);
            
            bodyText = Mail.PlainText(HTMLbody);      
      
            string[] lines = bodyText.Split(new string[] { "\n", Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);

            sentFrom = MessageSender.Name(lines);
      
            sentOn = MessageSent.On(lines);

            sentTo = MessageSentTo.Name(lines, true)
                ;
            subject = MessageSubject.Line(lines);

            return MessagePlainTextBody.WithoutHeadings(bodyText);
        }

        #endregion

        #region private utility methods


        /// <summary>
        /// Turns a raw date line into tokens for DateTime parsing, and the order of the steps
        /// matters. For "Monday, March 3, 2014 4:15 PM Importance", the first step cuts after "
        /// PM", the second removes "Monday", and the third turns commas into spaces and trims,
        /// giving "March 3  2014 4:15 PM". Only then does the word filter drop tokens its
        /// predicates do not accept.
        /// </summary>
        private static string PreparedDateAndTimeString(string strDateAndTime)
        {
            strDateAndTime = TrimNonDateTimeTextFromEnd(strDateAndTime);
            strDateAndTime = DateAndTimeStringWithDayOfWeekRemoved(strDateAndTime);
            strDateAndTime = strDateAndTime.Replace(",", " ").Trim();
            strDateAndTime = DateTimeStringWithUnwantedWordsRemoved(strDateAndTime);
            strDateAndTime = strDateAndTime.Replace(" at ", " ");

            return strDateAndTime;
        }

        /// <summary>
        /// Returns an empty string when the trimmed line does not begin with "Sent:".
        /// </summary>
        private static string RemoveSentFromStartOfLine(string str)
        {
            string output = string.Empty;

            if (str.TrimStart().StartsWith("Sent:"))
            {
                output = str.Substring(5);
            }

            return output;
        }

        /// <summary>
        /// Keeps text up to the end of the time, checking " AM" before " PM". For "3 March 2014
        /// 16:15 Importance", which has neither, the cut lands two characters after the first
        /// colon, giving "3 March 2014 16:15".
        /// </summary>
        private static string TrimNonDateTimeTextFromEnd(string str)
        {
            string output = string.Empty;

            if (String.IsNullOrEmpty(str))
            {
                output = string.Empty;
            }
            else if (str.Contains(" AM"))
            {
                output = str.Substring(0, str.IndexOf(" AM") + 3).Trim();
            }
            else if (str.Contains(" PM"))
            {
                output = str.Substring(0, str.IndexOf(" PM") + 3).Trim();
            }
            else
            {
                output = str.Substring(0, str.IndexOf(":") + 3).Trim();
            }

            return output;
        }

        /// <summary>
        /// The "sent from" test must come before the broader "sent" test, or such lines would count
        /// as date lines. "on " keeps its trailing space so words merely starting with "on" do not
        /// match.
        /// </summary>
        private static bool LineIsDateLine(string line)
        {
            if (line.ToLower().StartsWith("sent from")) return false;
            if (line.ToLower().StartsWith("sent")) return true;
            if (line.ToLower().StartsWith("date")) return true;
            if (line.ToLower().StartsWith("envoyé")) return true;
            if (line.ToLower().StartsWith("on ")) return true;
            return false;
        }

        /// <summary>
        /// Uses Contains and is case-sensitive, so "From:" or an "On"…"wrote:" pair anywhere in the
        /// line counts, not only at its start.
        /// </summary>
        private static bool TextLineStartsNewSubMessage(string line)
        {
            if (line.Contains("From:"))
            {
                return true;
            }
            if ((line.Contains("On")) && (line.Contains("wrote:")))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Converts to plain text before splitting. Only Environment.NewLine is treated as a line
        /// break, and input without one is returned whole.
        /// </summary>
        private static string FirstLine(string strMessage)
        {
            if (string.IsNullOrEmpty(strMessage)) return string.Empty;
            strMessage = Mail.PlainText(strMessage);
            string output = string.Empty;
            if (strMessage.Contains(Environment.NewLine))
            {
                output = strMessage.Substring(0, strMessage.IndexOf(Environment.NewLine)).Trim();
            }
            else output = strMessage;
            return output;
        }

        /// <summary>
        /// Chooses a strategy from the first line. Header-style lines ("From", "On behalf of",
        /// "De:", "Expéditeur:") have their prefix stripped and are cleaned. "On … wrote" lines
        /// have their date words filtered out. Anything else falls back to the last "from:" line in
        /// the message. Parse errors are logged and leave an empty name.
        /// </summary>
        private string SubMessageSender(string strMessage)
        {
            string output = FirstLine(strMessage);
            output = StringWithTrailingColonRemoved(output);

            string senderName = string.Empty;
            
            if (output.StartsWith("From") || output.ToLower().StartsWith("on behalf of")
                || output.StartsWith("De:")
                || (output.StartsWith("Expéditeur:")))
            {
                try
                {
                    output = SenderNameLineWithKnownPreFixesRemoved(output);
                    
                    senderName = TrimNameFromKnownUnwantedCharacters(output);
                }
                catch (Exception ex)
                {
                    Log.Error(ex, "firstline: " + output);
                }
                
            }
            else if (output.StartsWith("On"))
            {
                try
                {
                    // Drops "On ", then cuts before any "&lt" address. For "On Mon 3 Mar 2014 at
                    // 16:15 Jane Doe &lt;…", what remains before filtering is "Mon 3 Mar 2014 at
                    // 16:15 Jane Doe".
                    output = output.Substring(3);

                    if (output.Contains("&lt"))
                        output = output.Substring(0, output.IndexOf("&lt")).Trim();
                    output = output.Replace("&quot", "");
                    output = output.Replace("  ", " ");

                    senderName = StringWithNumbersMonthsAndDayNamesRemoved(output);

                }
                catch (Exception ex)
                {
                    Log.Error(ex, "first line starting with on: " + output);
                }
            }
            else
            {
                senderName = SenderFromMessageLines(strMessage);
            }



            return senderName.Trim();
        }

        /// <summary>
        /// The loop does not stop at a match, so when several lines start with "from:" the last one
        /// wins. The prefix test runs on the untrimmed line, so indented lines are not matched.
        /// </summary>
        private static string SenderFromMessageLines(string message)
        {
            string output = string.Empty;
           string[] lines = message.Split(new string[] { Environment.NewLine }, StringSplitOptions.None);

            for (int i = 0; i < lines.Length; i++)
            {
                if (lines[i].ToLower().StartsWith("from:"))
                {
                    output = lines[i].Trim().Substring(5);
                }
            }

            return output.Trim();
        }

        /// <summary>
        /// Keeps only space-separated words that none of the predicates flag as integer, month, day
        /// name, "at", or colon- or slash-separated number. The kept words come back joined by
        /// single spaces with a trailing space, which SubMessageSender trims.
        /// </summary>
        private static string StringWithNumbersMonthsAndDayNamesRemoved(string str)
        {
            str = str.Replace(",", "");
            str = str.Replace("AM", "");
            str = str.Replace("PM", "");

            string[] parts = str.Split(' ');
            StringBuilder output = new StringBuilder();

            foreach (string part in parts)
            {
                if ((!part.IsInteger() && !DateUtils.IsMonthName(part)) && (part != "at")
                    && (!part.IsNumberWithColonSeparator()) && (!part.IsNumberWithSlashSeparator())
                  && !DateUtils.IsDayName(part))
                {
                    output.Append(part);
                    output.Append(" ");
                }
            }

            return output.ToString();
        }

        /// <summary>
        /// Trims first and removes at most one trailing colon.
        /// </summary>
        private static string StringWithTrailingColonRemoved(string str)
        {
            str = str.Trim();
            if (str.EndsWith(":"))
            {
                str = str.Substring(0, str.Length - 1);
            }

            return str;
        }

        /// <summary>
        /// Input with no colon is returned unchanged. Otherwise " PM" is looked for before " AM",
        /// and the fallback cut lands two characters after the first colon.
        /// </summary>
        private static string DateAndTimeStringTruncatedAtEndOfTime(string str)
        {
            str = StringWithTrailingColonRemoved(str);
            string output = string.Empty;
            if (str.Contains(":"))
            {
                if (str.Contains(" PM"))
                {
                    output = str.Substring(0, str.IndexOf(" PM") + 3);
                }
                else if (str.Contains(" AM"))
                {
                    output = str.Substring(0, str.IndexOf(" AM") + 3);
                }
                else if (str.Contains(":"))
                {
                    output = str.Substring(0, str.IndexOf(":") + 3).Trim();
                }
            }
            else
            {
                output = str;
            }
            return output;
        }

        private static string DateAndTimeStringWithDayOfWeekRemoved(string str)
        {
            // The "day" check is a cheap guard. Only full English day names, matched
            // case-sensitively, are removed.
            if (str.Contains("day"))
            {
                str = str.Replace("Sunday", "");
                str = str.Replace("Monday", "");
                str = str.Replace("Tuesday", "");
                str = str.Replace("Wednesday", "");
                str = str.Replace("Thursday", "");
                str = str.Replace("Friday", "");
                str = str.Replace("Saturday", "");
            }

            return str;
        }

        /// <summary>
        /// The single &amp; makes both TryParse calls run even when the first fails. The result
        /// takes year, month and day from strDate and hour, minute and second from strTime. For
        /// "3/4/2014" and "4:15 PM" that is that date at 16:15:00, read in the current culture. If
        /// either parse fails, the method logs and returns DateTime.MinValue.
        /// </summary>
        private static DateTime DateTimeFromDateStringAndTimeString(string strDate, string strTime)
        {
            DateTime date1;
            DateTime time1;

            if (DateTime.TryParse(strDate, out date1) & DateTime.TryParse(strTime, out time1))
            {
                return new DateTime(date1.Year,
                                  date1.Month,
                                  date1.Day,
                                  time1.Hour,
                                  time1.Minute,
                                  time1.Second);
            }
            else
            {
                Log.Record("DateTime.Parse failed for: " + strDate + " " + strTime);
                return DateTime.MinValue;
            }
        }

        /// <summary>
        /// Parses the whole string as one date and time. On failure it logs and returns
        /// DateTime.MinValue.
        /// </summary>
        private static DateTime DateTimeFromTimeString(string strDate)
        {
            DateTime date1;

            if (DateTime.TryParse(strDate, out date1))
            {
                return date1;
            }
            else
            {
                Log.Record("DateTime.Parse failed for: " + strDate);
                return DateTime.MinValue;
            }
        }

        private static string DateTimeStringWithUnwantedWordsRemoved(string str)
        {
            // Splits on single spaces, so runs of spaces produce empty parts. Those parts are kept
            // only if one of the predicates accepts them.
            string[] parts = str.Split(' ');
            StringBuilder output = new StringBuilder();

            foreach (string part in parts)
            {
                if ((part.IsNumber()) || (part.IsAMorPM()) || (DateUtils.IsMonthName(part)) || (part.IsNumberWithSlashSeparator())
                    || (part.IsNumberWithColonSeparator()))
                {
                    output.Append(part);
                    output.Append(" ");
                }
            }

            return output.ToString();
        }

        /// <summary>
        /// For each marker present ("&amp;lt", "[", "Sent: ") the name goes through
        /// TrimmedOfTextFromGivenCharacters, and HTML entities are then decoded. A failed decode
        /// keeps the undecoded name. The final filter is applied in every case.
        /// </summary>
        private static string TrimNameFromKnownUnwantedCharacters(string name)
        {

            if (name.Contains("&lt"))
                name = name.TrimmedOfTextFromGivenCharacters("&lt");
            if (name.Contains("["))
                name = name.TrimmedOfTextFromGivenCharacters("[");
            if (name.Contains("Sent: "))
                name = name.TrimmedOfTextFromGivenCharacters("Sent: ");

            try
            {
                var cleanOutput = HttpUtility.HtmlDecode(name);
                name = cleanOutput;
            }
            catch (Exception)
            {
                
            }
            
            name = name.CharactersAndSpacesOnly();
            return name;
        }

        /// <summary>
        /// The prefix checks run in sequence, so one line can lose more than one. "From: On behalf
        /// of Jane Doe" becomes "On behalf of Jane Doe", then "Jane Doe". The "From:" cut skips six
        /// characters, one past the colon, assuming a following space. The length guards stop
        /// Substring from being called on a line shorter than the cut.
        /// </summary>
        private static string SenderNameLineWithKnownPreFixesRemoved(string line)
        {
            if (line.StartsWith("From:"))
            {
                if (line.Length > 5)
                    line = line.Substring(6);
            }

            if (line.StartsWith("On behalf of"))
            {
                if (line.Length > 12)
                    line = line.Substring(13);
            }

            if (line.StartsWith("De:"))
            {
                if (line.Length > 3)
                    line = line.Substring(3);
            }

            if (line.StartsWith("Expéditeur:"))
            {
                if (line.Length > 10)
                    line = line.Substring(11);
            }

            return line.Trim();
        }


        #endregion
    }
}
