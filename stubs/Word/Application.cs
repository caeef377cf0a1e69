// Stand-in for Microsoft Word's interop assembly (Microsoft.Office.Interop.Word): Word cannot run
// here. It holds only the members the add-in calls. This file: the application, its documents,
// windows and selection, and the Wd* enums (values as in Word).
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Word
{
    public class _Application
    {
        public Documents Documents { get; }
        public bool Visible { get; set; }

        /// <summary>The instances not yet quit, as Word's processes would show (not a member of Word's own).</summary>
        public static readonly List<_Application> Running = new List<_Application>();

        public _Application() { Documents = new Documents(); Running.Add(this); }

        public Document ActiveDocument => Documents.List.Count > 0 ? Documents.List[Documents.List.Count - 1]
            : throw new COMException("This command is not available because no document is open.");

        public Selection Selection => ActiveDocument.ActiveWindow.Selection;

        public void Quit(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null) { Documents.List.Clear(); Running.Remove(this); }

        public void Quit(ref object SaveChanges, ref object OriginalFormat, ref object RouteDocument) => Quit();
    }

    /// <summary>Made by <c>new Application()</c> or by VB's CreateObject("Word.Application").</summary>
    [ProgId("Word.Application")]
    public class Application : _Application { }

    public class Documents
    {
        internal readonly List<Document> List = new List<Document>();

        /// <summary>A new empty document, which becomes the active one.</summary>
        public Document Add(object Template = null, object NewTemplate = null, object DocumentType = null, object Visible = null)
        {
            var doc = new Document(this);
            List.Add(doc);
            return doc;
        }

        public Document Add(ref object Template, ref object NewTemplate, ref object DocumentType, ref object Visible) => Add();
    }

    public class Window
    {
        public Selection Selection { get; }
        public Pane ActivePane { get; }

        internal Window(_Document doc)
        {
            Selection = new Selection { At = doc.Content };
            ActivePane = new Pane { View = new View { Doc = doc, Selection = Selection } };
        }
    }

    public class Pane { public View View { get; internal set; } }

    public class View
    {
        internal _Document Doc;
        internal Selection Selection;
        WdSeekView seekView;

        /// <summary>Moves the selection to the footer or back to the end of the main text.</summary>
        public WdSeekView SeekView
        {
            get => seekView;
            set { seekView = value; Selection.At = new Range(Doc, value == WdSeekView.wdSeekCurrentPageFooter ? Doc.Footer : null); }
        }
    }

    public class Selection
    {
        internal Range At;
        public Range Range => At;
        public Fields Fields => At.Fields;
        public void TypeText(string Text) => At.Append(Text);
        public void Collapse(object Direction = null) { }
    }

    public enum WdBreakType { wdPageBreak = 7 }
    public enum WdCellVerticalAlignment { wdCellAlignVerticalCenter = 1 }
    public enum WdCollapseDirection { wdCollapseEnd = 0 }
    public enum WdColor { wdColorGray25 = 12632256 }
    public enum WdColorIndex { wdBlue = 2, wdDarkRed = 13 }
    public enum WdExportCreateBookmarks { wdExportCreateWordBookmarks = 2 }
    public enum WdExportFormat { wdExportFormatPDF = 17 }
    public enum WdExportItem { wdExportDocumentContent = 0 }
    public enum WdExportOptimizeFor { wdExportOptimizeForPrint = 0 }
    public enum WdExportRange { wdExportAllDocument = 0 }
    public enum WdFieldType { wdFieldNumPages = 26, wdFieldPage = 33 }
    public enum WdHeaderFooterIndex { wdHeaderFooterPrimary = 1 }
    public enum WdLineSpacing { wdLineSpaceSingle = 0 }
    public enum WdParagraphAlignment { wdAlignParagraphCenter = 1 }
    public enum WdSeekView { wdSeekMainDocument = 0, wdSeekCurrentPageFooter = 10 }
}
