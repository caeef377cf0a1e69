Imports PrintForTrial.Tests.AddinTests
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>Rules of the main form's tabs, driven through the form on AddinTests' fixture.</summary>
Public Class TabJobTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh fixture backs each test instance, and Dispose releases it, so no test sees another's
    ''' Outlook state or selection.
    ''' </summary>
    Private ReadOnly fx As New AddinTests()
    ''' <summary>
    ''' Filled only by OpenOnSeveral: the titles of the dialogs raised while the form was opening
    ''' and loading.
    ''' </summary>
    Private loaded As List(Of String)

    Public Sub Dispose() Implements IDisposable.Dispose
        fx.Dispose()
    End Sub

    ''' <summary>Titles of the dialogs the job shows, each closed (or answered).</summary>
    Private Shared Function Dialogs(job As Action, Optional answer As String = Nothing) As List(Of String)
        ' The closer exists before the job starts, so any modal dialog the job raises is dealt
        ' with rather than blocking the test; its titles are read before the Using block ends it.
        Using closer As New DialogCloser(answer)
            job()
            Return closer.Titles
        End Using
    End Function

    ''' <summary>Opens the form on the inbox's emails, with all the sent ones too (one quotes an unreadable date).</summary>
    Private Function OpenOnSeveral(Optional all As Boolean = False) As frmP4TMain
        ' With all set, the selection is every inbox item followed by every sent item; otherwise
        ' it is just the inbox items.
        Dim sent = fx.app.GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Items.Cast(Of Outlook.MailItem)()
        fx.app.Select(If(all, fx.inbox.Concat(sent), fx.inbox).ToArray())
        Dim frm As frmP4TMain = Nothing
        ' frm is assigned inside the job so that the dialogs shown during loading are collected
        ' into loaded.
        loaded = Dialogs(Sub() frm = fx.OpenForm())
        Return frm
    End Function

    Private Shared Sub Go(frm As frmP4TMain, tp As TabPage)
        ' Setting SelectedTab runs the form's own tab-change handling, so the tests below see the
        ' same checks and rebuilding as a user switching tabs.
        frm.TabControl1.SelectedTab = tp
    End Sub

    Private Shared Function Row(frm As frmP4TMain, i As Integer) As DataSets.Correspondence.MessagesRow
        ' Indexes the binding source rather than the table, so i follows the current sort and
        ' filter; Row(frm, 0) is the first row shown, not the first row stored.
        Return CType(frm.CorrespondenceBindingSource(i), Data.DataRowView).Row
    End Function

    ''' <summary>The style the grid's formatting handler gives a cell as the grid paints it.</summary>
    Private Shared Function Style(frm As frmP4TMain, row As Integer, col As DataGridViewColumn) As DataGridViewCellStyle
        Dim grid = frm.CorrespondenceDataGridView
        ' The event args start from an empty style, so any colour read back afterwards was set by
        ' the form's handler.
        Dim e As New DataGridViewCellFormattingEventArgs(col.Index, row, grid(col.Index, row).Value, GetType(String), New DataGridViewCellStyle())
        ' OnCellFormatting is protected; invoking it raises CellFormatting, so the form's handler
        ' fills e.CellStyle without any painting.
        GetType(DataGridView).GetMethod("OnCellFormatting", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {e})
        Return e.CellStyle
    End Function

    <Fact>
    Public Sub LoadingShowsProgressAndCancelStopsItAndCloses()
        Dim progress = ""
        ' Polls every 10 ms during loading. The check that progress is still empty means only the
        ' first label text starting with "PfT" is recorded and Cancel is clicked once.
        Using t As New Timer With {.Interval = 10, .Enabled = True}
            AddHandler t.Tick, Sub()
                                   Dim f = Application.OpenForms.OfType(Of frmP4TMain)().FirstOrDefault()
                                   If progress = "" AndAlso f?.lblLoadingFeedback.Text.StartsWith("PfT") Then progress = f.lblLoadingFeedback.Text : ClickOn(f.btnCancel)
                               End Sub
            ' OpenOnSeveral returns only after loading ends, so a disposed form shows that Cancel
            ' closed it.
            Assert.True(OpenOnSeveral(True).IsDisposed)
        End Using
        ' The completion dialog's absence shows that cancelling stopped loading before it
        ' finished.
        Assert.DoesNotContain("Loading and intial processing complete.", loaded)
        Assert.Contains(" email", progress)
    End Sub

    <Fact>
    Public Sub GridAllButtonTogglesBetweenSelectingAndDeselectingAll()
        Dim frm = fx.OpenForm()
        Go(frm, frm.tabMessagesGrid)
        ClickOn(frm.btnAll)
        ' Leaving the grid tab and returning must reset the button, so the next click selects
        ' rather than deselects.
        Go(frm, frm.tabLoad)
        Go(frm, frm.tabMessagesGrid)
        Assert.Equal("Select &All", frm.btnAll.Text)
        ClickOn(frm.btnAll)
        Assert.All(Messages(), Sub(m) Assert.True(m.Selected))
        Assert.Equal("De-select &All", frm.btnAll.Text)
    End Sub

    <Fact>
    Public Sub GridAttachmentsButtonSelectsEligibleOnesAndReportsTheOthers()
        ' Gives the first inbox email two more attachments, written as temporary files, before the
        ' form loads them.
        For Each name In {"figures.xlsx", "notes.rtf"}
            IO.File.WriteAllText(IO.Path.GetTempPath() & name, name)
            fx.inbox(0).Attachments.Add(IO.Path.GetTempPath() & name)
        Next
        Dim frm = fx.OpenForm()
        Go(frm, frm.tabMessagesGrid)
        ' Only the second click is wrapped in Dialogs, so this first click must raise no dialog.
        ClickOn(frm.btnAttachments)
        Assert.Equal({"PfT: Attachments"}, Dialogs(Sub() ClickOn(frm.btnAttachments)))
        ' Attachment rows are those whose _To starts with "Attachment"; their Subject holds the
        ' file name, sorted here so the comparison does not depend on row order.
        Dim selected = From m In SelectedCorrespondence.dsCorrespondence.Messages Where m._To.StartsWith("Attachment") AndAlso m.Selected Select s = CStr(m("Subject")) Order By s
        Assert.Equal({"draft-contract.txt", "notes.rtf"}, selected)
    End Sub

    <Fact>
    Public Sub GridShowsOnlySelectedRowsWhenAsked()
        Dim frm = OpenOnSeveral()
        ' Deselects exactly one message before the grid is shown, so the filtered count should
        ' drop by one.
        Messages().First().Selected = False
        Go(frm, frm.tabMessagesGrid)
        Dim all = frm.CorrespondenceBindingSource.Count
        ClickOn(frm.chkShowOnlySelected)
        Assert.Equal(all - 1, frm.CorrespondenceBindingSource.Count)
        Assert.All(Enumerable.Range(0, all - 1), Sub(i) Assert.True(Row(frm, i).Selected))
        ClickOn(frm.chkShowOnlySelected)
        Assert.Equal(all, frm.CorrespondenceBindingSource.Count)
    End Sub

    <Fact>
    Public Sub GridSentOnIsEditableOnlyAfterConfirmingAndAnEditReorders()
        Dim frm = OpenOnSeveral()
        Go(frm, frm.tabMessagesGrid)
        ' Answering Cancel to the confirmation must leave Sent On read-only.
        Dialogs(Sub() frm.chkAllowEditing.Checked = True, "Cancel")
        Assert.True(frm.SentOnDataGridViewTextBoxColumn.ReadOnly)
        frm.chkAllowEditing.Checked = False
        Assert.Equal({"Allow editing of Sent On ?"}, Dialogs(Sub() frm.chkAllowEditing.Checked = True, "OK"))
        Assert.False(frm.SentOnDataGridViewTextBoxColumn.ReadOnly)
        Dim first = Row(frm, 0)
        ' Commits a date far later than the others; EndEdit pushes it to the row, and the row is
        ' expected to move to the last position.
        frm.CorrespondenceDataGridView(frm.SentOnDataGridViewTextBoxColumn.Index, 0).Value = #1/1/2030#
        frm.CorrespondenceBindingSource.EndEdit()
        Assert.Equal(#1/1/2030#, first.SentOn)
        Assert.Same(first, Row(frm, frm.CorrespondenceBindingSource.Count - 1))
    End Sub

    <Fact>
    Public Sub UnreadableQuotedDateIsWarnedAboutAfterLoadingAndShownRedBesideGreyAttachments()
        Dim frm = OpenOnSeveral(True)
        ' Loading with the sent items included raises these four dialogs, in this order.
        Assert.Equal({"Enter the date and time this message was sent", "Loading and intial processing complete.", "WARNING - INVALID DATES", "PfT could not parse date"}, loaded)
        Go(frm, frm.tabMessagesGrid)
        Dim rows = Enumerable.Range(0, frm.CorrespondenceBindingSource.Count)
        Dim attachment = rows.First(Function(i) Row(frm, i)._To.StartsWith("Attachment"))
        ' A message whose date could not be parsed is held with SentOn equal to Date.MinValue.
        Dim undated = rows.First(Function(i) Row(frm, i).SentOn = Date.MinValue)
        Assert.Equal(Drawing.Color.LightGray, Style(frm, attachment, frm.FromDataGridViewTextBoxColumn).ForeColor)
        Assert.Equal(Drawing.Color.Red, Style(frm, undated, frm.SentOnDataGridViewTextBoxColumn).BackColor)
    End Sub

    <Fact>
    Public Sub CoverPageRefusesAnEmptyOwnTitle()
        Dim frm = fx.OpenForm()
        Go(frm, frm.tabCoverPage)
        frm.optUserDefinedTitle.Checked = True
        frm.txtUserDefinedTitle.Text = ""
        ' Leaving the cover tab with an empty own title is refused: the dialog appears, the tab
        ' stays selected and the option stays checked.
        Assert.Equal({"No Cover Page title"}, Dialogs(Sub() Go(frm, frm.tabLayout)))
        Assert.Same(frm.tabCoverPage, frm.TabControl1.SelectedTab)
        Assert.True(frm.optUserDefinedTitle.Checked)
    End Sub

    <Fact>
    Public Sub PreviewIsBuiltFromTheSelectedMessagesInDateOrder()
        Dim frm = OpenOnSeveral()
        ' Deselects one message so that its text must be missing from the built document.
        Messages().First(Function(m) m.PlainTextBody.Contains("Agreed on both")).Selected = False
        frm.chkPrintMessages.Checked = True
        Go(frm, frm.tabPreview)
        Dim html = HTMLBuilder.CompletedHtmlDoc
        ' Positions of three bodies in the preview HTML; -1 marks one that is missing, which the
        ' first check catches. The failure message lists all three positions.
        Dim at = {"Please find attached", "Two points on clause 4", "Looks good to me"}.Select(Function(s) html.IndexOf(s)).ToList()
        Assert.True(0 <= at(0) AndAlso at(0) < at(1) AndAlso at(1) < at(2), String.Join(",", at))
        Assert.DoesNotContain("Agreed on both", html)
    End Sub

    <Fact>
    Public Sub PreviewWithNothingTickedSaysSoAndBuildsNothing()
        Dim frm = fx.OpenForm()
        frm.chkPrintCoverPage.Checked = False
        frm.chkPrintMessages.Checked = False
        ' With both parts unticked, switching to the preview reports the problem and does not show
        ' the copy button.
        Assert.Equal({"PfT: No content selected"}, Dialogs(Sub() Go(frm, frm.tabPreview)))
        Assert.False(frm.btnCopy.Visible)
    End Sub

    <Fact>
    Public Sub PreviewCopyIsRefusedWhileUnlicensed()
        Dim frm = fx.OpenForm()
        frm.chkPrintMessages.Checked = True
        Go(frm, frm.tabPreview)
        Assert.Equal({"PfT Evaluation"}, Dialogs(Sub() ClickOn(frm.btnCopy)))
    End Sub

    ''' <summary>
    ''' Scripts at the help URLs' paths under the current folder, where Mono's Process.Start finds
    ''' them, stand in for the pages: each notes its name when started.
    ''' </summary>
    <Fact>
    Public Sub HelpAsksForThePageOfTheCurrentTab()
        Dim site = IO.Path.GetTempPath() & "PfTHelp", opened = site & "/opened", cwd = Environment.CurrentDirectory
        Dim pages = {"#Welcome", "#MessagesGrid", "#Cover"}
        ' Clears scripts and records left by an earlier run.
        If IO.Directory.Exists(site) Then IO.Directory.Delete(site, True)
        Dim folder = IO.Directory.CreateDirectory(site & "/http:/product-help.example/how-it-works/").FullName
        For Each page In pages
            IO.File.WriteAllText(folder & page, "#!/bin/sh" & vbLf & "echo ""${0##*/}"" >> " & opened & vbLf)
        Next
        ' The scripts must be executable for Process.Start to run them.
        Diagnostics.Process.Start("chmod", "-R +x " & site).WaitForExit()
        Dim count = Function() If(IO.File.Exists(opened), IO.File.ReadAllLines(opened).Length, 0)
        Dim frm = fx.OpenForm()
        ' Set only after the form is open, so that only the help lookups resolve against the
        ' scripts' folder.
        Environment.CurrentDirectory = site
        Try
            For Each tp In {frm.tabLoad, frm.tabMessagesGrid, frm.tabCoverPage}
                Go(frm, tp)
                Dim n = count()
                Dialogs(Sub() ClickOn(frm.btnHelp))
                ' The script runs separately from the test, so this waits for its new line before
                ' the next tab is tried.
                Pump(Function() count() > n)
            Next
        Finally
            ' Restores the working folder even when a step fails, so later tests are unaffected.
            Environment.CurrentDirectory = cwd
        End Try
        Assert.Equal(pages, IO.File.ReadAllLines(opened))
    End Sub

End Class
