/*
 * Builds one HTML string of anchor links from an Outlook attachment collection, one link per
 * attachment, joined by a comma and a space.
 */
namespace CyviTia.AddinUtils
{
    using Outlook = Microsoft.Office.Interop.Outlook;

    using System;
    using System.Linq;
    using System.Net;
    using System.Text;

    public static class Attachments
    {
        public static string AttachmentsAsHtmlLinks(Outlook.Attachments olAttachments)
        {
            StringBuilder sbAttachmentLinks = new StringBuilder();

            // Outlook collections are 1-based, so i runs from 1 to Count inclusive. With 3
            // attachments the result is "link1, link2, link3" with no trailing separator, and an
            // empty collection gives an empty string.
            for (int i = 1; i < olAttachments.Count + 1; i++)
            {
                sbAttachmentLinks.Append(AttachmentInHtmlLink(olAttachments[i]));
                if (olAttachments.Count > 1 && i < olAttachments.Count)
                {
                    sbAttachmentLinks.Append(", ");
                }
            }

            return sbAttachmentLinks.ToString();
        }

        #region AttachmentInHtmlLink ...
        private static string AttachmentInHtmlLink(Outlook.Attachment olAttachment)
        {
            // The file name becomes the href and the display name becomes the link text. Both are
            // HTML-encoded so quotes or angle brackets in them cannot break the markup.
            return "<a href=\"" + WebUtility.HtmlEncode(olAttachment.FileName) + "\">" + WebUtility.HtmlEncode(olAttachment.DisplayName) + "</a>";
        }
        #endregion AttachmentInHtmlLink ...
    }

}
