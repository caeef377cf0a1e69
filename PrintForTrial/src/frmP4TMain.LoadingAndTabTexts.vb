' Drives the main window's start-up and builds the explanatory texts shown on its tabs. Load
' restores the saved size and position and selects the loading tab. Shown then processes the
' selected correspondence, builds the sender list, binds the sorted messages and fills the summary
' labels. It finishes by either closing the form when processing was cancelled or revealing the
' overview and enabling the tab control. The Get...Label functions assemble multi-line
' instructions from fixed sentences, a few varying with licence state or selection count, while
' ShowHelp opens a help page chosen by the selected tab and a helper saves the current mail as
' test data.
Imports System.Text
Imports AddinExpress.MSO
Imports CyviTia.AddinUtils
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports AddinExpress.Smart
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class frmP4TMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Exposes _SendFeedback to callers; Shown sets it back to False whenever processing succeeds.
    ''' </summary>
    Public ReadOnly Property SendFeedback() As Boolean
        Get
            Return _SendFeedback
        End Get
    End Property

    ''' <summary>
    ''' Write-only: the value is stored in isLicenced and cannot be read back through this property.
    ''' </summary>
    Public WriteOnly Property Licenced() As String
        Set(value As String)
            isLicenced = value
        End Set
    End Property

#Region "FORM EVENTS"

    Private Sub frmP4TMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Cursor = Cursors.WaitCursor
            ' Marks the form as still being built; only the non-cancelled path in Shown sets it
            ' back to True.
            blnFormLoaded = False

            ' The loading label and cancel button are centred after the saved size and position
            ' have been applied.
            FormUtils.LoadSavedSizeAndPosition(Me)
            FormUtils.CentreInParent(lblLoadingFeedback)
            FormUtils.CentreInParent(btnCancel)
        Catch ex As Exception
            ' Exceptions are passed to ErrorHandler with empty context strings, so loading
            ' continues into Shown.
            ErrorHandler.Handle(ex, "", "")
        Finally
            ' Inside Finally so the loading tab is selected even if restoring the layout or
            ' centring throws.
            TabControl1.SelectedTab = tabLoad
        End Try
        ' Iontinues below.....
    End Sub

    ''' <summary>
    ''' Loading is done here rather than in Load. Exit Sub inside the Try still runs the Finally
    ''' block, so closing or showing the summary depends only on
    ''' SelectedCorrespondence.CancelProcess, not on what Process returns.
    ''' </summary>
    Private Sub frmP4TMain_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Also start everything off when form has finished loading
        Try
            ' Controls are set from the options before processing, so they are already in place
            ' when Process runs.
            SetControlsToReflectPfTOptions()
            ' Process writes its progress into lblLoadingFeedback and splits messages by text; a
            ' False result skips the set-up below, though the Finally block still decides whether
            ' to close or show the summary.
            If Not SelectedCorrespondence.Process(lblLoadingFeedback, HTMLMessageSplitter.SplitMethod.ByText) Then Exit Sub
            _SendFeedback = False
            ' A fresh list is created before BuildListOfSenders runs, and SetLoadTabText later
            ' reads its Count as the number of senders.
            _sendersList = New ArrayList
            BuildListOfSenders()
            ' The grid binding and the summary both use the sorted view, so the summary's first
            ' row is the same one the grid shows first.
            CorrespondenceBindingSource.DataSource = dsCorrespondence.SortedMessagesDataView

            ' Runs after the sender list and binding are in place, because SetLoadTabText reads
            ' both.
            LoadCoverPageTextAndOptions()
            SetLoadTabText()
        Catch ex As Exception
            ErrorHandler.Handle(ex, "", "")
        Finally
            ' On cancellation the cursor is restored before closing, so the wait cursor set in
            ' Load does not remain.
            If SelectedCorrespondence.CancelProcess Then
                Me.Cursor = Cursors.Default
                Me.Close()
            Else
                ' Reached after success and also after Process returned False or an exception was
                ' handled; it swaps the cancel button and feedback label for the overview group,
                ' then enables the tabs.
                TabControl1.SelectedTab = tabLoad
                blnFormLoaded = True            ' Stops change events firing while forms is being created
                btnCancel.Visible = False
                grpCorrespondenceOverview.Visible = True
                lblLoadingFeedback.Visible = False
                SelectedCorrespondence.ShowSummary()
                TabControl1.Enabled = True
                Me.Cursor = Cursors.Default
            End If
        End Try
    End Sub

    Private Sub SetLoadTabTextToDefault()
        ' Contains some text that only appears while processing occurs. Call to restore to display default text while designing form.
        lblSummary1a.Text = "processing ..."
        ' Only the five value labels are reset; their caption labels keep whatever text they
        ' already had.
        lblSummary2a.Text = "processing ..."
        lblSummary3a.Text = "processing ..."
        lblSummary4a.Text = "processing ..."
        lblSummary5a.Text = "processing ..."
    End Sub

    ''' <summary>
    ''' Fills the five caption/value label pairs in one of two layouts, chosen by how many emails
    ''' are selected. For example, with 3 emails selected and 4 senders found, it shows "3", the
    ''' dataset's CountSummary and "From 4 senders". It assumes the sorted view and the Messages
    ''' table each hold at least one row.
    ''' </summary>
    Private Sub SetLoadTabText()
        lblLoadIntro.Text = GetIntroLabel()
        Dim drvEarliest As DataRowView

        If OLUtils.SelectedEmailsCount > 1 Then
            lblSummary1.Text = "Number of emails selected:"
            lblSummary1a.Text = OLUtils.SelectedEmailsCount
            lblSummary2.Text = "Total messages contained:"
            lblSummary2a.Text = dsCorrespondence.CountSummary
            lblSummary3.Text = "Number of correspondents:"
            lblSummary3a.Text = "From " & _sendersList.Count & " senders"
            lblSummary4.Text = "Earliest message:"

            ' The first row of the sorted view supplies the From and SentOn shown as the earliest
            ' message.
            drvEarliest = dsCorrespondence.SortedMessagesDataView()(0)
            lblSummary4a.Text = "From " & drvEarliest("From") & " sent on " & drvEarliest("SentOn")
            lblSummary5.Text = "Latest message:"
            ' LastSortedMessage is read twice, once for the sender and once for the sent time.
            lblSummary5a.Text = "From " & dsCorrespondence.LastSortedMessage("From") & " sent on " & dsCorrespondence.LastSortedMessage("SentOn")
        Else
            ' With one email selected, the sender and subject come straight from the current
            ' Outlook item rather than from the dataset.
            Dim objMI As Outlook.MailItem = OLUtils.GetCurrentMailItem
            lblSummary1.Text = "A single email is selected"
            lblSummary1a.Text = ""
            lblSummary2.Text = "Current message from:"
            lblSummary2a.Text = objMI.SenderName
            lblSummary3.Text = "Sent on :"
            ' The sent time comes from the last row of Messages, at index Count - 1; for example,
            ' with 3 rows it reads row 2.
            lblSummary3a.Text = dsCorrespondence.Messages(dsCorrespondence.Messages.Count - 1).SentOn
            lblSummary4.Text = "Subject:"
            lblSummary4a.Text = objMI.Subject
            ' Only the caption depends on ProcessAppendedMessages; the value below is CountSummary
            ' in both cases.
            If PfTOptions.ProcessAppendedMessages Then
                lblSummary5.Text = "Messages appended: "
            Else
                lblSummary5.Text = "Appended messages not processed"
            End If
            lblSummary5a.Text = dsCorrespondence.CountSummary
        End If
    End Sub

    Private Shared Function GetIntroLabel() As String
        ' Each paragraph is followed by an empty AppendLine, which leaves a blank line between
        ' paragraphs in the label.
        Dim sbox As New StringBuilder


        ' The product and company names are taken from Info at run time, not written into the
        ' text.
        sbox.AppendLine(String.Format("{0} from {1} can present an email correspondence ready for presentation in chronological order.", Info.ProductName, Info.CompanyName))
        sbox.AppendLine()
        sbox.AppendLine("On the Select Senders page you can de-select any of those who contributed to the correspondence so their messages are not included in the document.")
        sbox.AppendLine()
        sbox.AppendLine("On the Messages (tabs) page you can de-select any individual messages you do not want included.")
        sbox.AppendLine()
        sbox.AppendLine("The Messages (grid) grid offers a different view of the messages that may be more helpful if there are many. ")
        sbox.AppendLine()
        sbox.AppendLine("On the Preview page you can see the printout (without page breaks) that can be produced.  It will reflect any de-selections you have made.")
        sbox.AppendLine()
        sbox.AppendLine("On the Output page you can send the document to the printer, or save it as a file. Relevant options are availble.")
        sbox.AppendLine()
        sbox.AppendLine("If you resize this form to suit your screen PfT will remember it.")

        Return sbox.ToString
    End Function

    Private Function GetLicenceLabel() As String
        Dim sbox As New StringBuilder

        With sbox
            ' A licensed installation shows only its LicenceMessage; otherwise the evaluation-mode
            ' explanation is built.
            If oLicence.Licenced Then
                .AppendLine(oLicence.LicenceMessage)
            Else
                .AppendLine(Info.ProductName & " is running in evaluation mode as you have not yet registered this instalation.")
                .AppendLine()
                .AppendLine(String.Format("In evaluation mode you can use {0} to preview and print your correspondence document.", Info.ProductName))
                .AppendLine("This will only contain the summary sheet. You will be able to preview print the whole document once you have paid for a licence.")
                .AppendLine()
                .AppendLine("If you or your company has already paid for a licence then click the button below to Register on this computer.")
                .AppendLine("This will send a call over the internet to our registration server which will check your email address against our registration database.")
                .AppendLine("Your licence details will be saved on this computer and the printing restrictions will be removed.")
            End If
        End With
        Return sbox.ToString
    End Function

    Private Function GetLicencedLabel() As String
        Dim sbox As New StringBuilder

        With sbox
            ' Nothing is appended when unlicensed, so the function then returns an empty string.
            If oLicence.Licenced Then
                .AppendLine(oLicence.LicenceMessage)
                .AppendLine()
                .AppendLine("There may be circumstances when you wish to de-register " & Info.ProductName & ".")
                .AppendLine()
                .AppendLine("This is most likely to be when your registration is no longer going to be used and your company wants it to be available to another member of staff.")
            End If
        End With

        Return sbox.ToString
    End Function

    Private Shared Function GetSelectSendersLabel() As String
        Dim sbox As New StringBuilder

        ' Fixed text; it does not depend on the form's state, which is why the function can be
        ' Shared.
        sbox.AppendLine("In the panel below there is a tick-box for each person who has contributed at least one message to the correspondence.")
        sbox.AppendLine()
        sbox.AppendLine("If you un-tick a box all the messages from that person will be omitted from the printout.")
        sbox.AppendLine()
        sbox.AppendLine("On the next two tabs you can de-select individual messages.  Any de-selections already made here will be indicated there.")
        sbox.AppendLine()
        sbox.AppendLine("If there is a square rather than a tick in the box it indicates that there are both selected and un-slected messages for this sender. Click it and all messages for that sender will be de-selected.")
        Return sbox.ToString
    End Function

    Private Shared Function GetSelectMessagesTabsLabel() As String
        Dim sbox As New StringBuilder

        ' Fixed text that describes how selections on the tabs page relate to the Select Senders
        ' page.
        sbox.AppendLine("In the panel below each message appears in a separate tab.  If there are too many to fit you can maximise the screen or use the buttons at the side of the tab strip.")
        sbox.AppendLine()
        sbox.AppendLine("Each tab has its own tick-box to control whether that message is included in the printout.  Any de-selections you made in the previous panel will be echoed here.")
        sbox.AppendLine()
        sbox.AppendLine("Any changes you make here will take precedence over de-selections on the Select Senders tab.")
        Return sbox.ToString
    End Function

    Private Shared Function GetSelectMessagesGridLabel() As String
        Dim sbox As New StringBuilder

        With sbox
            .AppendLine("In the grid below each message appears in a single line.  If there are too many to fit, resize or maximise the window.")
            .AppendLine()
            ' The duplicate-removal paragraph appears only when more than one email is selected,
            ' the same test SetLoadTabText uses.
            If OLUtils.SelectedEmailsCount > 1 Then
                .AppendLine("PrintForTrial will attempt to remove duplicates, i.e. messages from the same sender on the same date and time.")
                .AppendLine("However, cases can occur where two version of the same message appear to have Sent On times that differ by a few ")
                .AppendLine("seconds or even minutes. In these case they will not automatically be deleted and you must find and de-select them.")
                .AppendLine()
            End If
            .AppendLine("To see more of the main message hover the mouse over the Plain Text Body column.")
            .AppendLine()
            .AppendLine("Any changes you make here will be echoed on the Messages(tabs) page.")
            .AppendLine()
            .AppendLine("This is the best place to select or de-select any attachments.")
        End With
        Return sbox.ToString
    End Function

    Private Shared Function GetPreviewLabel() As String
        Dim sbox As New StringBuilder

        ' Fixed text; only the product name varies in the other label builders, and nothing here
        ' does.
        sbox.AppendLine("This panel shows a preview of the printout (without page breaks, attachments or working links). You can change the messages that are included on either of the select panels.  You can change whether the cover page is included on the Print tab.")
        sbox.AppendLine()
        sbox.AppendLine("The dates are reproduced exactly as they appear on the email message, which may result in different formats.")
        sbox.AppendLine()
        sbox.AppendLine("Scroll down or maximise the form if you cannot see the whole page.")

        Return sbox.ToString
    End Function

    Private Function GetFeedbackLabel() As String
        Dim sbox As New StringBuilder

        ' The product name is inserted twice from Info.ProductName.
        sbox.AppendLine("Please send us your feedback on " & Info.ProductName & ".")
        sbox.AppendLine()
        sbox.AppendLine("In particular we would like to know about any email chains that " & Info.ProductName & " fails to deal with correctly.")
        sbox.AppendLine()
        sbox.AppendLine("This will help us keep the program up to date as different email formats are encountered.")
        sbox.AppendLine()
        sbox.AppendLine("When you click the Send Feedback button an email will be prepared ready for you to complete and send to us.")
        sbox.AppendLine()
        sbox.AppendLine("The current Print For Trial log file will be added as an attachment.")

        Return sbox.ToString
    End Function

    Private Sub TabControl1_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles TabControl1.DrawItem
        ' Drawing of each tab caption is handed to FormUtils, which draws the captions
        ' horizontally.
        FormUtils.DrawTabCtrlWithHorizontalTabCaptions(sender, e, TabControl1)
    End Sub

    Private Sub SaveMailHtmlBodyForTestingIfRequired()
        ' Any answer other than Yes leaves the mail and the test-data settings unchanged.
        If MessageBox.Show("Save email for testing?", "", System.Windows.Forms.MessageBoxButtons.YesNo) <> Windows.Forms.DialogResult.Yes Then Exit Sub

        Dim filename As String = String.Empty
        Dim filepath As String = String.Empty
        ' The flag stays False until just before SaveAs, so it is True only once a file name has
        ' been accepted.
        HTMLMessageSplitter.savingTestData = False
        ' Read before TestDataPath is reassigned further down, so this save uses the earlier
        ' folder.
        Dim initialDirectory As String = HTMLMessageSplitter.TestDataPath
        Try
            ' Firstly save the Outlook message so it can be re-selected programmatically for this to work
            Dim objMI As Outlook.MailItem = GetCurrentMailItem()
            ' The proposed name has the form "Subject from:Sender on LongDate" and is offered in
            ' the InputBox for editing.
            filename = objMI.Subject & " from:" & objMI.SenderName & " on " & objMI.SentOn.ToLongDateString

            filename = InputBox(filename, "Edit file name", filename)
            ' Cancel returns an empty name: nothing is saved.
            If filename = String.Empty Then Exit Sub
            ' Cleaned before use as a path, since the proposed name contains a colon.
            filename = GetFilenameWithoutIllegalCharacters(filename)
            ' The .msg and .html files share this base path and differ only in their extension.
            filepath = initialDirectory & "\" & filename
            HTMLMessageSplitter.savingTestData = True
            objMI.SaveAs(filepath & ".msg")
            HTMLMessageSplitter.TestDataPath = filepath ' so we do not save it again for this message


            ' The append argument is False, so an existing .html file with the same name is
            ' overwritten.
            My.Computer.FileSystem.WriteAllText(filepath & ".html", objMI.HTMLBody, False)
        Catch ex As System.Exception
            ' Failures are shown in full in a message box instead of going to ErrorHandler.
            MessageBox.Show(ex.ToString)
        End Try
    End Sub


#End Region

    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
        ShowHelp()
    End Sub

    Private Sub ShowHelp()
        ' menu item OR other living object clicked now show the correct help page
        Select Case TabControl1.SelectedTab.Name
            Case tabLoad.Name
                PfTHelp.ShowWebPage(PfTHelp.WebPage.Welcome)
            Case tabSenders.Name
                PfTHelp.ShowWebPage(PfTHelp.WebPage.Senders)
            Case tabMessagesTabs.Name
                PfTHelp.ShowWebPage(PfTHelp.WebPage.MessageTabs)
            Case tabMessagesGrid.Name
                PfTHelp.ShowWebPage(PfTHelp.WebPage.MessageGrid)
            Case tabLayout.Name
                PfTHelp.ShowWebPage(PfTHelp.WebPage.Layout)
            Case tabCoverPage.Name
                PfTHelp.ShowWebPage(PfTHelp.WebPage.Cover)
            Case tabOutput.Name
                PfTHelp.ShowWebPage(PfTHelp.WebPage.Output)
            Case tabPreview.Name
                PfTHelp.ShowWebPage(PfTHelp.WebPage.Preview)
        End Select
    End Sub

End Class
