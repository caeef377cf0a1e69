Imports AddIn
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' The Output tab's jobs, run from the form on four emails of the sample mailbox (not the one whose
''' quoted date cannot be read), unlicensed as always here.
''' </summary>
Public Class OutputTests
    Implements IDisposable

    ''' <summary>
    ''' The same base folder that SampleOutlook climbs to, used here to find stubs/bin.
    ''' </summary>
    Private Shared ReadOnly Root As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", ".."))
    Private ReadOnly addin As New AddinModule()
    Private ReadOnly outFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "PfTOutput")
    ''' <summary>
    ''' Its path goes to EXPLORER_LOG. The folder test compares its lines with the output folders,
    ''' one per job, in run order.
    ''' </summary>
    Private ReadOnly explorerLog As String = IO.Path.Combine(IO.Path.GetTempPath(), "PfTOutput-explorer.txt")
    Private frm As frmP4TMain

    Public Sub New()
        Dim app = SampleOutlook.Start()
        Dim ns = app.GetNamespace("MAPI")
        ' Inbox and sent emails are selected together, leaving out the email whose EntryID ends in
        ' "05 RE Contract.eml".
        app.Select((From f In {Outlook.OlDefaultFolders.olFolderInbox, Outlook.OlDefaultFolders.olFolderSentMail}
                    From m In ns.GetDefaultFolder(f).Items.Cast(Of Outlook.MailItem)()
                    Where Not m.EntryID.EndsWith("05 RE Contract.eml") Select m).ToArray())
        addin.OnStartup(app)
        SampleOutlook.ResetSavedOptions()
        Environment.SetEnvironmentVariable("EXPLORER_LOG", explorerLog)
        Dim stubsBin = IO.Path.Combine(Root, "stubs", "bin")
        ' The constructor runs for every test, so the check stops stubs/bin from being prepended
        ' again. Joined with ":", its programs are found before any others of the same name.
        If Not Environment.GetEnvironmentVariable("PATH").Contains(stubsBin) Then Environment.SetEnvironmentVariable("PATH", stubsBin & ":" & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Every test calls Open first, so frm is set. Writing Nothing clears the evaluation count
        ' so the next test starts from none used.
        If Not frm.IsDisposed Then frm.Dispose()
        RegManager.Write(RegManager.RegKeyEvalsUsed, Nothing)
        IO.File.Delete(explorerLog)
        If IO.Directory.Exists(outFolder) Then IO.Directory.Delete(outFolder, True)
    End Sub

    ''' <summary>
    ''' Opens the form as the ribbon command does and goes to the Output tab, the form kept open.
    ''' </summary>
    Private Sub Open()
        ' Answers(OK) clears any dialog raised while loading or while these options change. The
        ' options set here are the baseline each test adjusts.
        Using New Answers(DialogResult.OK)
            frm = addin.OnPrintForTrialClick()
            AddinTests.Pump(Function() frm.grpCorrespondenceOverview.Visible)
            frm.chkPrintCoverPage.Checked = True
            frm.chkPrintMessages.Checked = True
            frm.chkHyperlinks.Checked = True
            frm.optUseDefaultTitle.Checked = True
            frm.chkKeepFormOpen.Checked = True
            frm.chkShowPageHeadingForEachMessage.Checked = False
            frm.TabControl1.SelectedTab = frm.tabOutput
        End Using
    End Sub

    ''' <summary>
    ''' Clicks an output button with the given saved output folder, answering the dialogs in turn;
    ''' returns what they said.
    ''' </summary>
    Private Function Output(btn As Button, folder As String, ParamArray answers As DialogResult()) As List(Of String)
        ' Nothing means no saved folder, which makes the job ask with a folder dialog, as the
        ' folder-dialog test shows.
        PfTOptions.OutputFolderPath = folder
        Using dialogs As New Answers(answers)
            AddinTests.ClickOn(btn)
            ' ClickOn runs the whole job before returning. Each modal dialog runs its own message
            ' loop, where the Answers timer ticks and answers it, so Shown is complete when it is
            ' returned.
            Return dialogs.Shown
        End Using
    End Function

    Private Function NewFolder(name As String, ParamArray files As String()) As String
        Dim folder = IO.Path.Combine(outFolder, name)
        IO.Directory.CreateDirectory(folder)
        For Each f In files
            ' Files written here make the folder non-empty, so the job asks whether to delete
            ' them.
            IO.File.WriteAllText(IO.Path.Combine(folder, f), "old")
        Next
        Return folder
    End Function

    Private Shared Function Files(folder As String) As String()
        ' Ordinal order makes expected arrays independent of culture. For example "Record of an
        ' email chain.html" sorts before "draft-contract.txt" because uppercase letters come
        ' before lowercase.
        Return IO.Directory.GetFiles(folder).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal).ToArray()
    End Function

    Private Shared Sub InOrder(text As String, ParamArray parts As String())
        Dim at = 0
        For Each part In parts
            ' Each search starts at the previous match, so parts must appear in the order given. A
            ' missing part yields -1 and fails.
            at = text.IndexOf(part, at)
            Assert.True(at >= 0, part & " is missing or out of order")
        Next
    End Sub

    Private Shared Function PdfText(path As String) As String
        ' The "-" argument makes pdftotext write the text to standard output. The path is quoted
        ' because output names contain spaces.
        Using p = Process.Start(New ProcessStartInfo("pdftotext", """" & path & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return p.StandardOutput.ReadToEnd()
        End Using
    End Function

    <Fact>
    Public Sub HtmlOneDocumentHoldsCoverAndFirstMessageInTheChosenFolderWithItsAttachment()
        Open()
        frm.optSingleDocument.Checked = True
        frm.chkShowPageHeadingForEachMessage.Checked = True
        frm.chkKeepFormOpen.Checked = False
        Dim folder = NewFolder("html", "old.txt")
        ' The single Yes repeats for every question: confirm the folder, then delete the old file.
        Dim shown = Output(frm.btnHTML, folder, DialogResult.Yes)

        Assert.StartsWith("Print for Trial Evaluation: You have used 1 of your 10", shown(0))
        ' CRLF is changed to LF so the comparison holds whichever line ending the dialogs use.
        Assert.Equal({"Save output to this folder?: " & folder, "Chosen folder is not empty.: There is one file in this folder." & vbLf & vbLf & "Do you want to delete it?" & vbLf,
                      "Done: The file has been moved to the Recycle Bin"}, shown.Skip(1).Select(Function(s) s.Replace(vbCrLf, vbLf)))
        ' old.txt is gone and the attachment has been copied beside the document.
        Assert.Equal({"Record of an email chain.html", "draft-contract.txt"}, Files(folder))
        Dim html = IO.File.ReadAllText(IO.Path.Combine(folder, "Record of an email chain.html"))
        Assert.Contains("<H1>Record of an email chain</H1>", html)
        ' The message list gives the messages in date order, each linked to its bookmark.
        InOrder(html, "..1..", "09:00", "..2..", "14:30", "..3..", "10:15", "..4..", "16:45")
        ' Takes the anchor name from the first message-list entry and checks that a bookmark with
        ' that name exists.
        Dim firstLink = Text.RegularExpressions.Regex.Match(html, "<a href = #(\w+)>\.\.1\.\.").Groups(1).Value
        Assert.Contains("<A name=""" & firstLink & """></A>", html)
        Assert.Matches("<H2 [^>]*> [^<]*Jane Smith", html)
        Assert.Contains("<B>From:</B> Jane Smith<BR/>", html)
        Assert.Contains("<a href=""draft-contract.txt"">draft-contract.txt</a>", html)
        Assert.Contains("Please find attached the draft contract", html)
        Assert.Contains("<a href=""#MessageList"" > Back to message list</a>", html)
        ' Evaluation: only the first message.
        Assert.DoesNotContain("Two points on clause 4", html)
        ' One HTML job counts one evaluation. With keep-open off, the form disposes itself.
        Assert.Equal(1, RegManager.IntFromRegValue(RegManager.RegKeyEvalsUsed))
        Assert.True(frm.IsDisposed)
    End Sub

    <Fact>
    Public Sub EachMessageGoesToItsOwnFileBesideCoverPageAttachmentsAndMessageList()
        Open()
        frm.optMultipleDocuments.Checked = True
        frm.cmboFileNameFormat.Text = PfTOptions.FileNameFormatYYYYMMDDSenderName
        frm.chkCSV.Checked = True
        frm.chkNewPage.Checked = True
        ' Carol's message is deselected after a visit to the grid, which shows every message.
        frm.TabControl1.SelectedTab = frm.tabMessagesGrid
        ' Deselects one sender's messages directly in the data set. Leaving for Output under
        ' Answers(OK) accepts any prompt the change raises.
        SelectedCorrespondence.dsCorrespondence.SetSelectedValueOfMessagesFrom("Carol White", False)
        Using New Answers(DialogResult.OK)
            frm.TabControl1.SelectedTab = frm.tabOutput
        End Using
        Dim attachment = "2024-03-11 at 09꞉00 Attachment from Jane Smith꞉ draft-contract.txt"
        Dim folders As New List(Of String)
        For Each run In {(frm.btnHTML, ".html"), (frm.btnWord, ".doc"), (frm.btnPDF, ".pdf")}
            ' The index follows folders.Count before Add, so the runs use CSV filters 0, 1 and 2
            ' in turn.
            frm.cmboCSV.SelectedIndex = folders.Count
            folders.Add(NewFolder(run.Item2.Substring(1)))
            ' Two dialogs per run: the evaluation notice and the folder confirmation. An empty
            ' folder brings no delete prompt.
            Assert.Equal(2, Output(run.Item1, folders.Last, DialogResult.Yes).Count)

            Dim message = IO.Path.Combine(folders.Last, "2024-03-11 09꞉00 from Jane Smith" & run.Item2)
            ' Expected names are sorted with the same ordinal comparer as Files, so the orders
            ' match.
            Assert.Equal({"CoverPage" & run.Item2, IO.Path.GetFileName(message), attachment, "Message List.csv"}.OrderBy(Function(f) f, StringComparer.Ordinal), Files(folders.Last))
            ' The cover page's message list names the selected messages only (Carol's was sent at 16:45).
            Dim cover = IO.Path.Combine(folders.Last, "CoverPage" & run.Item2)
            Dim coverText = If(run.Item2 = ".pdf", PdfText(cover), IO.File.ReadAllText(cover))
            InOrder(coverText, "Message List", "09:00", "14:30", "10:15")
            Assert.DoesNotContain("16:45", coverText)
            Dim text = If(run.Item2 = ".pdf", PdfText(message), Net.WebUtility.HtmlDecode(IO.File.ReadAllText(message)))
            Assert.Contains("Please find attached the draft contract", text)
            Assert.Contains(If(run.Item2 = ".pdf", "Attachment from Jane Smith", "<a href=""" & attachment & """>"), text)
            If run.Item2 = ".html" Then Assert.Contains("<P style=""page-break-before: always; "">  <A name=""Monday_11_March_2024_09_00_Jane_Smith""></A></P>", text)

            ' Filters: all attachments, none (second run), selected ones; never Carol's unselected message.
            Dim csv = IO.File.ReadAllLines(IO.Path.Combine(folders.Last, "Message List.csv"))
            Assert.Equal("Sent on, From,To,Subject", csv(0))
            ' folders.Count = 2 marks the second run, whose filter leaves the attachment row out.
            ' A row's subject is its last comma-separated field.
            Dim subjects = If(folders.Count = 2, {"Contract", "RE: Contract", "RE: Contract"}, {"Contract", attachment, "RE: Contract", "RE: Contract"})
            Assert.Equal(subjects, csv.Skip(1).Select(Function(l) l.Split(","c).Last()))
        Next
        Assert.Equal(folders, IO.File.ReadAllLines(explorerLog))
        ' Three output jobs, three evaluations used.
        Assert.Equal(3, RegManager.IntFromRegValue(RegManager.RegKeyEvalsUsed))
    End Sub

    <Theory>
    <InlineData("YYYYY-MM-DD from Name to Name")>
    <InlineData("DD-MMM-YYYY from Name to Name")>
    Public Sub FileNamesFromAndToStillNameTheCopiedAttachmentAndItsLink(fileNameFormat As String)
        Open()
        frm.optMultipleDocuments.Checked = True
        frm.cmboFileNameFormat.Text = fileNameFormat
        Dim folder = NewFolder("names")
        Output(frm.btnHTML, folder, DialogResult.Yes)

        ' Assert.Single returns the one matching name, which the message's link must use exactly,
        ' whichever format made it.
        Dim attachment = Assert.Single(Files(folder), Function(f) f.EndsWith("Attachment from Jane Smith꞉ draft-contract.txt"))
        Dim message = Files(folder).Single(Function(f) f.EndsWith(".html") AndAlso f <> "CoverPage.html")
        Assert.Contains("<a href=""" & attachment & """>", Net.WebUtility.HtmlDecode(IO.File.ReadAllText(IO.Path.Combine(folder, message))))
    End Sub

    <Fact>
    Public Sub WordAndPdfOneDocumentGoThroughWordWithPageBreaksNumbersAndAttachments()
        Open()
        frm.optSingleDocument.Checked = True
        frm.chkNewPage.Checked = True
        frm.chkPageNumbering.Checked = True
        frm.chkIncludeAttachmentsInDocument.Checked = True
        Dim folder = NewFolder("word")
        ' The doc is HTML text, so markers such as the page-number field can be found in order.
        Assert.Equal(2, Output(frm.btnWord, folder, DialogResult.Yes).Count)
        Dim doc = IO.File.ReadAllText(IO.Path.Combine(folder, "Record of an email chain.doc"))
        InOrder(doc, "<H1>Record of an email chain</H1>", "<a name=""MessageList"">", "page-break-before:always", "<A name=""Monday_11_March_2024_09_00_Jane_Smith"">",
                "<B>From:</B> Jane Smith", "Please find attached the draft contract", "href=""#MessageList""", "Page <span style='mso-field-code:"" PAGE ""'>")
        Assert.DoesNotContain("Two points on clause 4", doc)

        ' With the first message left out its attachment comes first: inserted under its heading.
        SelectedCorrespondence.dsCorrespondence.GetMessageRowFromNumber("1").Selected = False
        folder = NewFolder("pdf")
        Output(frm.btnPDF, folder, DialogResult.Yes)
        Dim text = PdfText(IO.Path.Combine(folder, "Record of an email chain.pdf"))
        For Each part In {"Record of an email chain", "Message List", "***** Attachment: draft-contract.txt *****", "DRAFT SERVICES CONTRACT", "Back to message list", "Page 1 of 2", "Page 2 of 2"}
            Assert.Contains(part, text)
        Next
        Assert.DoesNotContain("Please find attached", text)
    End Sub

    <Fact>
    Public Sub WithoutASavedFolderTheFolderDialogAsksAndFilesAreKeptWhenNotToBeDeleted()
        Open()
        ' The single Cancel answers both the evaluation notice and the folder dialog. Cancelling
        ' the folder dialog leaves the saved folder unset.
        Dim shown = Output(frm.btnHTML, Nothing, DialogResult.Cancel)
        Assert.Equal(2, shown.Count)
        Assert.StartsWith("Browse For Folder", shown(1))
        Assert.Null(PfTOptions.OutputFolderPath)

        Dim folder = NewFolder("kept", "old.txt")
        ' Yes to the notice, Yes to the folder, No to deleting, so old.txt stays.
        shown = Output(frm.btnHTML, folder, DialogResult.Yes, DialogResult.Yes, DialogResult.No)
        Assert.Equal(3, shown.Count)
        Assert.Equal({"Record of an email chain.html", "draft-contract.txt", "old.txt"}, Files(folder))
    End Sub

    <Fact>
    Public Sub PrinterAndBrowserPrintSettingsComeBackWhenTheFormCloses()
        Open()
        ' Kept to compare with the default printer once the form has closed.
        Dim defaultPrinter = Printer.CurrentWindowsDefaultPrinterName
        frm.chkShowPrintDialog.Checked = True
        Output(frm.btnPrint, Nothing, DialogResult.OK)
        Assert.True(frm.chkKeepFormOpen.Checked)
        Assert.NotNull(frm.WebBrowserForPrinting)

        ' What Output.Print does once the browser holds the document (Mono's browser never does).
        Printer.SetWindowsDefaultPrinter("Chosen printer")
        InternetExplorerUtils.SetInternetExplorerHeaderAndFooterForPrinting(True)
        InternetExplorerUtils.SetInternetExplorerMarginsIfNecessary()
        Dim pageSetup = "HKEY_CURRENT_USER\Software\Microsoft\Internet Explorer\PageSetup"
        Assert.Equal("&b &b &b ", Microsoft.Win32.Registry.GetValue(pageSetup, "header", Nothing))
        Assert.EndsWith("&bPage &p of &P", Microsoft.Win32.Registry.GetValue(pageSetup, "footer", Nothing))
        Assert.NotNull(Microsoft.Win32.Registry.GetValue(pageSetup, "margin_bottom", Nothing))

        Using dialogs As New Answers(DialogResult.Cancel)
            ' Cancel at the warning keeps the form open and the chosen printer in place. Only the
            ' second Close, answered OK, restores the printer and the header and footer settings.
            frm.Close()
            Assert.StartsWith("Print for Trial: Are you sure?: Please do not close this window", dialogs.Shown.Single())
        End Using
        Assert.Equal("Chosen printer", Printer.CurrentWindowsDefaultPrinterName)
        Using New Answers(DialogResult.OK)
            frm.Close()
        End Using
        Assert.True(frm.IsDisposed)
        Assert.Equal(defaultPrinter, Printer.CurrentWindowsDefaultPrinterName)
        Assert.Equal("&w&bPage &p of &P", Microsoft.Win32.Registry.GetValue(pageSetup, "header", Nothing))
        Assert.Equal("&u&b&d", Microsoft.Win32.Registry.GetValue(pageSetup, "footer", Nothing))
    End Sub

    <Fact>
    Public Sub EvaluationCountsEachOutputButNoPreviewAndMakesNothingAfterTen()
        RegManager.Write(RegManager.RegKeyEvalsUsed, "9")
        Open()
        ' The feedback label reflects the stored count of 9 as soon as the form opens.
        Assert.Contains("So far you have used 9", frm.lblOutputFeedback.Text)
        Using New Answers(DialogResult.OK)
            frm.TabControl1.SelectedTab = frm.tabPreview
        End Using
        Assert.Equal(PfTOptions.OutputType.Preview, PfTOptions.SelectedOutputType)
        Assert.Equal(9, RegManager.IntFromRegValue(RegManager.RegKeyEvalsUsed))

        Dim folder = NewFolder("eval")
        Output(frm.btnHTML, folder, DialogResult.Yes)
        Assert.Equal(10, RegManager.IntFromRegValue(RegManager.RegKeyEvalsUsed))
        Assert.Contains("You have used all of these.", frm.lblOutputFeedback.Text)

        IO.Directory.Delete(folder, True)
        ' The folder is recreated under the same name, so Files(folder) checks the new one. Past
        ' the limit only the notice shows, nothing is written and the count stays 10.
        Dim shown = Output(frm.btnHTML, NewFolder("eval"), DialogResult.Yes)
        Assert.StartsWith("Print for Trial Evaluation: You have used all of the 10 prints", shown.Single())
        Assert.Empty(Files(folder))
        Assert.Equal(10, RegManager.IntFromRegValue(RegManager.RegKeyEvalsUsed))
    End Sub

End Class

''' <summary>
''' While in use, answers each modal dialog in turn (the last answer repeats) and notes its title and text.
''' </summary>
Friend Class Answers
    Implements IDisposable

    Public ReadOnly Shown As New List(Of String)
    Private ReadOnly timer As New Timer With {.Interval = 50}

    Public Sub New(ParamArray results As DialogResult())
        ' Dequeue runs while more than one answer remains, then Peek keeps returning the last one.
        Dim queue As New Queue(Of DialogResult)(results)
        AddHandler timer.Tick, Sub()
                                   ' LastOrDefault picks the most recently opened visible modal
                                   ' form, so a nested dialog is answered before its parent. Only
                                   ' one dialog is handled per tick.
                                   Dim dlg = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
                                   If dlg Is Nothing Then Return
                                   ' Message boxes hold their text in a non-public field named
                                   ' msgbox_text. For other forms ?. gives Nothing and the first
                                   ' TextBox's text is noted instead.
                                   Dim text = dlg.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(dlg)
                                   Shown.Add(dlg.Text & ": " & If(text, dlg.Controls.OfType(Of TextBox)().FirstOrDefault()?.Text))
                                   ' Setting DialogResult on a modal form closes it, and
                                   ' ShowDialog returns that value.
                                   dlg.DialogResult = If(queue.Count > 1, queue.Dequeue(), queue.Peek())
                               End Sub
        timer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub

End Class
