// Stand-in for Microsoft Word's interop assembly (Microsoft.Office.Interop.Word): Word cannot run
// here. It holds only the members the add-in calls. This file: ranges and what they hold
// (paragraphs, fields, links, pictures, tables), each kept as the HTML it becomes.
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace Microsoft.Office.Interop.Word
{
    /// <summary>
    /// A range is a paragraph (also a header, footer or table cell) or, when P is null, the end of
    /// the main text: inserting there appends. Positions are not kept, so SetRange and Collapse do nothing.
    /// </summary>
    public class Range
    {
        internal readonly _Document Doc;
        internal readonly Paragraph P;

        internal Range(_Document doc, Paragraph p) { Doc = doc; P = p; }

        public string Text
        {
            get => P?.Text(1, 1) ?? "";
            set { var p = Target(); p.Inlines.Clear(); p.Inlines.Add(value); }
        }

        public Font Font => P?.Font ?? new Font();
        public ParagraphFormat ParagraphFormat => P?.Format ?? Doc.Whole;
        public Fields Fields => new Fields();
        public Paragraphs Paragraphs => new Paragraphs { Doc = Doc };
        public Hyperlinks Hyperlinks => new Hyperlinks();
        public InlineShapes InlineShapes => new InlineShapes { Doc = Doc };

        /// <summary>Appends the body of an HTML file (its styles join the document's), a picture, or any other file as text, a paragraph a line.</summary>
        public void InsertFile(string FileName, object Range = null, object ConfirmConversions = null, object Link = null, object Attachment = null)
        {
            string extension = Path.GetExtension(FileName).ToLowerInvariant();
            if (new[] { ".bmp", ".gif", ".jpeg", ".jpg", ".png" }.Contains(extension))
            {
                Doc.Body.Add(Picture(FileName));
                return;
            }
            string text = File.ReadAllText(FileName);
            if (extension != ".htm" && extension != ".html")
            {
                Doc.Body.Add(string.Concat(text.Replace("\r\n", "\n").Split('\n').Select(line => "<p style='margin:0'>" + (line == "" ? "&nbsp;" : Escape(line)) + "</p>")));
                return;
            }
            var body = Regex.Match(text, "<body[^>]*>(.*?)(</body>|$)", RegexOptions.Singleline | RegexOptions.IgnoreCase);
            foreach (Match style in Regex.Matches(body.Success ? text.Substring(0, body.Index) : "", "<style[^>]*>(.*?)</style>", RegexOptions.Singleline | RegexOptions.IgnoreCase))
                Doc.Styles.Append(style.Groups[1].Value).Append('\n');
            Doc.Body.Add(body.Success ? body.Groups[1].Value : text);
        }

        /// <summary>Only page breaks are asked for.</summary>
        public void InsertBreak(object Type = null) => Doc.Body.Add(_Document.PageBreak);

        /// <summary>Each paragraph is closed when written, so there is no mark to add.</summary>
        public void InsertParagraphAfter() { }

        public void Collapse(object Direction = null) { }
        public void SetRange(int Start, int End) { }
        public void Select() => Doc.ActiveWindow.Selection.At = this;

        /// <summary>"Heading N" styles make the paragraph an hN heading.</summary>
        public void set_Style(ref object prop) { if (P != null) P.Style = prop; }

        /// <summary>Appends the clipboard's HTML, else its text.</summary>
        public void Paste() => Doc.Body.Add(Clipboard.ContainsText(TextDataFormat.Html) ? Clipboard.GetText(TextDataFormat.Html) : Escape(Clipboard.GetText()));

        internal void Append(string text)
        {
            if (P != null) P.Inlines.Add(text);
            else Doc.Body.Add(Escape(text));
        }

        internal Paragraph Target() => P ?? new Paragraphs { Doc = Doc }.Add();

        internal static string Escape(string text) => WebUtility.HtmlEncode(text).Replace("\r\n", "<br>").Replace("\r", "<br>").Replace("\n", "<br>").Replace("\t", "&emsp;");

        internal static string Picture(string fileName) => $"<img src='{new System.Uri(Path.GetFullPath(fileName)).AbsoluteUri}'>";
    }

    public class Paragraphs
    {
        internal _Document Doc;

        /// <summary>A new empty paragraph at the end of the main text.</summary>
        public Paragraph Add(ref object Range) => Add();

        internal Paragraph Add()
        {
            var p = new Paragraph(Doc);
            Doc.Body.Add(p);
            return p;
        }
    }

    public class Paragraph
    {
        internal readonly _Document Doc;
        /// <summary>Text strings and WdFieldType fields, in order.</summary>
        internal readonly List<object> Inlines = new List<object>();
        internal readonly List<string> Bookmarks = new List<string>();
        internal readonly Font Font = new Font();
        internal object Style;
        internal object Link;

        internal Paragraph(_Document doc) { Doc = doc; }

        public Range Range => new Range(Doc, this);
        public ParagraphFormat Format { get; } = new ParagraphFormat();

        internal string Text(int page, int pages) =>
            string.Concat(Inlines.Select(i => i is WdFieldType f ? (f == WdFieldType.wdFieldPage ? page : pages).ToString() : (string)i));

        internal string Html()
        {
            string tag = Style is string s && s.StartsWith("Heading ") ? "h" + s.Substring(8) : "p";
            var sb = new StringBuilder($"<{tag} style='{Format.Css}{Font.Css}'>");
            foreach (var name in Bookmarks) sb.Append($"<a name='{name}'></a>");
            if (Link != null) sb.Append($"<a href='{WebUtility.HtmlEncode(Link.ToString())}'>");
            foreach (var i in Inlines)
                sb.Append(i is WdFieldType f ? $"<span style='mso-field-code:\" {(f == WdFieldType.wdFieldPage ? "PAGE" : "NUMPAGES")} \"'>1</span>" : Range.Escape((string)i));
            return sb.Append(Link != null ? "</a>" : "").Append($"</{tag}>").ToString();
        }
    }

    /// <summary>Only what is set is written; for a document's whole text it applies to every paragraph.</summary>
    public class ParagraphFormat
    {
        float? spaceBefore, spaceAfter;
        WdLineSpacing? lineSpacingRule;

        public WdParagraphAlignment Alignment { get; set; }
        public WdLineSpacing LineSpacingRule { get => lineSpacingRule ?? 0; set => lineSpacingRule = value; }
        public float SpaceBefore { get => spaceBefore ?? 0; set => spaceBefore = value; }
        public float SpaceAfter { get => spaceAfter ?? 0; set => spaceAfter = value; }

        internal string Css => (Alignment == WdParagraphAlignment.wdAlignParagraphCenter ? "text-align:center;" : "")
            + (spaceBefore is float before ? $"margin-top:{before.ToString(CultureInfo.InvariantCulture)}pt;" : "")
            + (spaceAfter is float after ? $"margin-bottom:{after.ToString(CultureInfo.InvariantCulture)}pt;" : "")
            + (lineSpacingRule == WdLineSpacing.wdLineSpaceSingle ? "line-height:normal;" : "");
    }

    public class Font
    {
        public int Bold { get; set; }
        public WdColorIndex ColorIndex { get; set; }
        public float Size { get; set; }
        public string Name { get; set; }

        internal string Css => (Bold != 0 ? "font-weight:bold;" : "") + (Size > 0 ? $"font-size:{Size.ToString(CultureInfo.InvariantCulture)}pt;" : "")
            + (Name != null ? $"font-family:{Name};" : "")
            + (ColorIndex == WdColorIndex.wdBlue ? "color:blue;" : ColorIndex == WdColorIndex.wdDarkRed ? "color:darkred;" : "");
    }

    /// <summary>Fields go in at the end of the given range's paragraph.</summary>
    public class Fields
    {
        public void Add(Range Range, object Type, ref object Text, ref object PreserveFormatting) => Range.Target().Inlines.Add((WdFieldType)Type);
        public void Add(Range Range, ref object Type, ref object Text, ref object PreserveFormatting) => Add(Range, Type, ref Text, ref PreserveFormatting);
    }

    /// <summary>The link replaces the anchor paragraph's text with TextToDisplay.</summary>
    public class Hyperlinks
    {
        public void Add(object Anchor, object Address = null, object SubAddress = null, object ScreenTip = null, object TextToDisplay = null, object Target = null)
        {
            var p = ((Range)Anchor).Target();
            p.Link = Address;
            p.Inlines.Clear();
            p.Inlines.Add((TextToDisplay as string ?? Address).ToString());
        }
    }

    public class InlineShapes
    {
        internal _Document Doc;
        /// <summary>The picture goes at the end of the main text.</summary>
        public void AddPicture(string FileName, object LinkToFile = null, object SaveWithDocument = null, object Range = null) => Doc.Body.Add(Word.Range.Picture(FileName));
    }

    public class Tables
    {
        internal _Document Doc;

        /// <summary>The table replaces the range's paragraph, or goes at the end of the main text.</summary>
        public Table Add(Range Range, int NumRows, int NumColumns, ref object DefaultTableBehavior, ref object AutoFitBehavior)
        {
            var table = new Table(Doc, NumRows, NumColumns);
            int i = Range.P == null ? -1 : Doc.Body.IndexOf(Range.P);
            if (i < 0) Doc.Body.Add(table);
            else Doc.Body[i] = table;
            return table;
        }
    }

    public class Table
    {
        readonly List<Row> rows;

        internal Table(_Document doc, int rowCount, int columnCount) =>
            rows = Enumerable.Range(1, rowCount).Select(r => new Row { List = Enumerable.Range(1, columnCount).Select(c => new Cell(doc, r, c)).ToList() }).ToList();

        public Borders Borders { get; } = new Borders();
        public IEnumerable Rows => rows;

        internal string Html() => $"<table border='{Borders.Enable}' style='border-collapse:collapse'>"
            + string.Concat(rows.Select(r => "<tr>" + string.Concat(r.List.Select(c => c.Html())) + "</tr>")) + "</table>";
    }

    public class Borders { public int Enable { get; set; } }

    public class Row
    {
        internal List<Cell> List;
        public IEnumerable Cells => List;
    }

    public class Cell
    {
        readonly Paragraph content;

        internal Cell(_Document doc, int row, int column) { content = new Paragraph(doc); RowIndex = row; ColumnIndex = column; }

        public int RowIndex { get; }
        public int ColumnIndex { get; }
        public Range Range => content.Range;
        public Shading Shading { get; } = new Shading();
        public WdCellVerticalAlignment VerticalAlignment { get; set; }

        internal string Html() => $"<td style='{Shading.Css}{(VerticalAlignment == WdCellVerticalAlignment.wdCellAlignVerticalCenter ? "vertical-align:middle;" : "")}'>{content.Html()}</td>";
    }

    public class Shading
    {
        /// <summary>Word colours are 0xBBGGRR.</summary>
        public WdColor BackgroundPatternColor { get; set; } = (WdColor)(-16777216);

        internal string Css => (int)BackgroundPatternColor < 0 ? "" : $"background:#{(int)BackgroundPatternColor & 255:x2}{(int)BackgroundPatternColor >> 8 & 255:x2}{(int)BackgroundPatternColor >> 16 & 255:x2};";
    }
}
