// Stand-in for Microsoft Word's interop assembly (Microsoft.Office.Interop.Word): Word cannot run
// here. It holds only the members the add-in calls. This file: the document, an ordered list of
// HTML parts that SaveAs writes as HTML (which Word opens as a .doc) and ExportAsFixedFormat turns
// into a PDF with HtmlRenderer.PdfSharp.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using HtmlAgilityPack;
using PdfSharp;
using PdfSharp.Drawing;
using PdfSharp.Fonts;
using PdfSharp.Pdf;
using TheArtOfDev.HtmlRenderer.PdfSharp;

namespace Microsoft.Office.Interop.Word
{
    public class _Document
    {
        internal static readonly object PageBreak = new object();
        const int Margin = 36; // points, on every side of an A4 page in the PDF

        /// <summary>The main text in order: HTML strings, Paragraphs, Tables and PageBreak.</summary>
        internal readonly List<object> Body = new List<object>();
        internal readonly StringBuilder Styles = new StringBuilder();
        internal readonly ParagraphFormat Whole = new ParagraphFormat();
        internal readonly Paragraph Header, Footer;
        readonly Documents owner;

        internal _Document(Documents owner)
        {
            this.owner = owner;
            Header = new Paragraph(this);
            Footer = new Paragraph(this);
            ActiveWindow = new Window(this);
        }

        public Window ActiveWindow { get; }
        public Bookmarks Bookmarks => new Bookmarks { Doc = this };
        public Characters Characters => new Characters { Last = Content };
        public Words Words => new Words { Last = Content };
        /// <summary>Ranges over the main text stand for its end: that is where they insert.</summary>
        public Range Content => new Range(this, null);
        public IEnumerable Sections => new[] { new Section { Headers = new HeadersFooters { Part = Header }, Footers = new HeadersFooters { Part = Footer } } };
        public Tables Tables => new Tables { Doc = this };

        public Range Range(object Start = null, object End = null) => Content;
        public Range Range(ref object Start, ref object End) => Content;

        /// <summary>Writes the document as HTML; a name without a folder goes to Documents, as in Word.</summary>
        public void SaveAs(object FileName, params object[] Options) => File.WriteAllText(FullPath(FileName), Html(Body, false), Encoding.UTF8);

        public void SaveAs(ref object FileName, ref object FileFormat, ref object LockComments, ref object Password,
            ref object AddToRecentFiles, ref object WritePassword, ref object ReadOnlyRecommended, ref object EmbedTrueTypeFonts,
            ref object SaveNativePictureFormat, ref object SaveFormsData, ref object SaveAsAOCELetter, ref object Encoding,
            ref object InsertLineBreaks, ref object AllowSubstitutions, ref object LineEnding, ref object AddBiDiMarks) => SaveAs(FileName);

        /// <summary>
        /// Writes the document as an A4 PDF: each run of text between page breaks starts a page; the
        /// header and footer (page fields filled in) go on every page; links work, and when asked each
        /// bookmark (named anchor) but hidden ones gets an outline entry. HtmlRenderer's PdfGenerator
        /// ignores page-break-before, finds anchors by id only and numbers link targets from 0 where
        /// PDFsharp counts from 1, so pages and links are made here.
        /// </summary>
        public void ExportAsFixedFormat(string OutputFileName, WdExportFormat ExportFormat, bool OpenAfterExport = false,
            WdExportOptimizeFor OptimizeFor = 0, WdExportRange Range = 0, int From = 1, int To = 1, WdExportItem Item = 0,
            bool IncludeDocProps = false, bool KeepIRM = true, WdExportCreateBookmarks CreateBookmarks = 0,
            bool DocStructureTags = true, bool BitmapMissingFonts = true, bool UseISO19005_1 = false, object FixedFormatExtClassPtr = null)
        {
            if (GlobalFontSettings.FontResolver == null) GlobalFontSettings.FontResolver = new FontFiles();
            var runs = new List<List<object>> { new List<object>() };
            foreach (var part in Body)
                if (part == PageBreak) runs.Add(new List<object>());
                else runs[runs.Count - 1].Add(part);
            var pdf = new PdfDocument();
            var a4 = PageSizeConverter.ToSize(PageSize.A4);
            var text = new XSize(a4.Width - 2 * Margin, a4.Height - 2 * Margin);
            var names = new List<string>();
            var laidOut = new List<(HtmlContainer Html, int FirstPage)>();
            int PageOf(XRect r, int firstPage) => Math.Min(pdf.PageCount - 1, firstPage + Math.Max(0, (int)((r.Top - Margin) / text.Height)));
            try
            {
                foreach (var run in runs)
                {
                    var container = new HtmlContainer { Location = new XPoint(Margin, Margin), MaxSize = new XSize(text.Width, 0) };
                    laidOut.Add((container, pdf.PageCount));
                    container.SetHtml(Regex.Replace(Tidy(Html(run, true)), @"<a\s+name\s*=\s*[""']?([^""'\s>]+)[""']?",
                        m => { names.Add(m.Groups[1].Value); return m.Value + " id='" + m.Groups[1].Value + "'"; }, RegexOptions.IgnoreCase), null);
                    container.PageSize = new XSize(text.Width + Margin, text.Height);
                    container.MarginTop = container.MarginBottom = Margin;
                    using (var measure = XGraphics.CreateMeasureContext(text, XGraphicsUnit.Point, XPageDirection.Downwards))
                        container.PerformLayout(measure);
                    for (int i = 0; i < Math.Max(1, Math.Ceiling(container.ActualSize.Height / text.Height)); i++)
                    {
                        var page = pdf.AddPage();
                        page.Size = PageSize.A4;
                        using (var g = XGraphics.FromPdfPage(page))
                        {
                            container.ScrollOffset = new XPoint(0, -i * text.Height);
                            container.PerformPaint(g);
                        }
                    }
                }
                for (int i = 0; i < pdf.PageCount; i++)
                    using (var g = XGraphics.FromPdfPage(pdf.Pages[i]))
                    {
                        Stamp(g, Header, i + 1, pdf.PageCount, Margin / 3);
                        Stamp(g, Footer, i + 1, pdf.PageCount, a4.Height - Margin * 2 / 3);
                    }
                int? PageOfAnchor(string id) => laidOut.Select(c => c.Html.GetElementRectangle(id) is XRect r ? PageOf(r, c.FirstPage) : (int?)null).FirstOrDefault(p => p != null);
                foreach (var (html, firstPage) in laidOut)
                    foreach (var link in html.GetLinks().Where(l => !string.IsNullOrEmpty(l.Href)))
                    {
                        var r = link.Rectangle;
                        int i = PageOf(r, firstPage);
                        var area = new PdfRectangle(new XRect(r.Left, a4.Height - (r.Top - (i - firstPage) * text.Height) - r.Height, r.Width, r.Height));
                        if (!link.IsAnchor) pdf.Pages[i].AddWebLink(area, link.Href);
                        else if (PageOfAnchor(link.AnchorId) is int target) pdf.Pages[i].AddDocumentLink(area, target + 1);
                    }
                if (CreateBookmarks == WdExportCreateBookmarks.wdExportCreateWordBookmarks)
                    foreach (var name in names.Distinct().Where(n => !n.StartsWith("_")))
                        if (PageOfAnchor(name) is int target) pdf.Outlines.Add(name, pdf.Pages[target]);
            }
            finally
            {
                laidOut.ForEach(c => c.Html.Dispose());
            }
            pdf.Save(FullPath(OutputFileName));
        }

        public void Close(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null) => owner.List.Remove((Document)this);
        public void Close(ref object SaveChanges, ref object OriginalFormat, ref object RouteDocument) => Close();

        static string FullPath(object name) => Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), name.ToString());

        static void Stamp(XGraphics g, Paragraph part, int page, int pages, double top)
        {
            if (part.Inlines.Count == 0) return;
            var font = new XFont(part.Font.Name ?? "Arial", part.Font.Size > 0 ? part.Font.Size : 9, part.Font.Bold != 0 ? XFontStyle.Bold : XFontStyle.Regular);
            g.DrawString(part.Text(page, pages).Replace("\t", "    "), font, XBrushes.Black, new XRect(Margin, top, g.PageSize.Width - 2 * Margin, Margin / 3),
                part.Format.Alignment == WdParagraphAlignment.wdAlignParagraphCenter ? XStringFormats.TopCenter : XStringFormats.TopLeft);
        }

        internal string Html(IEnumerable<object> parts, bool forPdf)
        {
            var sb = new StringBuilder("<html><head><meta http-equiv='Content-Type' content='text/html; charset=utf-8'><style>"
                + (forPdf ? "p, li, h1, h2, h3, h4, h5, h6, tr, img {page-break-inside:avoid}" // else lines are cut at page ends
                    : "@page Section1 {mso-header:h1; mso-footer:f1} div.Section1 {page:Section1}") + Styles
                + (Whole.Css == "" ? "" : "p, li, h1, h2, h3, h4, h5, h6 {" + Whole.Css + "}") + "</style></head><body><div class=Section1>");
            foreach (var part in parts)
                sb.Append(part == PageBreak ? "<br clear=all style='page-break-before:always'>"
                    : part is Paragraph p ? p.Html() : part is Table t ? t.Html() : (string)part);
            if (!forPdf && Header.Inlines.Count > 0) sb.Append("<div style='mso-element:header' id=h1>" + Header.Html() + "</div>");
            if (!forPdf && Footer.Inlines.Count > 0) sb.Append("<div style='mso-element:footer' id=f1>" + Footer.Html() + "</div>");
            return sb.Append("</div></body></html>").ToString();
        }

        /// <summary>
        /// Mends the tag soup that Word takes but HtmlRenderer lays out out of order or drops: a span or
        /// font left open around block content becomes a div, and html, head and body wrappers inside
        /// the body give way to what they hold (but a title).
        /// </summary>
        static string Tidy(string html)
        {
            var doc = new HtmlDocument();
            doc.LoadHtml(html);
            foreach (var node in doc.DocumentNode.Descendants().ToList())
                if (node.Name == "title" ? node.Ancestors("body").Any() : node.Name is "html" or "head" or "body" && node.Ancestors("body").Any())
                    node.ParentNode.RemoveChild(node, node.Name != "title");
                else if (node.Name is "span" or "font" && node.Descendants().Any(d => Blocks.Contains(d.Name)))
                    node.Name = "div";
            return doc.DocumentNode.OuterHtml;
        }

        static readonly string[] Blocks = { "p", "div", "center", "h1", "h2", "h3", "h4", "h5", "h6", "hr", "table", "ul", "ol", "li", "blockquote", "pre" };

        /// <summary>Gives PDFsharp the installed TrueType file that fontconfig finds closest to each face.</summary>
        class FontFiles : IFontResolver
        {
            public FontResolverInfo ResolveTypeface(string familyName, bool isBold, bool isItalic) =>
                new FontResolverInfo(familyName.Replace("\"", "") + (isBold ? ":bold" : "") + (isItalic ? ":italic" : ""));

            public byte[] GetFont(string faceName)
            {
                var fcMatch = Process.Start(new ProcessStartInfo("fc-match", "-f %{file} \"" + faceName + ":fontformat=TrueType\"") { UseShellExecute = false, RedirectStandardOutput = true });
                string file = fcMatch.StandardOutput.ReadToEnd();
                fcMatch.WaitForExit();
                return File.ReadAllBytes(file);
            }
        }
    }

    public class Document : _Document
    {
        internal Document(Documents owner) : base(owner) { }
    }

    public class Section
    {
        public HeadersFooters Headers { get; internal set; }
        public HeadersFooters Footers { get; internal set; }
    }

    /// <summary>One section with one header and one footer: every index gives the same one.</summary>
    public class HeadersFooters
    {
        internal Paragraph Part;
        public HeaderFooter this[WdHeaderFooterIndex Index] => new HeaderFooter { Range = new Range(Part.Doc, Part) };
    }

    public class HeaderFooter { public Range Range { get; internal set; } }
    public class Characters { public Range Last { get; internal set; } }
    public class Words { public Range Last { get; internal set; } }

    public class Bookmarks
    {
        internal _Document Doc;

        public void Add(string Name, object Range = null)
        {
            if ((Range as Range)?.P is Paragraph p) p.Bookmarks.Add(Name);
            else Doc.Body.Add($"<a name='{Name}'></a>");
        }
    }
}
