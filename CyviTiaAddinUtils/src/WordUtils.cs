using Microsoft.Office.Interop.Word;
using System;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Application = Microsoft.Office.Interop.Word.Application;
using Window = Microsoft.Office.Interop.Word.Window;

namespace CyviTia.AddinUtils
{
    public static class WordUtils
    {
        /// <summary>
        /// Starts two Word instances. The first is visible and gets the pasted HTML. The second is
        /// hidden, built, saved and quit. Any error is only shown in a message box.
        /// </summary>
        public static void BuildDoc()
        {
            Application oWord = null;
            Document oVisibleDoc = null;
            _Application wordApp = null;
            object _missing = Type.Missing;
            try
            {
                //create instance of MS Word
                oWord = new Application();
                oWord.Visible = true;

                //create new document
                var oDocs = oWord.Documents;
                oVisibleDoc = oDocs.Add(ref _missing, ref _missing, ref _missing, ref _missing);

                // The HTML format makes Paste render the markup. This replaces the user's
                // clipboard, and the Clipboard class needs an STA thread.
                Clipboard.SetText(HTMLBuilder.HTMLOpeningBlock, TextDataFormat.Html);
                // With both ends missing the range covers the whole document, so the paste fills
                // it.
                oVisibleDoc.Range(ref _missing, ref _missing).Paste();
                
                wordApp = new Application();
                wordApp.Visible = false;
                object _missingObj = System.Reflection.Missing.Value;

                var aDoc = wordApp.Documents.Add(ref _missingObj, ref _missingObj, ref _missingObj, ref _missingObj);

                // WRITE HEADER AND FOOTER
                foreach (Microsoft.Office.Interop.Word.Section wordSection in aDoc.Sections)
                {
                    //Get the header range and add the header details.
                    Microsoft.Office.Interop.Word.Range headerRange = wordSection.Headers[WdHeaderFooterIndex.wdHeaderFooterPrimary].Range;
                    headerRange.ParagraphFormat.Alignment = WdParagraphAlignment.wdAlignParagraphCenter;
                    headerRange.Font.ColorIndex = WdColorIndex.wdBlue;
                    headerRange.Font.Size = 10;
                    headerRange.Text = "Header text goes here";
                    // The page field goes in after the text, because setting the text replaces
                    // the whole range.
                    headerRange.Collapse(WdCollapseDirection.wdCollapseEnd);
                    headerRange.Fields.Add(headerRange, WdFieldType.wdFieldPage, 
                        ref _missing, ref _missing);
                }

                foreach (Microsoft.Office.Interop.Word.Section wordSection in aDoc.Sections)
                {
                    //Get the footer range and add the footer details.
                    Microsoft.Office.Interop.Word.Range footerRange = wordSection.Footers[
                        WdHeaderFooterIndex.wdHeaderFooterPrimary].Range;
                    footerRange.Font.ColorIndex = WdColorIndex.wdDarkRed;
                    footerRange.Font.Size = 10;
                    footerRange.ParagraphFormat.Alignment = WdParagraphAlignment.wdAlignParagraphCenter;
                    footerRange.Text = "Footer text goes here";
                }
                // The HTML format makes Paste render the markup, as for the first document.
                Clipboard.SetText(HTMLBuilder.HTMLOpeningBlock, TextDataFormat.Html);

                aDoc.Content.SetRange(0, 0);
                aDoc.Content.Paste();

                //Aparagraph of text
                var aPara1 = aDoc.Content.Paragraphs.Add(ref _missingObj);
                object styleHeading1 = "Heading 1";
                aPara1.Range.set_Style(ref styleHeading1);
                aPara1.Range.Text = "Para 1 text";
                aPara1.Range.InsertParagraphAfter();

                var aPara2 = aDoc.Content.Paragraphs.Add(ref _missingObj);
                object styleHeading2 = "Heading 2";
                aPara2.Range.set_Style(ref styleHeading2);
                aPara2.Range.Text = "Para 2 text";
                aPara2.Range.InsertParagraphAfter();

                //Set variables to add and position a table in the Word document.
                // The table replaces the range it is given, so it goes in a new last paragraph
                // rather than over the first heading.
                var aTable = aDoc.Tables.Add(aDoc.Content.Paragraphs.Add(ref _missingObj).Range, 5, 5, ref _missingObj, ref _missingObj);

                // Set table borders
                aTable.Borders.Enable = 1;

                //populate cells with some values.
                foreach (Row aRow in aTable.Rows)
                {
                    foreach (Cell aCell in aRow.Cells)
                    {
                        //Header row
                        if (aCell.RowIndex == 1)
                        {
                            aCell.Range.Text = "Column " + aCell.ColumnIndex;
                            aCell.Range.Font.Bold = 1;
                            aCell.Range.Font.Name = "verdana";
                            aCell.Range.Font.Size = 10;
                            aCell.Shading.BackgroundPatternColor = WdColor.wdColorGray25;
                            //Center alignment for the Header cells
                            aCell.VerticalAlignment = WdCellVerticalAlignment.wdCellAlignVerticalCenter;
                            aCell.Range.ParagraphFormat.Alignment = WdParagraphAlignment.wdAlignParagraphCenter;
                        }
                        //Data row
                        else
                        {
                            // The value is RowIndex minus 2 plus ColumnIndex. Row 2, column 1
                            // gives 1, and row 5, column 5 gives 8.
                            aCell.Range.Text = (aCell.RowIndex - 2 + aCell.ColumnIndex).ToString();
                        }
                    }
                }
                // A fixed path at the root of C:. Saving fails if there is no write access there,
                // and the error goes to the message box.
                Object fileName = "c:\\temp1.docx";
                // Save the document
                aDoc.SaveAs(ref fileName,
                    ref _missing, ref _missing, ref _missing, ref _missing,
                    ref _missing, ref _missing, ref _missing, ref _missing,
                    ref _missing, ref _missing, ref _missing, ref _missing,
                    ref _missing, ref _missing, ref _missing);
                ((_Document)aDoc).Close(ref _missingObj, ref _missingObj, ref _missingObj);
                aDoc = null;
                // Close and Quit run only when every earlier step succeeds. Otherwise the catch
                // quits the hidden instance; the visible one is left to the user.
                wordApp.Quit(ref _missingObj, ref _missingObj, ref _missingObj);
                wordApp = null;

                MessageBox.Show("Document created successfully !");
            }
            catch (Exception ex)
            {
                // Quit without saving, so no hidden Word is left running or waiting on a prompt.
                object doNotSave = false;
                if (wordApp != null) wordApp.Quit(ref doNotSave, ref _missing, ref _missing);
                MessageBox.Show(ex.Message);
            }
        }
        
        /// <summary>
        /// Checks draft name and returns valid version of it if original is invalid
        /// </summary>
        /// <param name="draftName">Known draft name</param>
        /// <returns>Valid bookmark name based on original bookmark name</returns>
        public static string ValidatedBookmarkName(string draftName)
        {
            // Spaces, full stops and colons become underscores so they survive the filter below.
            // For example "Q1 plan.doc" gives "Q1_plan_doc".
            var returnString = string.Empty;

            //replace all spaces with underscores
            draftName = draftName.Replace(" ", "_");

            //replace all full stops with underscores
            draftName = draftName.Replace(".", "_");

            //replace all colons with underscores
            draftName = draftName.Replace(":", "_");

            //no problem with name
            if (Regex.IsMatch(draftName, @"^(?!\d)\w{1,40}$"))
            {
                returnString = draftName;
                return returnString;
            }
            
            //there is a problem with name
            var sb = new System.Text.StringBuilder();
            // Keeps only letters, digits and underscores.
            foreach (var c in draftName)
            {
                if (char.IsLetterOrDigit(c) || c.ToString() == "_")
                {
                    sb.Append(c);
                }
            }

            draftName = sb.ToString();

            // Caps the name at 39 characters. A 50-character name keeps its first 39.
            if (draftName.Length > 39)
            {
                draftName = draftName.Substring(0, 39);
            }

            // A bookmark name must not start with a digit, so such a name gets a leading letter.
            if (draftName.Length > 0 && char.IsDigit(draftName[0]))
            {
                draftName = "B" + draftName;
            }

            returnString = draftName;
            return returnString;
        }

        /// <summary>
        /// Gives every paragraph single line spacing and no space before or after, so the pages
        /// made from HTML are as compact as the preview.
        /// </summary>
        public static Document DocumentWithSingleSpacingAndSpaceBeforeAndAfterParagraphsRemoved(Document oDoc)
        {
            try
            {
                ParagraphFormat format = oDoc.Content.ParagraphFormat;
                format.LineSpacingRule = WdLineSpacing.wdLineSpaceSingle;
                format.SpaceBefore = 0;
                format.SpaceAfter = 0;
            }
            catch (Exception ex)
            {
                Log.Error(ex);
            }
            return oDoc;
        }

        /// <summary>
        /// Needs a document with an active window. Types the text, a tab, then "Page X of Y" from
        /// PAGE and NUMPAGES fields into the current page's footer. The view then returns to the
        /// main document.
        /// </summary>
        public static Document AddPageNumbersToDoc(Document doc, string footerText)
        {
            doc.ActiveWindow.ActivePane.View.SeekView = 
                WdSeekView.wdSeekCurrentPageFooter;
            object defObj = System.Reflection.Missing.Value;
            doc.ActiveWindow.Selection.TypeText(footerText + " \t Page ");
            object numPages = WdFieldType.wdFieldNumPages;
            object page = WdFieldType.wdFieldPage;

            // Each field goes in at the selection, which TypeText has just moved forward. That is
            // why the order of these calls sets the layout.
            doc.ActiveWindow.Selection.Fields.Add(doc.ActiveWindow.Selection.Range,
                    ref page, ref defObj, ref defObj);
            doc.ActiveWindow.Selection.TypeText(" of ");
            doc.ActiveWindow.Selection.Fields.Add(doc.ActiveWindow.Selection.Range,
                    ref numPages, ref defObj, ref defObj);
            
            doc.ActiveWindow.ActivePane.View.SeekView =
                WdSeekView.wdSeekMainDocument;
            return doc;
        }

        /// <summary>
        /// Adds one last paragraph to the end of a Word document
        /// </summary>
        /// <param name="oDoc">the document to use</param>
        /// <param name="text">paragraph text</param>
        /// <param name="centre">centre alignment</param>
        public static Paragraph AddFinalParagraph(Document oDoc, string text, bool centre, bool bold)
        {
            Paragraph finalParagraph;

            object missing = System.Reflection.Missing.Value;

            // A missing range argument appends the paragraph at the end of the document.
            finalParagraph = oDoc.Content.Paragraphs.Add(ref missing);
            // Measured in points.
            finalParagraph.Format.SpaceAfter = 2;
            finalParagraph.Range.Text = text;
            if (centre)
            {
                finalParagraph.Range.ParagraphFormat.Alignment = WdParagraphAlignment.wdAlignParagraphCenter;
            }
            if (bold)
            {
                finalParagraph.Range.Font.Bold = 3;
            }
            //final paragraph mark
            finalParagraph.Range.InsertParagraphAfter();

            return finalParagraph;
        }

        public static void AddFinalParagraphAsHyperlink(Document oDoc, string text, string addressForJump, bool centre)
        {
            // Errors are logged and not rethrown, so the caller gets no sign that it failed.
            try
            {
                var paras = oDoc.Content.Paragraphs;

                Paragraph finalParagraph;

                object objMissing = System.Reflection.Missing.Value;

                finalParagraph = paras.Add(ref objMissing);
                // Empties the new paragraph so the link text is its only content.
                finalParagraph.Range.Text = "";
                finalParagraph.Format.SpaceAfter = 6;
                //final paragraph mark
                finalParagraph.Range.InsertParagraphAfter();
                var paraRange = finalParagraph.Range;
                paraRange.Hyperlinks.Add(paraRange, addressForJump, Type.Missing, Type.Missing, text, Type.Missing);
            }
            catch (Exception ex)
            {
                Log.Error(ex);
            }
        }

        public static void MoveToEndOfDocument(Document oDoc)
        {
            // Selecting the last character puts the Selection at the end of the document, so
            // Selection-based inserts go there.
            oDoc.Characters.Last.Select();
        }

        public static Document AddPictureToEndOfDoc(Document oDoc, string pictureFileName)
        {
            var wordRange = oDoc.Range();

            // Collapsing the whole-document range to its end puts the picture after all existing
            // content, inline and with default options.
            wordRange.Collapse(WdCollapseDirection.wdCollapseEnd);
            wordRange.Select();
            wordRange.InlineShapes.AddPicture(pictureFileName, System.Type.Missing, System.Type.Missing, System.Type.Missing);

            return oDoc;
        }
    }
}
