' Drives the main form's tabbed steps and keeps the on-screen selection controls in step with the
' shared correspondence dataset in SelectedCorrespondence.dsCorrespondence. Entering a tab
' rebuilds its controls from that dataset: sender checkboxes, one page per message, the bound
' grid, the cover page options or a preview. Leaving a tab copies the user's ticks back into the
' dataset before the next tab reads it. The dataset's SelectedMessagesOnly flag is turned off for
' the selection tabs, so unselected messages are listed, and on again for Preview. Licence
' registration, grid cell formatting and the cover page option loading sit alongside.
Imports CyviTia.AddinUtils


Partial Public Class frmP4TMain
    Inherits System.Windows.Forms.Form


#Region " Respond to changes in TabControl "

    ''' <summary>
    ''' Deselecting is raised before the switch, so SelectedTab is still the tab being left and its
    ''' edits can be saved or the switch refused.
    ''' </summary>
    Private Sub TabControl1_Deselecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles TabControl1.Deselecting

        ' The guard keeps tab events raised while the form is still being set up from touching
        ' half-built state.
        If blnFormLoaded Then

            If TabControl1.SelectedTab Is Nothing Then
                ' Do nothing
            Else

                Select Case TabControl1.SelectedTab.Name
                    Case tabLoad.Name

                    Case tabSenders.Name
                        Log.Record("Leaving Senders tab")

                        ' The selection is logged before the sync below, so the log shows the
                        ' state the user is leaving.
                        Log.Record(SelectedCorrespondence.dsCorrespondence.SelectedMessageNumbers)
                        ' Senders are ticked in bulk here, so each sender checkbox is pushed down
                        ' to all of that sender's message rows.
                        UpdateMessageTableSelectionsToMatchSenderSelection()

                    Case tabMessagesTabs.Name
                        Log.Record("Leaving Messages Tabs tab")

                        Log.Record(SelectedCorrespondence.dsCorrespondence.SelectedMessageNumbers)
                        UpdateMessageTableToMatchMessagesSelectedInTabs()

                        ' AcceptChanges marks every dataset row Unchanged, so later change
                        ' tracking starts from the selection just confirmed.
                        SelectedCorrespondence.dsCorrespondence.AcceptChanges()

                    Case tabMessagesGrid.Name
                        Log.Record("Leaving Messages Grid tab")

                        Log.Record(SelectedCorrespondence.dsCorrespondence.SelectedMessageNumbers)
                        SelectedCorrespondence.dsCorrespondence.AcceptChanges()

                    Case tabCoverPage.Name
                        ' An empty own-title would leave the cover page with no title, so the user
                        ' is kept on this tab until text is entered.
                        If optUserDefinedTitle.Checked And String.IsNullOrEmpty(txtUserDefinedTitle.Text) Then
                            MessageBox.Show("You have chosen to use your own title but have set no text for it.", "No Cover Page title")
                            ' Cancelling the switch keeps the Cover Page tab selected, so the
                            ' focus call below lands on a visible text box.
                            e.Cancel = True
                            txtUserDefinedTitle.Focus()
                        End If


                    Case tabPreview.Name
                        ' The copy button belongs to the preview only and is shown again when
                        ' Preview is re-entered.
                        btnCopy.Visible = False

                    Case tabOutput.Name

                    Case Else

                End Select

                ' This runs for every tab left, including the Cover Page when the switch has just
                ' been cancelled.
                SetOptionsFromControls(Nothing)
            End If

        End If

    End Sub

    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged


        If blnFormLoaded Then
            Log.BlankLine()

            Dim tab As TabPage = TabControl1.SelectedTab
            ' The tab named here is the one just entered, unlike in the Deselecting handler.
            Select Case tab.Name

                Case tabLoad.Name

                Case tabSenders.Name
                    Log.Record("***** User clicked Select Senders tab *****")
                    lblSelectSenders.Text = GetSelectSendersLabel()
                    ' The sender checkboxes are rebuilt on each visit, so ticks made on other tabs
                    ' appear as checked, unchecked or indeterminate states.
                    AddCheckboxesForSenders()

                Case tabMessagesTabs.Name
                    Log.Record("*****User clicked Select Messages tab *****")
                    lblSelectMessages.Text = GetSelectMessagesTabsLabel()
                    ' The message pages are recreated on each visit from the current dataset, so
                    ' grid changes show up here.
                    CreateTabPageForEachMessage()

                Case tabMessagesGrid.Name

                    Log.Record("***** User clicked Select Messages tab *****")

                    ' The grid must show every message, selected or not, so the user can tick
                    ' them. The Preview and Output tabs switch this back to True.
                    SelectedCorrespondence.dsCorrespondence.SelectedMessagesOnly = False

                    ' Rebinding after the flag change makes the grid list every message, not only
                    ' the selected ones.
                    CorrespondenceBindingSource.DataSource = SelectedCorrespondence.dsCorrespondence.SortedMessagesDataView

                    tabMessagesGrid.Refresh()

                    lblSelectMessagesGrid.Text = GetSelectMessagesGridLabel()
                    ' The label is widened to the panel so its long text wraps inside the visible
                    ' area.
                    lblSelectMessagesGrid.Width = Panel9.Width

                    ' The button caption decides which action btnAll_Click takes, so it must match
                    ' the current selection.
                    If SelectedCorrespondence.dsCorrespondence.AllEligibleMessagesAreSelected Then
                        btnAll.Text = DeSelectAll
                    Else
                        btnAll.Text = SelectAll
                    End If

                    AllowEditingOfGridOnlyIfMultipleemailsSelected()
                    tabMessagesGrid.Refresh()

                Case tabLayout.Name
                    ' The text is rebuilt on every visit so the message summary reflects choices
                    ' made on earlier tabs.
                    chkPrintMessages.Text = "Include all selected messages (" _
                                  & SelectedCorrespondence.dsCorrespondence.SelectedMessagesInfo
                    CreateHeaderExample()

                Case tabCoverPage.Name
                    Log.Record("***** User clicked Headings tab *****")
                    LoadCoverPageTextAndOptions()

                Case tabPreview.Name

                    Log.Record("***** User clicked Preview tab *****")

                    ' Make sure text is selected
                    If chkPrintCoverPage.Checked = False And chkPrintMessages.Checked = False Then
                        ' Leaving the handler here stays on Preview with no output produced, and
                        ' SelectedMessagesOnly keeps whatever value it had.
                        MessageBox.Show("No content has been selected. Please go to the Output tab and select what you what to be included.", _
                                        "PfT: No content selected")
                        Exit Sub

                    End If

                    ' The preview must contain only the ticked messages, which reverses the
                    ' setting made for the selection tabs.
                    SelectedCorrespondence.dsCorrespondence.SelectedMessagesOnly = True
                    lblPreview.Text = GetPreviewLabel()

                    SetOptionsFromControls(Nothing)

                    btnCopy.Visible = True

                    ' The output type is set before ProcessOutput, which uses it to send the
                    ' result to the preview.
                    PfTOptions.SelectedOutputType = PfTOptions.OutputType.Preview
                    ProcessOutput(Nothing, Nothing)

                Case tabOutput.Name

                    If Not ThereIsContentSelected() Then
                        ' Setting SelectedTab here raises this handler again, for the Layout tab.
                        TabControl1.SelectedTab = tabLayout
                    Else
                        UserClicksOutputTab()
                    End If

                Case Else

            End Select

        End If

    End Sub

    Private Sub UpdateMessageTableSelectionsToMatchSenderSelection()

        If blnFormLoaded Then
            For Each item As Control In sendersFlowLayoutPanel.Controls

                If TypeOf item Is CheckBox Then
                    Dim chk As CheckBox = DirectCast(item, CheckBox)

                    Dim strName As String = chk.Text
                    If strName.Contains(" (sender of current email)") Then
                        strName = strName.Substring(0, strName.IndexOf(" (sender of current email)"))
                    End If

                    ' An indeterminate box (some of the sender's messages selected) leaves them as they are.
                    If chk.CheckState <> CheckState.Indeterminate Then SelectedCorrespondence.dsCorrespondence.SetSelectedValueOfMessagesFrom(strName, chk.Checked)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' The checkbox Name holds the message number (see AddTabPageForMessage), which is
    ''' the key used to find the message row. The exact type test matches only plain CheckBox
    ''' controls, not the WebBrowser that shares the same Name.
    ''' </summary>
    Private Sub UpdateMessageTableToMatchMessagesSelectedInTabs()

        ' Pages exist only for non-attachment rows, because CreateTabPageForEachMessage skips
        ' attachments, so attachment selections are left unchanged here.
        For Each tp As TabPage In messagesTabControl.TabPages
            For Each item2 As Control In tp.Controls
                If item2.GetType Is GetType(CheckBox) Then
                    Dim chk As CheckBox = DirectCast(item2, CheckBox)
                    SelectedCorrespondence.dsCorrespondence.GetMessageRowFromNumber(chk.Name).Selected = chk.Checked
                End If
            Next
        Next


    End Sub

#End Region

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' The flag is set before closing so code that reads SelectedCorrespondence after the form
        ' closes can tell the user cancelled.
        SelectedCorrespondence.CancelProcess = True
        Me.Close()
    End Sub

    Private Sub btnHelpsplitting_Click(sender As Object, e As EventArgs) Handles btnHelpsplitting.Click
        PfTHelp.ShowWebPage(PfTHelp.WebPage.SplittingMessages)
    End Sub


    Private Sub btnRegister_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRegister.Click
        RequestLicenceRegistration()
    End Sub

    ''' <summary>
    ''' Registration is not attempted when no email domain is known for the user. After the web
    ''' service dialog closes, a licence takes priority over a service problem; only when the
    ''' service failed is the user offered a request by email.
    ''' </summary>
    Friend Sub RequestLicenceRegistration()
        If String.IsNullOrEmpty(Info.UsersEmailDomain) Then
            Exit Sub
        End If

        Dim dlg As New frmWebService()
        dlg.Text = Info.ProductName
        dlg.ShowDialog()

        If Not String.IsNullOrEmpty(dlg.Tag) Then
            ' The dialog reports a cancel through its Tag, and the pending web service call is
            ' then cancelled.
            If dlg.Tag.ToString = "Cancel" Then
                oLicence.CancelWebServiceCall()
            End If
        End If

        ' Did we get a licence request
        If oLicence.Licenced Then
            ' Once licensed, the user is returned to the first step of the process.
            TabControl1.SelectedTab = tabLoad
            ' If we get a licence with no company name try getting it from web site.
            GetCompanyNameFromWeb()
        ElseIf oLicence.ProblemCallingWebService Then
            If MessageBox.Show("There seems To have been a problem contacting the " _
                                & Info.ProductName _
                                & " licence service." & vbCrLf & vbCrLf & "Do you want To send an email To request a licence instead?", _
                                                       "Registration Service", _
                                                       MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                SendEmail(EmailPurpose.RequestLicence, False)

            End If

        End If

    End Sub

#Region " SenderCheckboxes "

    ''' <summary>
    ''' Collects each distinct From value in table order, so the first message's sender is at index
    ''' 0, the one AddCheckboxesForSenders labels as sender of the current email. A sender on
    ''' several messages is added once.
    ''' </summary>
    Private Sub BuildListOfSenders()
        Try
            _sendersList.Clear()
            For Each msg As CyviTia.AddinUtils.DataSets.Correspondence.MessagesRow In SelectedCorrespondence.dsCorrespondence.Messages
                Dim sender As String = msg.From

                ' Does it exist in the array of senders already?
                If Not _sendersList.Contains(sender) Then
                    _sendersList.Add(sender)
                End If
            Next
        Catch ex As Exception
            ErrorHandler.Handle(ex, "", "")
        End Try

    End Sub

#End Region ' SenderCheckboxes

#Region " SenderCheckboxes "
    Private Sub AddCheckboxesForSenders()
        ' list FromLangers for checked state and bind checkboxes

        Try

            ' Exiting before NewMethod means no unmatched EndMethod is logged.
            If _sendersList Is Nothing Then Exit Sub

            Log.NewMethod("AddCheckboxforSenders")

            sendersFlowLayoutPanel.Controls.Clear()

            Log.Record("Senders count: " & _sendersList.Count)

            For i As Integer = 0 To _sendersList.Count - 1

                Log.Record("Sender " & i.ToString & " " & _sendersList.Item(i))

                Dim chk As New CheckBox
                ' The Name holds the raw sender while the Text may carry the suffix, which
                ' UpdateMessageTableSelectionsToMatchSenderSelection strips again.
                chk.Name = _sendersList.Item(i)
                If i = 0 Then
                    ' this is the sender of the current email 
                    chk.Text = _sendersList.Item(i) & " (sender of current email)"
                Else
                    chk.Text = _sendersList.Item(i)
                End If
                chk.AutoSize = True


                ' The state comes from the dataset and can be Indeterminate when only some of the
                ' sender's messages are selected; the sync on leaving the tab skips such boxes.
                chk.CheckState = SelectedCorrespondence.dsCorrespondence.SenderSelectionState(_sendersList.Item(i))

                sendersFlowLayoutPanel.Controls.Add(chk)

            Next

        Catch ex As Exception
            ErrorHandler.Handle(ex, "", "")

        End Try

        ' EndMethod sits outside the Try, so it is logged even after an error has been handled.
        Log.EndMethod()

    End Sub

    ''' <summary>
    ''' Returns True at the first non-attachment message that is not selected; with every such
    ''' message selected, or an empty table, it returns False. Attachment rows are recognised by a
    ''' To value starting with "Attachment".
    ''' </summary>
    Private Function SelectionHasBeenChanged() As Boolean
        For Each msg As DataSets.Correspondence.MessagesRow In SelectedCorrespondence.dsCorrespondence.Messages.Rows
            If msg._To.StartsWith("Attachment") Then
                ' ignore attachments
            ElseIf msg.Selected = False Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region  ' SenderCheckboxes

#Region " Create tab page and checkbox for each message "

    Private Sub CreateTabPageForEachMessage()

        '*****************************************************************************
        '' Work through the Messages and create a TabPage for each one.  
        '' This will add an IFrame to that tab containing the email text.
        ' ***** Messages in tabs is an alternative to selecting messages in grid
        '*****************************************************************************

        Try

            ' Turning the flag off makes the sorted view include unselected messages, so each one
            ' gets a page and can be ticked.
            SelectedCorrespondence.dsCorrespondence.SelectedMessagesOnly = False

            ' The pages are copied to an array first because clearing the collection removes them
            ' without disposing them, and each page holds a WebBrowser that should be released.
            Dim oldPages As TabPage() = messagesTabControl.TabPages.Cast(Of TabPage)().ToArray()
            messagesTabControl.TabPages.Clear()
            For Each oldPage As TabPage In oldPages
                oldPage.Dispose()
            Next
            For Each drv As DataRowView In SelectedCorrespondence.dsCorrespondence.SortedMessagesDataView
                ' Attachment rows share the table with messages and are told apart by their To
                ' value.
                If Not drv("To").ToString.StartsWith("Attachment") Then
                    AddTabPageForMessage(CInt(drv("Number")), drv)
                End If
            Next

        Catch ex As Exception
            ErrorHandler.Handle(ex, "", "")

        End Try

    End Sub

    ''' <summary>
    ''' Builds one page holding an inclusion checkbox above a WebBrowser showing the message HTML.
    ''' The checkbox starts from the row's Selected value, and the page is read back by
    ''' UpdateMessageTableToMatchMessagesSelectedInTabs.
    ''' </summary>
    Private Sub AddTabPageForMessage(ByVal messageNumber As Integer, ByVal drv As DataRowView)
        ' add tabpage for each email and add find the email part of the correspondence and add it to the tab as html

        Dim tp As New TabPage
        tp.Name = "tab" & messageNumber
        tp.Text = "Message " & messageNumber.ToString
        messagesTabControl.Controls.Add(tp)

        ' Add checkbox
        Dim chk As New CheckBox
        ' The number is converted to text, for example 7 becomes "7", and is read back as the row
        ' key and in GetChkBoxforMatchingMessage.
        chk.Name = messageNumber
        chk.Text = "Include this message (" & messageNumber.ToString & ")"
        chk.Width = 300
        chk.Checked = CBool(drv("Selected"))
        ' The sender is kept on the checkbox in case code needs it without going back to the row.
        chk.Tag = drv("From").ToString
        tp.Controls.Add(chk)

        ' Add webbrowser to that tab
        Dim objWebBrowser As New WebBrowser
        tp.Controls.Add(objWebBrowser)
        objWebBrowser.Name = messageNumber
        ' The browser starts just below the checkbox and fills the rest of the page; the anchors
        ' keep it filling the page when resized.
        objWebBrowser.Top = tp.ClientRectangle.Top + chk.Height
        objWebBrowser.Width = tp.ClientSize.Width
        objWebBrowser.Height = tp.ClientSize.Height - chk.Height
        objWebBrowser.Anchor = AnchorStyles.Bottom Or AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        ' Navigation, context menu and shortcuts are turned off so the page only shows the message
        ' and cannot be moved to another document.
        objWebBrowser.AllowNavigation = False
        objWebBrowser.IsWebBrowserContextMenuEnabled = False
        objWebBrowser.WebBrowserShortcutsEnabled = False

        Dim htmlBody As New System.Text.StringBuilder
        ' The message HTML is stored in three columns and joined in this order to form one
        ' complete document.
        htmlBody.Append(drv("HtmlBeforeBody"))
        htmlBody.Append(drv("HTMLBody"))
        htmlBody.Append(drv("HtmlAfterBody"))
        objWebBrowser.DocumentText = htmlBody.ToString

    End Sub

    ''' <summary>
    ''' Searches every message page for the checkbox whose Name, parsed as a 16-bit number, equals
    ''' the index; returns Nothing when none matches. The WebBrowser sharing the Name is skipped by
    ''' the type test.
    ''' </summary>
    Private Function GetChkBoxforMatchingMessage(ByVal index As Short) As CheckBox
        For Each itm As Control In messagesTabControl.Controls
            For Each itm2 As Control In itm.Controls
                If TypeOf (itm2) Is CheckBox Then
                    Dim cb As CheckBox = DirectCast(itm2, CheckBox)
                    If Convert.ToInt16(cb.Name) = index Then
                        Return cb
                    Else
                        ' Keep looking
                    End If
                End If
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Only the checkboxes change here; the dataset follows when the user leaves the tab and
    ''' UpdateMessageTableToMatchMessagesSelectedInTabs runs.
    ''' </summary>
    Private Sub btnDeSelectAll_Click(sender As Object, e As EventArgs) Handles btnDeSelectAll.Click
        ' Uncheck all check boxes

        Try
            For Each item As Control In messagesTabControl.Controls
                If TypeOf (item) Is TabPage Then
                    For Each ctrl As Control In item.Controls
                        If TypeOf ctrl Is CheckBox Then
                            DirectCast(ctrl, CheckBox).Checked = False
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            ErrorHandler.Handle(ex, "", "")

        End Try

    End Sub


#End Region ' Create tab page and checkbox for each message

#Region " Select Messages Grid "

    ''' <summary>
    ''' With fewer than two selected emails, for example one, editing is hidden and the sort is
    ''' cleared so the view keeps its own order; with two or more the grid is sorted by SentOn,
    ''' oldest first.
    ''' </summary>
    Private Sub AllowEditingOfGridOnlyIfMultipleemailsSelected()
        If OLUtils.SelectedEmailsCount < 2 Then
            chkAllowEditing.Visible = False
            CorrespondenceBindingSource.Sort = ""
        Else
            chkAllowEditing.Visible = True
            CorrespondenceBindingSource.Sort = "SentOn ASC"

        End If

    End Sub

    Private Sub CorrespondenceDataGridView_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) _
        Handles CorrespondenceDataGridView.CellFormatting

        ' Both helpers run for every cell painted, and each checks the column itself.
        FormatAttachmentRowToHideUnwantedText(e)
        FormatCellIfSentOnHasNoTime(e)

    End Sub

    Private Sub FormatCellIfSentOnHasNoTime(ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs)
        If e.ColumnIndex = SentOnDataGridViewTextBoxColumn.Index Then
            Dim dat As Date

            ' A Date compared with Nothing matches the default value, midnight on 1 January of
            ' year 1, so such dates and those in year 1753 are both marked red.
            dat = CDate(e.Value)
            If dat = Nothing Then
                e.CellStyle.BackColor = Color.Red
            ElseIf dat.Year = 1753 Then
                e.CellStyle.BackColor = Color.Red
            End If
        End If
    End Sub

    ''' <summary>
    ''' Attachment rows are recognised from the To column of the same grid row, so the whole row is
    ''' styled, not just the cell being painted.
    ''' </summary>
    Private Sub FormatAttachmentRowToHideUnwantedText(ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs)
        Try
            ' Don't show From or Sent values on attachment row
            If Not String.IsNullOrEmpty(CorrespondenceDataGridView(ToDataGridViewTextBoxColumn.Index, e.RowIndex).Value) Then
                If CStr(CorrespondenceDataGridView(ToDataGridViewTextBoxColumn.Index, e.RowIndex).Value).StartsWith("Attachment") Then
                    Select Case e.ColumnIndex
                        Case FromDataGridViewTextBoxColumn.Index
                            e.CellStyle.ForeColor = Color.LightGray
                        Case AttachmentCountDataGridViewTextBoxColumn.Index
                            ' White text is used for the count and body columns of an attachment
                            ' row, while From and SentOn are dimmed to light grey.
                            e.CellStyle.ForeColor = Color.White
                        Case PlainTextBodyDataGridViewTextBoxColumn.Index
                            e.CellStyle.ForeColor = Color.White
                        Case SentOnDataGridViewTextBoxColumn.Index
                            e.CellStyle.ForeColor = Color.LightGray
                    End Select
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub


    Private Sub chkShowOnlySelected_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowOnlySelected.Click
        If chkShowOnlySelected.Checked Then
            ' The filter is a DataView expression on the Selected column, so only ticked rows stay
            ' visible until the box is cleared.
            CorrespondenceBindingSource.Filter = "[Selected]=True"
        Else
            CorrespondenceBindingSource.Filter = String.Empty
        End If

    End Sub

    Private Sub chkAllowEditing_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAllowEditing.CheckedChanged

        ' Set default to not able to edit column SentOn on grid 
        SentOnDataGridViewTextBoxColumn.ReadOnly = True

        If chkAllowEditing.Checked Then
            Dim msg As New Text.StringBuilder
            msg.AppendLine("This will allow you to edit entries in the SentOn column.")
            msg.AppendLine()
            msg.AppendLine("You should only do this when an entry is wrong or missing and you know what it should be.")
            msg.AppendLine()
            msg.AppendLine("The messages are sorted by the SentOn date so if you change a date the messages will be re-sorted as soon as you press the Enter key or move off the current grid row.")

            If MessageBox.Show(msg.ToString, "Allow editing of Sent On ?", MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.OK Then
                SentOnDataGridViewTextBoxColumn.ReadOnly = False
            End If

        End If

    End Sub

    Private Sub btnAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAll.Click

        ' If no messages are currently selected, select them all.
        ' If one or more Messagess are selected, de-select them all

        Dim btn As Button = DirectCast(sender, Button)
        ' The action follows the button caption, which the grid tab sets from the current
        ' selection when it is entered.
        Select Case btn.Text
            Case SelectAll
                SelectedCorrespondence.dsCorrespondence.SelectAll()
                btn.Text = DeSelectAll
            Case DeSelectAll
                SelectedCorrespondence.dsCorrespondence.DeSelectAll()
                btn.Text = SelectAll
        End Select

        ' updatethe dataGridView
        CorrespondenceBindingSource.ResetBindings(False)

        ' refresh the dataGridView
        CorrespondenceDataGridView.Refresh()

    End Sub

    Private Sub btnAttachments_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAttachments.Click

        ' If no attachments are currently selected, select them all.
        ' If one or more attachments are selected, de-select them all

        Dim btn As Button = DirectCast(sender, Button)
        Select Case btn.Text
            Case SelectAllAttachments

                ' Should any attachments to be ignored (e.g. TNEF, email/msg, spreadsheets)
                Dim ineligibleCount As Short
                ' The call returns how many attachments it left unselected; the caption flips to
                ' the deselect action whether or not any were skipped.
                ineligibleCount = SelectedCorrespondence.dsCorrespondence.SelectAllEligibleAttachments
                If ineligibleCount > 0 Then
                    MessageBox.Show(IneligibleAttachmentMessage(ineligibleCount), _
                                    "PfT: Attachments")
                End If
                btn.Text = DeSelectAllAttachments
            Case DeSelectAllAttachments
                SelectedCorrespondence.dsCorrespondence.DeselectAttachments()
                btn.Text = SelectAllAttachments
        End Select

        CorrespondenceBindingSource.ResetBindings(False)
        CorrespondenceDataGridView.Refresh()

    End Sub

    ''' <summary>
    ''' Chooses singular or plural wording; for example a count of 3 gives "3 attachments were found
    ''' that are not suitable for automatic selection." The closing sentence is appended to the
    ''' reason on the same line.
    ''' </summary>
    Private Function IneligibleAttachmentMessage(ByVal count As Integer) As String
        Dim sb As New Text.StringBuilder
        If count = 1 Then
            sb.AppendLine("An attachment was found that was not suitable for automatic selection.")
            sb.AppendLine()
            sb.Append("This is because it is either an Excel spreadsheet or an Outlook email ")
        Else
            sb.AppendLine(count & " attachments were found that are not suitable for automatic selection.")
            sb.AppendLine()
            sb.Append("This is because they are either Excel spreadsheets or Outlook emails ")
        End If
        sb.Append("and these types of file could cause problems if Print for Trial tried to include them.")
        sb.AppendLine()
        sb.AppendLine("You could go ahead and select them manually but are advised to preview the result, for example by creating PDF output you can look at before sending to the printer.")
        Return sb.ToString
    End Function

#End Region ' Select Messages Grid

#Region " Cover Page "

    ''' <summary>
    ''' Copies the saved options into the cover page controls, then lets the two
    ''' Set...ToReflectOptionButtons calls fill in the title and introduction text for the chosen
    ''' options.
    ''' </summary>
    Private Sub LoadCoverPageTextAndOptions()
        lblHeadings.Text = GetCoverPageHeadingsText()

        chkShowCompanyName.Checked = PfTOptions.ShowCompanyName
        txtCompanyName.Text = PfTOptions.CompanyName

        ' Title options
        lblDefaultTitle.Text = _DefaultTitle
        lblEmailSubject.Text = SelectedCorrespondence.SuggestedReportTitle

        txtUserDefinedTitle.Text = PfTOptions.UserDefinedTitle
        txtUserDefinedTitle.Enabled = False ' disable until associated option button pressed

        ' Email subject takes priority over the user's own title, which takes priority over the
        ' default, if more than one option is set.
        If PfTOptions.UseEmailSubjectAsTitle Then
            optUseEmailSubjectAsTitle.Checked = True
        ElseIf PfTOptions.UseUserDefinedTitle Then
            optUserDefinedTitle.Checked = True
            ' The text box is only editable while the own-title option is chosen.
            txtUserDefinedTitle.Enabled = True
        Else
            optUseDefaultTitle.Checked = True

        End If

        ' set title text to place holder unless it has changed with the selected option buttons
        SetTitleToReflectOptionButtons()


        ' Introduction options
        lblDefaultIntro.Text = _DefaultIntroduction

        txtUserDefinedIntro.Text = PfTOptions.UserDefinedIntro

        ' Any introduction option other than UserDefined falls back to the default introduction.
        If PfTOptions.SelectedIntroOption = PfTOptions.IntroOption.UserDefined Then
            optUseUserDefinedIntroduction.Checked = True
        Else
            optUseDefaultIntroduction.Checked = True
        End If

        ' set title text to place holder unless it has changed with the selected option buttons
        SetIntroductionToReflectOptionButtons()
    End Sub

    Private Sub btnPasteEmailSubject_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPasteEmailSubject.Click
        ' Copies the suggested title so the user can start their own title from it and edit it
        ' straight away.
        txtUserDefinedTitle.Text = lblEmailSubject.Text
        txtUserDefinedTitle.Focus()
    End Sub

    ''' <summary>
    ''' Fixed help text shown on the cover page tab; it depends on no instance state, hence Shared.
    ''' </summary>
    Private Shared Function GetCoverPageHeadingsText() As String
        Dim sb As New Text.StringBuilder
        sb.AppendLine("Having a cover page is optional.  You can indicate whether or not it should be printed on the Output tab.")
        sb.AppendLine()
        sb.AppendLine("The cover page has both a title and an introduction.  You can decide whether to leave the default text for these or enter your own.")
        sb.AppendLine()
        sb.AppendLine("Any text you enter will be remembered.")
        Return sb.ToString
    End Function


#End Region

End Class
