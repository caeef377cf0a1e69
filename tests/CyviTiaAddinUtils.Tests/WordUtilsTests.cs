/*
 * Tests of WordUtils: how bookmark names are cleaned, a final hyperlink paragraph, and BuildDoc
 * when the save works and when it fails. BuildDoc shows a message box, which a Dialogs instance
 * answers and records. Dispose removes the saved file, any folder made with that name and the "c:"
 * folder, and resets the static HTMLOpeningBlock so later tests start clean.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;
using Word = Microsoft.Office.Interop.Word;

namespace CyviTia.AddinUtils.Tests
{
    public class WordUtilsTests : IDisposable
    {
        // BuildDoc saves to c:\temp1.docx, which Word (and its stand-in) takes as a name under Documents.
        static readonly string Documents = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments);
        readonly string saved = Path.Combine(Documents, @"c:\temp1.docx");

        public void Dispose()
        {
            if (File.Exists(saved)) File.Delete(saved);
            if (Directory.Exists(saved)) Directory.Delete(saved);
            if (Directory.Exists(Path.Combine(Documents, "c:"))) Directory.Delete(Path.Combine(Documents, "c:"), true);
            HTMLBuilder.HTMLOpeningBlock = null;
        }

        /// <summary>
        /// A leading digit gets a "B" prefix, and the space, colon and dot each become an
        /// underscore, so ": " turns into two underscores. The second name is exactly 40 characters
        /// long and comes back unchanged.
        /// </summary>
        [Theory]
        [InlineData("2024 plan: draft.doc", "B2024_plan__draft_doc")]
        [InlineData("Monday_11_March_2024_09_00_Jane_Smithson", "Monday_11_March_2024_09_00_Jane_Smithson")]
        public void BookmarkNamesStartWithALetterAndKeepUpToFortyCharacters(string draftName, string bookmarkName)
        {
            Assert.Equal(bookmarkName, WordUtils.ValidatedBookmarkName(draftName));
        }

        [Fact]
        public void HyperlinkParagraphJumpsToTheAddressGiven()
        {
            var doc = new Word.Application().Documents.Add();
            WordUtils.AddFinalParagraphAsHyperlink(doc, "Back to the attachments", "#Attachments", true);
            var path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".doc");
            doc.SaveAs(path);
            // The saved file is read as plain text, so the anchor must appear as written, with
            // single-quoted href.
            var text = File.ReadAllText(path);
            File.Delete(path);
            Assert.Contains("<a href='#Attachments'>Back to the attachments</a>", text);
        }

        [Fact]
        public void BuiltDocumentHoldsTheOpeningBlockRendered()
        {
            HTMLBuilder.HTMLOpeningBlock = "<p>Opening <b>block</b></p>";
            // This folder must exist for the save to succeed, and Dispose deletes it recursively.
            Directory.CreateDirectory(Path.Combine(Documents, "c:"));
            // OK dismisses the box BuildDoc shows, and Assert.Single requires that exactly one box
            // appeared.
            using (var dialogs = new Dialogs(DialogResult.OK))
            {
                WordUtils.BuildDoc();
                Assert.EndsWith("Document created successfully !", Assert.Single(dialogs.Shown));
            }
            Assert.Contains("<p>Opening <b>block</b></p>", File.ReadAllText(saved));
        }

        [Fact]
        public void FailedSaveLeavesNoHiddenWordRunning()
        {
            HTMLBuilder.HTMLOpeningBlock = "<p>Opening block</p>";
            // A folder of that name makes the save fail.
            Directory.CreateDirectory(saved);
            // A snapshot of the Word instances already running lets Except isolate the one that
            // BuildDoc leaves behind.
            var before = Word._Application.Running.ToList();
            using (var dialogs = new Dialogs(DialogResult.OK))
            {
                WordUtils.BuildDoc();
                Assert.DoesNotContain("Document created successfully !", Assert.Single(dialogs.Shown));
            }
            // Exactly one new instance must remain, and it must be visible rather than hidden.
            // Quit closes it so it does not carry over into later tests.
            var left = Assert.Single(Word._Application.Running.Except(before));
            Assert.True(left.Visible);
            left.Quit();
        }
    }
}
