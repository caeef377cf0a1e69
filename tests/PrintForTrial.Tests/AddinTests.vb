Imports AddIn
Imports Outlook = Microsoft.Office.Interop.Outlook

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit builds a new AddinTests for every test and disposes it afterwards, so each test starts
''' from a freshly copied mailbox, a started add-in and reset options. The assembly attribute above
''' runs tests one at a time. The tests share registry keys and shared members such as
''' SelectedCorrespondence, PfTOptions and LicenceModule, and parallel runs would mix them.
''' </summary>
Public Class AddinTests
    Implements IDisposable

    Friend ReadOnly addin As New AddinModule()
    Friend ReadOnly app As Outlook.Application = SampleOutlook.Start()
    ''' <summary>
    ''' Read once per test in the folder's item order. Tests index into it (0, 1, 2), so the sample
    ''' folder's order decides which email each test uses.
    ''' </summary>
    Friend ReadOnly inbox As Outlook.MailItem() = app.GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Items.Cast(Of Outlook.MailItem)().ToArray()
    ''' <summary>
    ''' Holds every form OpenForm returned so Dispose can release any that the test left open.
    ''' </summary>
    Private ReadOnly forms As New List(Of Form)

    Public Sub New()
        ' The first inbox email is selected before OnStartup. Tests that need another selection or
        ' an open inspector change it afterwards.
        app.Select(inbox(0))
        addin.OnStartup(app)
        ' Runs after OnStartup, as ResetSavedOptions expects, so the options it writes are the
        ' ones each test begins with.
        SampleOutlook.ResetSavedOptions()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each frm In forms
            ' Forms that a test closed are already disposed and are skipped.
            If Not frm.IsDisposed Then frm.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Runs the ribbon command and lets the form load the selected emails.
    ''' </summary>
    Friend Function OpenForm() As frmP4TMain
        ' The ribbon command returns the form before loading has finished. Pump waits until the
        ' overview group shows or the form has disposed itself, so a form that closes early does
        ' not hold the test for the whole timeout.
        Dim frm As frmP4TMain = addin.OnPrintForTrialClick()
        forms.Add(frm)
        Pump(Function() frm.grpCorrespondenceOverview.Visible OrElse frm.IsDisposed)
        Return frm
    End Function

    Friend Shared Sub Pump(done As Func(Of Boolean))
        ' Polls every 10 ms for at most 20 seconds. On timeout it returns without throwing, and
        ' the assertions that follow then fail.
        Dim until As Date = Date.Now.AddSeconds(20)
        Do Until done() OrElse Date.Now > until
            ' DoEvents runs the message loop on the test thread. This lets the form's events and
            ' the DialogCloser and Answers timers run while a test waits.
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' Raises a button's Click as a user's click would, wherever its tab is.
    ''' </summary>
    Friend Shared Sub ClickOn(btn As Control)
        ' Button.PerformClick does nothing unless the button can be selected, and a button on a
        ' hidden tab page cannot be. Invoking the protected OnClick through reflection raises
        ' Click regardless.
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(btn, {EventArgs.Empty})
    End Sub

    Friend Shared Function Messages() As IEnumerable(Of DataSets.Correspondence.MessagesRow)
        ' Attachments are rows of the same Messages table, marked by a _To that starts with
        ' "Attachment". Filtering them out leaves only messages, so counts match the message tabs
        ' and the summary's message count.
        Return SelectedCorrespondence.dsCorrespondence.Messages.Where(Function(m) Not m._To.StartsWith("Attachment"))
    End Function

    <Fact>
    Public Sub StartupNamesTheProductFindsTheUserAndStartsUnlicensed()
        Assert.Equal("PfT", Info.ProductCode)
        Assert.Equal("Print email messages in date order.", Info.StrapLine())
        Assert.Equal("example.com", Info.UsersEmailDomain)
        Assert.False(LicenceModule.oLicence.Licenced)
        ' The error handler must report the same licence message as the licence object, so both
        ' describe the unlicensed state alike.
        Assert.Equal(LicenceModule.oLicence.LicenceMessage, ErrorHandler.LicenceMessage)
    End Sub

    <Fact>
    Public Sub RibbonCommandLoadsTheSelectedEmails()
        ' Three inbox emails give four messages because one carries an appended earlier message.
        ' Splitting these out is switched on by ResetSavedOptions.
        app.Select(inbox)
        ' Created before OpenForm, so its timer fires during OpenForm's pumping and dismisses the
        ' notice shown at the end of loading; its title is checked afterwards.
        Using closer As New DialogCloser()
            Dim frm = OpenForm()
            Assert.Equal("Number of emails selected:", frm.lblSummary1.Text)
            Assert.Equal("3", frm.lblSummary1a.Text)
            Assert.Equal("4 messages (1 appended) and 1 attachment", frm.lblSummary2a.Text)
            Assert.Contains("Loading and intial processing complete.", closer.Titles)
        End Using
    End Sub

    <Fact>
    Public Sub RibbonCommandLoadsTheEmailOpenInAnInspector()
        ' The constructor selected inbox(0), yet the form reports a single email with inbox(1)'s
        ' subject, so the email open in the inspector is the one loaded.
        app.Open(inbox(1))
        Dim frm = OpenForm()
        Assert.Equal("A single email is selected", frm.lblSummary1.Text)
        Assert.Equal(inbox(1).Subject, frm.lblSummary4a.Text)
        Assert.True(Messages().Any())
    End Sub

    <Fact>
    Public Sub HtmlButtonAsksForHtmlOutput()
        ' With the stored evaluation count at 10, clicking HTML still records HTML as the selected
        ' output type and raises the evaluation notice that DialogCloser dismisses.
        RegManager.Write(RegManager.RegKeyEvalsUsed, "10")
        Dim frm = OpenForm()
        Using closer As New DialogCloser()
            ClickOn(frm.btnHTML)
            Assert.Equal(PfTOptions.OutputType.HTML, PfTOptions.SelectedOutputType)
            Assert.Contains("Print for Trial Evaluation", closer.Titles)
        End Using
    End Sub

    <Fact>
    Public Sub ClosingSavesOptionsAndSizeAndTheNextStartRestoresThem()
        Dim frm = OpenForm()
        ' The width and both combo texts set here are checked on a second form after this one
        ' closes, so they must be saved on close and restored on open.
        frm.Width = 1001
        frm.cmboFileNameFormat.Text = PfTOptions.FileNameFormatYYYYMMDDSenderName
        ' The header combo takes the same format constants as the file-name combo. A different
        ' value in each shows that each is saved separately.
        frm.cmbHeaderFormat.Text = PfTOptions.FileNameFormatDDMMYYYYSenderName
        frm.Close()
        ' Closing alone, with no output job, already maps the YYYYMMDD-plus-sender text to
        ' SortableDateSenderName.
        Assert.Equal(PfTOptions.FileNameOption.SortableDateSenderName, PfTOptions.SelectedFileNameFormatOption)

        frm = OpenForm()
        Assert.Equal(1001, frm.Width)
        Assert.Equal(PfTOptions.FileNameFormatYYYYMMDDSenderName, frm.cmboFileNameFormat.Text)
        Assert.Equal(PfTOptions.FileNameFormatDDMMYYYYSenderName, frm.cmbHeaderFormat.Text)
    End Sub

    <Fact>
    Public Sub RegisterWhileUnlicensedStaysUnlicensedWhenTheServiceRefuses()
        ' The Using block keeps the local licence service on port 8766 only for this test. A
        ' refusal must leave the add-in unlicensed with ProblemCallingWebService False, which
        ' tells it apart from the unreachable case below.
        Using LicenceService.LicenceServiceStandIn.Start(8766)
            RegManager.Write("LicenceServiceUrl", "http://127.0.0.1:8766")
            Dim frm = OpenForm()
            ClickOn(frm.btnRegister)
            Assert.False(LicenceModule.oLicence.Licenced)
            Assert.False(LicenceModule.oLicence.ProblemCallingWebService)
        End Using
    End Sub

    <Fact>
    Public Sub RegisterWithTheServiceUnreachableOffersALicenceRequestEmail()
        ' A URL on port 1 is used as the unreachable service. The test expects
        ' ProblemCallingWebService to become True.
        RegManager.Write("LicenceServiceUrl", "http://127.0.0.1:1")
        Dim frm = OpenForm()
        ' "Yes" accepts the prompt's offer of a request email. That mail then becomes the active
        ' inspector's item, addressed to support and carrying the user's address.
        Using closer As New DialogCloser("Yes")
            ClickOn(frm.btnRegister)
            Assert.Contains("Registration Service", closer.Titles)
        End Using
        Assert.False(LicenceModule.oLicence.Licenced)
        Assert.True(LicenceModule.oLicence.ProblemCallingWebService)
        Dim request As Outlook.MailItem = app.ActiveInspector().CurrentItem
        Assert.Equal(Info.SupportEmailAddress, request.To)
        Assert.Contains("user@example.com", request.Body)
    End Sub

    <Fact>
    Public Sub UntickingASenderDeselectsTheirMessages()
        ' Opening inbox(2) puts its sender first among the sender boxes. Each box's Name equals
        ' the sender as stored in MessagesRow.From, which is how the test finds their rows.
        app.Open(inbox(2))
        Dim frm = OpenForm()
        frm.TabControl1.SelectedTab = frm.tabSenders
        Dim boxes = frm.sendersFlowLayoutPanel.Controls.OfType(Of CheckBox)().ToList()
        Assert.EndsWith(" (sender of current email)", boxes(0).Text)
        boxes(0).Checked = False
        ' The unticked sender reaches the rows' Selected values by the time the test is back on
        ' the Load tab, where the rows are checked.
        frm.TabControl1.SelectedTab = frm.tabLoad
        Dim theirs = Messages().Where(Function(m) m.From = boxes(0).Name).ToList()
        Assert.NotEmpty(theirs)
        Assert.All(theirs, Sub(m) Assert.False(m.Selected))
    End Sub

    <Fact>
    Public Sub APartlySelectedSenderKeepsTheirSelectionWhenTheSendersTabIsLeft()
        app.Open(inbox(2))
        Dim frm = OpenForm()
        ' Takes the first sender with more than one message and deselects only one of them. Their
        ' box must show Indeterminate, and leaving the tab must not force the mixed selection to
        ' all on or all off.
        Dim partly = Messages().GroupBy(Function(m) m.From).First(Function(g) g.Count() > 1).ToList()
        partly(0).Selected = False
        frm.TabControl1.SelectedTab = frm.tabSenders
        Assert.Equal(CheckState.Indeterminate, frm.sendersFlowLayoutPanel.Controls.OfType(Of CheckBox)().Single(Function(b) b.Name = partly(0).From).CheckState)
        frm.TabControl1.SelectedTab = frm.tabLoad
        Assert.False(partly(0).Selected)
        Assert.True(partly(1).Selected)
    End Sub

    <Fact>
    Public Sub MessageTabsShowEachMessageAndTheirTicksSelect()
        app.Open(inbox(2))
        Dim frm = OpenForm()
        frm.TabControl1.SelectedTab = frm.tabMessagesTabs
        ' One tab page per message, attachments excluded. Unticking the first page's box deselects
        ' the message numbered "1".
        Assert.Equal(Messages().Count(), frm.messagesTabControl.TabPages.Count)
        frm.messagesTabControl.TabPages(0).Controls.OfType(Of CheckBox)().First().Checked = False
        frm.TabControl1.SelectedTab = frm.tabLoad
        Assert.False(SelectedCorrespondence.dsCorrespondence.GetMessageRowFromNumber("1").Selected)
    End Sub

    <Fact>
    Public Sub MessageGridButtonDeselectsAll()
        Dim frm = OpenForm()
        frm.TabControl1.SelectedTab = frm.tabMessagesGrid
        ' With every message selected after loading, the grid button shows the DeSelectAll text;
        ' clicking it clears Selected on every message row.
        Assert.Equal("De-select &All", frm.btnAll.Text)
        ClickOn(frm.btnAll)
        Assert.DoesNotContain(Messages(), Function(m) m.Selected)
    End Sub

    <Fact>
    Public Sub LayoutShowsAnExampleHeader()
        Dim frm = OpenForm()
        frm.TabControl1.SelectedTab = frm.tabLayout
        frm.chkHeaderWord.Checked = False
        frm.cmbHeaderFormat.Text = PfTOptions.FileNameFormatSenderNameDDMMYYYY
        ' Toggling twice guarantees at least one CheckedChanged and ends with the box ticked
        ' whatever its start state, so the example is rebuilt. That example is the number "1.", a
        ' sample sender and a day-month-year date.
        frm.chkMessageNumber.Checked = Not frm.chkMessageNumber.Checked
        frm.chkMessageNumber.Checked = True
        Assert.Equal("Example: 1. Fred Smith 1-Jan-2022 ", frm.lblHeaderExample.Text)
    End Sub

    <Fact>
    Public Sub CoverPageTitleCanBeTheEmailSubject()
        Dim frm = OpenForm()
        frm.TabControl1.SelectedTab = frm.tabCoverPage
        ' The title text becomes the subject of inbox(0), the email the constructor selected.
        frm.optUseEmailSubjectAsTitle.Checked = True
        Assert.Equal(PfTOptions.TitleOption.SubjectOfEmail, PfTOptions.SelectedTitleOption)
        Assert.Equal(inbox(0).Subject, PfTOptions.SelectedTitleText)
    End Sub

    <Fact>
    Public Sub PreviewNeitherCountsNorClosesTheForm()
        Dim frm = OpenForm()
        ' Entering the Preview tab selects Preview output. The evaluation count stays at the 0
        ' left by the reset and the form stays open.
        frm.chkPrintMessages.Checked = True
        frm.TabControl1.SelectedTab = frm.tabPreview
        Assert.Equal(PfTOptions.OutputType.Preview, PfTOptions.SelectedOutputType)
        Assert.Equal(0, RegManager.IntFromRegValue(RegManager.RegKeyEvalsUsed))
        Assert.True(frm.Visible)
    End Sub

    <Fact>
    Public Sub SearchAssistantCommandReturnsOnceTheAssistantIsDone()
        ' The assistant command does not return until the finder has closed, so the search is
        ' entered from a timer. The timer's ticks run while the command waits.
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    Dim finder = Application.OpenForms.OfType(Of frmPfTFinder)().FirstOrDefault(Function(f) f.Visible)
                    ' Ticks before the finder shows do nothing. Once Find has closed it, no
                    ' visible finder remains, so no second search runs.
                    If finder Is Nothing Then Return
                    finder.Controls.Find("txtSearchElement1", True).Single().Text = "contract"
                    CType(finder.Controls.Find("btnFind", True).Single(), Button).PerformClick()
                End Sub
            timer.Start()
            addin.OnSearchAssistantClick()
        End Using
        Assert.Equal("contract", app.ActiveExplorer().LastSearch)
        Assert.Empty(Application.OpenForms.OfType(Of frmPfTFinder)())
    End Sub

End Class

''' <summary>
''' Closes the modal dialogs a job shows (message boxes, notices), answering with the button given,
''' and keeps their titles. The registration dialog closes itself.
''' </summary>
Friend Class DialogCloser
    Implements IDisposable

    Public ReadOnly Titles As New List(Of String)
    Private ReadOnly timer As New Timer With {.Interval = 50}

    Public Sub New(Optional answer As String = Nothing)
        AddHandler timer.Tick,
            Sub()
                ' Every 50 ms each open modal form except frmWebService is recorded and dismissed.
                ' ToList copies the forms first because closing them changes Application.OpenForms
                ' during the loop.
                For Each dlg In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso Not TypeOf f Is frmWebService).ToList()
                    Titles.Add(dlg.Text)
                    ' Ampersands are removed so "&Yes" matches "Yes". With answer Nothing only a
                    ' button with empty text can match in VB's string comparison, so otherwise the
                    ' dialog is just closed.
                    Dim btn = dlg.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = answer)
                    If btn Is Nothing Then dlg.Close() Else btn.PerformClick()
                Next
            End Sub
        timer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopping the timer means dialogs shown after the Using block are left alone.
        timer.Dispose()
    End Sub

End Class

''' <summary>
''' Outlook's stand-in on a fresh copy of the sample mailbox.
''' </summary>
Friend Module SampleOutlook

    Function Start() As Outlook.Application
        ' The sample mailbox lies five folders above the test binaries. It is copied to a fixed
        ' temp folder, emptied first, so every start sees an unchanged copy and nothing a test
        ' created, such as a request email, carries over.
        Dim sample As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "stubs", "Host", "Mailbox")
        Dim mailbox As String = IO.Path.Combine(IO.Path.GetTempPath(), "PfTTestMailbox")
        If IO.Directory.Exists(mailbox) Then IO.Directory.Delete(mailbox, True)
        My.Computer.FileSystem.CopyDirectory(sample, mailbox)
        Dim app As New Outlook.Application(mailbox)
        app.SetCurrentUser("user@example.com")
        Return app
    End Function

    ''' <summary>
    ''' Once the add-in has started: the add-in's saved options are only those a closed form of an
    ''' earlier session leaves for loading (quoted messages split, duplicates dropped), so that nothing
    ''' one test saves reaches another. A test that depends on another saved value sets it.
    ''' </summary>
    Sub ResetSavedOptions()
        ' Passing False means a missing key raises no error. The whole product key is removed,
        ' then the two loading options are written as "True".
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\" & Info.CompanyName & "\" & Info.ProductName, False)
        RegManager.Write(PfTOptions.RegKeyProcessAppendedMessages, "True")
        RegManager.Write(PfTOptions.RegKeyCheckForDuplicatesBeforeAddingMessage, "True")
    End Sub

End Module
