using System;
using System.Linq;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic;
using System.Windows.Forms;
using Microsoft.Win32;


namespace CyviTia.AddinUtils
{
    public static class HTMLCleaner
    {
        public static string CleanHTML(string dirtyHTML)
        {
            string clean = string.Empty;

            // Only this exact substring is changed. Other spellings of page-break-before pass
            // through unchanged.
            if (dirtyHTML.Contains("auto;page-break-before:always"))
            {
                clean = dirtyHTML.Replace("auto;page-break-before:always", "auto;page-break-before:avoid");
            }
            else
            {
                clean = dirtyHTML;
            }

            string appleInterchangeNewlineClass = "class=\"Apple-interchange-newline\"";

            if (clean.Contains(appleInterchangeNewlineClass))
            {
                clean = clean.Replace(appleInterchangeNewlineClass, "");
            }

            // The numeric non-breaking space becomes the named entity.
            clean = clean.Replace("&#160;", "&nbsp;");

            if (PfTOptions.RemoveDivs)
            {
                clean = RemoveDivs(clean);
            }

            // This runs last because cutting each "</div>" down to "<>" leaves pairs for this
            // step to remove.
            clean = RemoveEmptyAngleBrackets(clean);

            return clean;
        }

        private static string RemoveEmptyAngleBrackets(string dirtyHTML)
        {
            // This loops because removing one pair can create another, as in "<<>>".
            while (dirtyHTML.Contains("<>"))
            {
                dirtyHTML = dirtyHTML.Replace("<>", "");
            }

            return dirtyHTML;
        }


        private static string RemoveDivs(string html)
        {
            while (html.Contains("<DIV") || html.Contains("<div"))
            {
                html = RemoveDiv(html);
            }

            return html;
        }

        private static string RemoveDiv(string html)
        {
            string lowerHtml = html.ToLower();

            if (lowerHtml.Contains("<div"))
            {
                int startIndex = lowerHtml.IndexOf("<div");
                int endIndex = lowerHtml.IndexOf(">", startIndex);
                // An opening tag left unclosed runs to the end of the text.
                if (endIndex < 0) endIndex = html.Length - 1;

                string openingDivTag = html.Substring(startIndex, endIndex - startIndex + 1);

                // Replace removes every identical copy of this opening tag at once. All closing
                // "</DIV" and "</div" tags go in the same pass.
                html = html.Replace(openingDivTag, "");
                html = html.Replace("</DIV", "<");
                html = html.Replace("</div", "<");
            }

            return html;
        }


    }
}
