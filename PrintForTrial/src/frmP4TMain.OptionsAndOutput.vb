' Connects the title, introduction, header-format and output controls on this form to the shared
' PfTOptions settings, and sends every output request down one path. Most control handlers write
' their value into PfTOptions at once. SetControlsToReflectPfTOptions works in the other
' direction: it loads PfTOptions from the registry and pushes the values into the controls. The
' Print, HTML, PDF and Word buttons all call ProcessOutput. File outputs are written before
' ProcessOutput returns, while preview and print finish later in WebBrowser_DocumentCompleted.
' FinalizeCallToOutput is the shared point where a non-preview output adds to the evaluation
' counter in the registry and refreshes the feedback label.
Option Explicit On
Imports System
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports AddIn
Imports CyviTia.AddinUtils
Imports Microsoft.Win32

Partial Public Class frmP4TMain
    Inherits Form

#Region "Intro and Title"

    ''' <summary>
    ''' Copies the title text for the checked radio into PfTOptions.SelectedTitleText and enables
    ''' the text box only for the user-defined choice. If no radio is checked, nothing is changed.
    ''' The CheckedChanged handler calls this last, after it has set SelectedTitleOption.
    ''' </summary>
    Private Sub SetTitleToReflectOptionButtons()
        Try
            If optUseDefaultTitle.Checked Then
                PfTOptions.SelectedTitleText = _DefaultTitle
                txtUserDefinedTitle.Enabled = False
            ElseIf optUserDefinedTitle.Checked Then
                ' The text box is read at the moment this runs, so edits typed into it later only
                ' reach SelectedTitleText when this method is called again.
                PfTOptions.SelectedTitleText = txtUserDefinedTitle.Text
                txtUserDefinedTitle.Enabled = True
            ElseIf optUseEmailSubjectAsTitle.Checked Then
                ' The email subject is taken from the label shown on the form, not from the
                ' message itself.
                PfTOptions.SelectedTitleText = lblEmailSubject.Text
                txtUserDefinedTitle.Enabled = False
            End If
        Catch ex As Exception
            ErrorHandler.Handle(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' The default choice returns before the Try block. Otherwise the user's intro text is stored
    ''' only when lblDefaultIntro has text. When that label is empty, SelectedIntroText keeps
    ''' whatever value it already had.
    ''' </summary>
    Private Sub SetIntroductionToReflectOptionButtons()
        If optUseDefaultIntroduction.Checked = True Then
            PfTOptions.SelectedIntroText = _DefaultIntroduction
            Exit Sub
        End If

        Try
            If Not String.IsNullOrEmpty(lblDefaultIntro.Text) Then
                PfTOptions.SelectedIntroText = txtUserDefinedIntro.Text
            End If
        Catch ex As Exception
            ErrorHandler.Handle(ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' This is wired to all three radios, so it runs for the one being cleared and for the one
    ''' being set. It reads all three each time, so every run gives the same result, and if none is
    ''' checked it falls back to Default.
    ''' </summary>
    Private Sub optChoiceForTitle_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optUseEmailSubjectAsTitle.CheckedChanged, optUseDefaultTitle.CheckedChanged, optUserDefinedTitle.CheckedChanged
        If optUserDefinedTitle.Checked Then
            PfTOptions.SelectedTitleOption = PfTOptions.TitleOption.UserDefined
        ElseIf optUseEmailSubjectAsTitle.Checked Then
            PfTOptions.SelectedTitleOption = PfTOptions.TitleOption.SubjectOfEmail
        Else
            PfTOptions.SelectedTitleOption = PfTOptions.TitleOption.Default
        End If

        ' Don't fire ValueChanged for txtUserDefinedTitle as this will cause
        ' SetTitleToReflectOptionButtons to be called as the users title is extsored and 
        ' would overwrite UserDefinedTitle.
        ' Instead manually select the field
        If PfTOptions.SelectedTitleOption = PfTOptions.TitleOption.UserDefined Then
            txtUserDefinedTitle.Select()
        End If

        ' Runs after SelectedTitleOption has been settled above, so the title text and the title
        ' option always reflect the same radio.
        SetTitleToReflectOptionButtons()
    End Sub

    ''' <summary>
    ''' Skipped until blnFormLoaded is set. That way, setting Checked while the form loads neither
    ''' moves focus nor changes PfTOptions.UseUserDefinedIntro.
    ''' </summary>
    Private Sub optUseUserDefinedIntroduction_CheckedChanged(sender As Object, e As EventArgs) Handles optUseUserDefinedIntroduction.CheckedChanged
        If blnFormLoaded Then
            If optUseUserDefinedIntroduction.Checked Then
                txtUserDefinedIntro.Enabled = True
                ' Focus moves into the box so the user can start typing the introduction at once.
                txtUserDefinedIntro.Focus()
                PfTOptions.UseUserDefinedIntro = True

            Else
                PfTOptions.UseUserDefinedIntro = False
                txtUserDefinedIntro.Enabled = False

            End If
        End If
    End Sub

#End Region

#Region "Output Format"

    ' Header
    Private Sub chkHeaderWord_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHeaderWord.CheckedChanged
        ' The header word box is editable only while the word is included, and the example label
        ' is rebuilt on every change.
        txtHeaderWord.Enabled = chkHeaderWord.Checked
        CreateHeaderExample()
    End Sub

    Private Sub chkMessageNumber_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMessageNumber.CheckedChanged
        CreateHeaderExample()
    End Sub

    Private Sub cmbHeaderFormat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbHeaderFormat.SelectedIndexChanged
        CreateHeaderExample()
    End Sub

    ''' <summary>
    ''' Validated fires when focus leaves the box, so the example updates once per edit rather than
    ''' on each keystroke.
    ''' </summary>
    Private Sub txtHeaderWord_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHeaderWord.Validated
        CreateHeaderExample()
    End Sub
    ''' <summary>
    ''' Builds the sample header from the three header controls. The result is "Example: ", then the
    ''' header word and a space if ticked, then "1. " if numbering is ticked, then a sample date and
    ''' sender in the chosen layout. For example, header word "Email" with numbering on and the
    ''' sortable format gives "Example: Email 1. 2022-Jan-01 " followed by the sample sender.
    ''' </summary>
    Private Sub CreateHeaderExample()
        Dim strExampleHeader As New StringBuilder

        strExampleHeader.Append("Example: ")

        If chkHeaderWord.Checked Then
            strExampleHeader.Append(txtHeaderWord.Text & " ")
        End If

        If chkMessageNumber.Checked Then
            strExampleHeader.Append("1. ")
        End If

        ' Matches on the combo's displayed text, so the items must be exactly these PfTOptions
        ' strings. A format with no case here adds nothing after the prefix.
        Select Case cmbHeaderFormat.Text
            Case PfTOptions.FileNameFormatDDMMYYYYSenderName
                strExampleHeader.Append("1-Jan-2022 Fred Smith")
            Case PfTOptions.FileNameFormatSenderNameDDMMYYYY
                strExampleHeader.Append("Fred Smith 1-Jan-2022 ")
            Case PfTOptions.FileNameFormatYYYYMMDDSenderName
                strExampleHeader.Append("2022-Jan-01 Fred Smith")
        End Select

        lblHeaderExample.Text = strExampleHeader.ToString
    End Sub

    Private Sub btnCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy.Click
        ' Copying is only for licensed use. It selects the whole preview document and copies it to
        ' the clipboard through the browser's own commands.
        If CBool(isLicenced) Then
            Log.BlankLine()
            Log.Record("***** User clicked Copy button *****")
            WebBrowserForPreview.Document.ExecCommand("SelectAll", True, Nothing)
            WebBrowserForPreview.Document.ExecCommand("Copy", True, Nothing)
        Else
            MessageBox.Show("This feature is only availble when PfT is licenced", "PfT Evaluation")
        End If
    End Sub

    ' Cover table font size
    Private Sub cmbCoverTableFontSize_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbCoverTableFontSize.SelectedIndexChanged
        ' Stores the displayed text as it stands, for example "Auto". When loading, an empty
        ' stored value is shown as "Auto" again.
        PfTOptions.CoverTableFontSize = cmbCoverTableFontSize.Text
    End Sub

#End Region

#Region "Output"

    ''' <summary>
    ''' Prepares the Output tab each time it is opened. The selected-only flag is set before the
    ''' summary box, the CSV combo and the attachments checkbox are refreshed from the same
    ''' correspondence data.
    ''' </summary>
    Private Sub UserClicksOutputTab()

        Log.Record("***** User clicked Output tab *****")

        ' As for the preview, the output holds the selected messages only.
        SelectedCorrespondence.dsCorrespondence.SelectedMessagesOnly = True

        NotifyUserOfItemsSelected()
        SetupComboForCsvFilter()
        SetPrintAttachmentsCheckbox()

        ' Shows the current Windows default printer name.
        lblCurrentPrinter.Text = "Current printer: " & Printer.CurrentWindowsDefaultPrinterName

        SetFeedbackLabelToShowEvaluationStatusIfNecessary()

    End Sub

    ''' <summary>
    ''' Summarises the selection in a message box titled by SelectedMessagesTitle. With no
    ''' attachments, only the message info is shown. Otherwise one attachment line is chosen: all
    ''' selected (one, or "All 3 ..." for three of three), one attachment not selected, or a count
    ''' such as "2 of 5 attachments are selected." The count form also covers "0 of 5". The closing
    ''' advice is always added.
    ''' </summary>
    Private Sub NotifyUserOfItemsSelected()
        Dim strTitle As String = SelectedCorrespondence.dsCorrespondence.SelectedMessagesTitle

        Dim strMessage As New StringBuilder

        If SelectedCorrespondence.dsCorrespondence.AttachmentCount() = 0 Then
            strMessage.AppendLine(SelectedCorrespondence.dsCorrespondence.SelectedMessagesInfo)

        Else
            strMessage.AppendLine(SelectedCorrespondence.dsCorrespondence.SelectedMessagesInfo)
            strMessage.AppendLine()

            ' The all-selected test comes first, so a single attachment that is selected gets the
            ' "it is selected" line, never the one below.
            If SelectedCorrespondence.dsCorrespondence.SelectedAttachmentCount = SelectedCorrespondence.dsCorrespondence.AttachmentCount Then
                If SelectedCorrespondence.dsCorrespondence.AttachmentCount() = 1 Then
                    strMessage.AppendLine("There is only one attachment and it is selected.")
                Else
                    strMessage.AppendLine("All " & SelectedCorrespondence.dsCorrespondence.AttachmentCount() & " attachments are selected.")
                End If

            ElseIf SelectedCorrespondence.dsCorrespondence.AttachmentCount = 1 Then
                strMessage.AppendLine("There is only one attachment and it is not marked as selected.")

            Else
                strMessage.AppendLine(SelectedCorrespondence.dsCorrespondence.SelectedAttachmentCount() & " of " &
                    SelectedCorrespondence.dsCorrespondence.AttachmentCount() & " attachments are selected.")

            End If

            strMessage.AppendLine()
            strMessage.AppendLine("Only Word files, PDF files and TXT files are marked as selected by default.")
            strMessage.AppendLine()
            strMessage.AppendLine("Note that including very large attachment files will significantly extend the time it takes PfT to create the required output.")
        End If

        strMessage.AppendLine()
        strMessage.AppendLine("If this is as expected then continue.")
        strMessage.AppendLine()
        strMessage.AppendLine("If not then go to the Messages(Grid) page and ensure that are the messages and attachments you want to include are selected. ")

        MessageBox.Show(strMessage.ToString, strTitle)
    End Sub

    ''' <summary>
    ''' The Register button is hidden once licensed, and the label is then cleared. When unlicensed,
    ''' the label turns orange-red and shows either the used count or that all evaluations are used.
    ''' This runs when the tab opens and again after each counted output.
    ''' </summary>
    Private Sub SetFeedbackLabelToShowEvaluationStatusIfNecessary()

        btnRegister.Visible = Not oLicence.Licenced
        If oLicence.Licenced Then
            lblOutputFeedback.BackColor = Drawing.Color.Transparent
            lblOutputFeedback.Text = ""

        Else
            Dim strMsg As New StringBuilder
            strMsg.AppendLine("You are in Evaluation Mode. You may print or output to file 10 times.")

            If oLicence.PrintingAllowed Then
                ' The raw registry string is shown as stored. A missing or empty value is shown as
                ' "0".
                Dim strEvalsUsed As String = RegManager.Read(RegManager.RegKeyEvalsUsed)
                If String.IsNullOrEmpty(strEvalsUsed) Then
                    strEvalsUsed = "0"
                End If

                strMsg.AppendLine("So far you have used " & strEvalsUsed)

            Else
                strMsg.AppendLine("You have used all of these.")

            End If

            lblOutputFeedback.Text = strMsg.ToString
            lblOutputFeedback.BackColor = Drawing.Color.OrangeRed
        End If
    End Sub

    ''' <summary>
    ''' Sets the attachments checkbox to one of three states. When there are no attachments, or none
    ''' is selected, it is unchecked and disabled, so an earlier tick cannot carry into the output.
    ''' When enabled, its Checked value is left as it was.
    ''' </summary>
    Private Sub SetPrintAttachmentsCheckbox()

        If SelectedCorrespondence.dsCorrespondence.HasAttachments Then
            If SelectedCorrespondence.dsCorrespondence.HasSelectedAttachments Then

                chkPrintAttachments.Enabled = True
                chkPrintAttachments.Text = "Print attachments"

            Else
                chkPrintAttachments.Enabled = False
                chkPrintAttachments.Checked = False
                chkPrintAttachments.Text = "Print attachments (none selected)"

            End If

        Else
            chkPrintAttachments.Checked = False
            chkPrintAttachments.Enabled = False
            chkPrintAttachments.Text = "Print attachments (none)"

        End If

    End Sub


    ''' <summary>
    ''' The filter combo is shown only while the CSV list is wanted, and the choice is stored in
    ''' PfTOptions.CreateCSVList.
    ''' </summary>
    Private Sub chkCSV_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCSV.CheckedChanged
        If chkCSV.Checked Then
            cmboCSV.Visible = True
        Else
            cmboCSV.Visible = False
        End If
        PfTOptions.CreateCSVList = chkCSV.Checked
    End Sub

    Private Sub chkShowPageSetup_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowPageSetup.CheckedChanged
        PfTOptions.ShowPageSetupDialog = chkShowPageSetup.Checked
    End Sub

    Private Sub chkIncludeAttachmentsInDocument_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIncludeAttachmentsInDocument.CheckedChanged
        PfTOptions.IncludeAttachmentsInDocument = chkIncludeAttachmentsInDocument.Checked
    End Sub

    ''' <summary>
    ''' Wired to both radios, so it runs twice per switch. Both runs read optMultipleDocuments, so
    ''' they reach the same state. The CSV and file-name-format controls exist only for separate
    ''' files, and the CSV combo also needs the CSV box ticked.
    ''' </summary>
    Private Sub optSingleDocumentOrMultiFile_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optMultipleDocuments.CheckedChanged, optSingleDocument.CheckedChanged
        If optMultipleDocuments.Checked = True Then
            chkCSV.Visible = True
            cmboCSV.Visible = chkCSV.Checked
            PfTOptions.SelectedFileOrganisation = PfTOptions.FileOrganisation.EachSelectedMessageInSeparateFile
            lblFileNameFormat.Visible = True
            cmboFileNameFormat.Visible = True
        Else
            chkCSV.Visible = False
            cmboCSV.Visible = False
            lblFileNameFormat.Visible = False
            cmboFileNameFormat.Visible = False
            PfTOptions.SelectedFileOrganisation = PfTOptions.FileOrganisation.AllSelectedMessageInSingleFile
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the three filter entries from the Output strings and shows the all-attachments
    ''' filter. The handler below matches on these same strings.
    ''' </summary>
    Private Sub SetupComboForCsvFilter()
        cmboCSV.Items.Clear()
        cmboCSV.Items.Add(Output.strSelectedMessagesWithAllAttachments)
        cmboCSV.Items.Add(Output.strSelectedMessagesWithoutAttachments)
        cmboCSV.Items.Add(Output.strSelectedMessagesWithSelectedAttachments)
        cmboCSV.Text = Output.strSelectedMessagesWithAllAttachments
    End Sub

    Private Sub cmboCSV_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmboCSV.SelectedIndexChanged

        ' Maps the chosen text back to the filter value. Text that matches no case leaves
        ' SelectedCSVFilter unchanged.
        Select Case cmboCSV.SelectedItem.ToString
            Case Output.strSelectedMessagesWithAllAttachments
                PfTOptions.SelectedCSVFilter = PfTOptions.CSVFilter.SelectedMessagesWithAllAttachments

            Case Output.strSelectedMessagesWithoutAttachments
                PfTOptions.SelectedCSVFilter = PfTOptions.CSVFilter.SelectedMessagesWithoutAttachments

            Case Output.strSelectedMessagesWithSelectedAttachments
                PfTOptions.SelectedCSVFilter = PfTOptions.CSVFilter.SelectedMessagesWithSelectedAttachments

        End Select

    End Sub

    ''' <summary>
    ''' No wait cursor is set here. In the print path the work finishes in
    ''' WebBrowser_DocumentCompleted, which sets UseWaitCursor itself.
    ''' </summary>
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        Log.BlankLine()
        Log.Record("***** User clicked Print button *****")

        ProcessOutput(sender, e)
    End Sub

    Private Sub btnHtml_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHTML.Click
        Log.BlankLine()
        Log.Record("***** User clicked HTML button *****")
        ' ProcessOutput catches its own exceptions, so the cursor reset below still runs after a
        ' failure.
        Cursor = Cursors.WaitCursor

        ProcessOutput(sender, e)

        Cursor = Cursors.Default
    End Sub

    Private Sub btnPDF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPDF.Click
        Log.BlankLine()
        Log.Record("***** User clicked PDF button *****")
        Cursor = Cursors.WaitCursor

        ProcessOutput(sender, e)

        Cursor = Cursors.Default
    End Sub

    Private Sub btnWord_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWord.Click
        Log.BlankLine()
        Log.Record("***** User clicked Word button *****")
        Cursor = Cursors.WaitCursor

        ProcessOutput(sender, e)

        Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' The branch below reads PfTOptions.SelectedOutputType, so the options are first refreshed
    ''' from the controls, given the clicked button as sender. When printing is not allowed, only
    ''' preview still works, and every other type shows the output-limit warning.
    ''' </summary>
    Private Sub ProcessOutput(sender As Object, e As EventArgs)

        SetOptionsFromControls(sender)

        Try
            If oLicence.PrintingAllowed Then
                Select Case PfTOptions.SelectedOutputType
                    Case (PfTOptions.OutputType.HTML)
                        ' HTML output builds the full document string, writes it at once, counts
                        ' the use, and may close the form.
                        Output.AsFile(HTMLBuilder.HTMLCustomisedDoc(), lblOutputFeedback)
                        FinalizeCallToOutput()
                        CloseFormIfAllowed()

                    Case (PfTOptions.OutputType.Preview) ' preview
                        ' Nothing is counted here. The later DocumentCompleted call reaches
                        ' FinalizeCallToOutput, which skips previews.
                        SetBrowserText()

                    Case (PfTOptions.OutputType.Print)
                        blnDocumentCompletedFired = False
                        ' Runs before the print browser is created, so the keep-open choice is
                        ' already set when the load completes.
                        IfShowingPrintDialogKeepformOpenAfterPrinting()

                        ' Assigning a new instance to this WithEvents field attaches the
                        ' DocumentCompleted handler. Printing, counting and closing all happen
                        ' there once the HTML has loaded, so nothing is printed in this method.
                        ' The previous print's browser is disposed first.
                        WebBrowserForPrinting.Dispose()
                        WebBrowserForPrinting = New WebBrowser()
                        WebBrowserForPrinting.DocumentText = HTMLBuilder.HTMLCustomisedDoc()

                    Case Else
                        ' For every other type, Output.AsFile gets an empty string instead of the
                        ' built HTML. Counting and closing then follow as for HTML.
                        Output.AsFile(String.Empty, lblOutputFeedback)
                        FinalizeCallToOutput()
                        CloseFormIfAllowed()

                End Select

            Else
                If PfTOptions.SelectedOutputType = PfTOptions.OutputType.Preview Then ' preview
                    SetBrowserText()
                Else
                    Output.WarnAboutOutputLimitationIfAppropriate()
                End If

            End If

        Catch ex As Exception
            ErrorHandler.Handle(ex, "", "")
        End Try

    End Sub


    ''' <summary>
    ''' Navigation is switched on so the new DocumentText can load. WebBrowser_DocumentCompleted
    ''' switches it off again once the page is in.
    ''' </summary>
    Private Sub SetBrowserText()
        WebBrowserForPreview.AllowNavigation = True
        WebBrowserForPreview.DocumentText = HTMLBuilder.HTMLCustomisedDoc()
    End Sub

    ''' <summary>
    ''' Returns False, after explaining why in a message box, when both the cover-page and messages
    ''' boxes are unticked. The result is assigned through the function name.
    ''' </summary>
    Private Function ThereIsContentSelected() As Boolean
        If Not chkPrintCoverPage.Checked And Not chkPrintMessages.Checked Then
            Dim strMsg As New StringBuilder
            strMsg.AppendLine("Neither the Include Cover Page tick box nor the Include Selected Messages tick box are ticked so there is nothing to show.")
            strMsg.AppendLine()
            strMsg.AppendLine("Click OK to go to the Layout options page where you can ensure at least one of the two boxes in the Content section is ticked")
            MessageBox.Show(strMsg.ToString, "PfT: Nothing to show")
            ThereIsContentSelected = False
        Else
            ThereIsContentSelected = True
        End If
    End Function

    ''' <summary>
    ''' Only ever ticks Keep Form Open, and only when printing with the print dialog shown; it never
    ''' clears the box.
    ''' </summary>
    Private Sub IfShowingPrintDialogKeepformOpenAfterPrinting()
        If PfTOptions.SelectedOutputType = PfTOptions.OutputType.Print AndAlso chkShowPrintDialog.Checked Then
            chkKeepFormOpen.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Shared by the preview and print browsers, with the sender telling them apart. Only Print
    ''' output actually prints. Every completed load, preview included, goes through
    ''' FinalizeCallToOutput, and the Finally block closes if allowed, flushes the log and restores
    ''' the cursor, even after an error.
    ''' </summary>
    Private Sub WebBrowser_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowserForPreview.DocumentCompleted, WebBrowserForPrinting.DocumentCompleted

        If blnFormLoaded Then
            Dim objBrowser As WebBrowser = CType(sender, WebBrowser)

            UseWaitCursor = True
            ' Navigation on the preview browser is switched off even when the print browser raised
            ' the event.
            WebBrowserForPreview.AllowNavigation = False
            Try
                ' A document shorter than 15 characters counts as not created. The exception goes
                ' to the Catch block below, so nothing is printed or counted, but the Finally
                ' block still runs.
                If objBrowser.DocumentText.Length() < 15 Then
                    Throw New Exception("No document created. Please notify Midero Software")
                End If

                If PfTOptions.SelectedOutputType = PfTOptions.OutputType.Print Then
                    Output.Print(objBrowser)
                End If

                FinalizeCallToOutput()

            Catch ex As Exception
                ErrorHandler.Handle(ex, "", "")

            Finally
                CloseFormIfAllowed()
                Log.EndMethod()
                Log.WriteToFile()

                UseWaitCursor = False
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Previews never use an evaluation or change the feedback label.
    ''' </summary>
    Private Sub FinalizeCallToOutput()
        If PfTOptions.SelectedOutputType <> PfTOptions.OutputType.Preview Then
            LogEvaluationPrints()
            SetFeedbackLabelToShowEvaluationStatusIfNecessary()
        End If
    End Sub

    ''' <summary>
    ''' Counts a use only while unlicensed with uses remaining. For example, a stored 3 becomes 4,
    ''' which is written back and logged as "4 of 10". Licensed use never writes to the registry.
    ''' </summary>
    Private Shared Sub LogEvaluationPrints()
        If Not oLicence.Licenced And oLicence.PrintingAllowed Then
            Dim intEvalsUsed As Integer = RegManager.IntFromRegValue(RegManager.RegKeyEvalsUsed)
            intEvalsUsed += 1
            RegManager.Write(RegManager.RegKeyEvalsUsed, intEvalsUsed.ToString)
            Log.Record("Evaluation: " & intEvalsUsed.ToString() & " of 10 evluation print/output used")
        End If
    End Sub

    Private Function CreateCustomisedDocument(sender As Object) As String
        SetOptionsFromControls(sender)
    End Function

#End Region

    ''' <summary>
    ''' Loads PfTOptions and pushes them into the controls. Setting Checked to a different value
    ''' raises the handlers above, which write the same value back into PfTOptions. The intro
    ''' handler stays inert until blnFormLoaded is set.
    ''' </summary>
    Private Sub SetControlsToReflectPfTOptions()
        ' The registry is read first, so the once-per-session defaults apply on top of the stored
        ' values before any control reads them.
        PfTOptions.ReadFromRegistry()
        PfTOptions.SetProcessOptionsToDefaultFirstTimePerSession()

        ' tab Content
        chkPrintCoverPage.Checked = PfTOptions.IncludeCoverPageInOutput()
        chkIncludeAttachmentsInDocument.Checked = PfTOptions.IncludeAttachmentsInDocument()
        chkHyperlinks.Checked = PfTOptions.AddHyperlinks
        chkNewPage.Checked = PfTOptions.UsePagebreaks
        chkPageNumbering.Checked = PfTOptions.ShowPageNumbering
        chkShowPageHeadingForEachMessage.Checked = PfTOptions.ShowPageHeaderForEachPage

        ' tab Format
        txtHeaderWord.Text = PfTOptions.HeaderWord()

        ' Five stored header options map to display strings. The header combo itself is filled
        ' with only three of them further down.
        Select Case PfTOptions.SelectedHeaderFormat
            Case PfTOptions.FileNameOption.SenderNameStandardShortDate
                cmbHeaderFormat.Text = PfTOptions.FileNameFormatSenderNameDDMMYYYY

            Case PfTOptions.FileNameOption.StandardShortDateSenderName
                cmbHeaderFormat.Text = PfTOptions.FileNameFormatDDMMYYYYSenderName

            Case PfTOptions.FileNameOption.StandardShortDateSenderNameToName
                cmbHeaderFormat.Text = PfTOptions.FileNameFormatDDMMYYYYSenderNameToName

            Case PfTOptions.FileNameOption.SortableDateSenderName
                cmbHeaderFormat.Text = PfTOptions.FileNameFormatYYYYMMDDSenderName

            Case PfTOptions.FileNameOption.SortableDateSenderNameToName
                cmbHeaderFormat.Text = PfTOptions.FileNameFormatYYYYMMDDSenderNameToName
        End Select

        chkKeepFormOpen.Checked = PfTOptions.KeepFormOpen
        chkPrintAttachments.Checked = PfTOptions.PrintAttachments
        chkPrintMessages.Checked = PfTOptions.IncludeMessagesInOutput()
        chkRemoveDivs.Checked = PfTOptions.RemoveDivs


        ' tab Output
        chkShowPageSetup.Checked = PfTOptions.ShowPageSetupDialog
        chkShowPrintDialog.Checked = PfTOptions.ShowPrintDialog
        chkCSV.Checked = PfTOptions.CreateCSVList
        cmboCSV.Text = PfTOptions.SelectedCSVFilter

        ' When neither organisation value is stored, neither radio is set here and the CSV
        ' controls keep their current visibility.
        If PfTOptions.SelectedFileOrganisation = PfTOptions.FileOrganisation.AllSelectedMessageInSingleFile Then
            optSingleDocument.Checked = True
            chkCSV.Visible = False
            cmboCSV.Visible = False
        ElseIf PfTOptions.SelectedFileOrganisation = PfTOptions.FileOrganisation.EachSelectedMessageInSeparateFile Then
            optMultipleDocuments.Checked = True
            chkCSV.Visible = True

            If PfTOptions.CreateCSVList() Then
                cmboCSV.Visible = True
            Else
                cmboCSV.Visible = False
            End If

            ' Inside this branch optMultipleDocuments has just been checked, so both controls
            ' become visible.
            lblFileNameFormat.Visible = optMultipleDocuments.Checked
            cmboFileNameFormat.Visible = optMultipleDocuments.Checked
        End If

        Dim strCoverTableFontSize As String = PfTOptions.CoverTableFontSize
        ' An empty stored font size is shown as "Auto", the same text the size combo stores back.
        If String.IsNullOrEmpty(strCoverTableFontSize) Then
            cmbCoverTableFontSize.Text = "Auto"
        Else
            cmbCoverTableFontSize.Text = strCoverTableFontSize
        End If
        SetTextForBookmarkFormatComboBox()

        PopulateBookmarkFormatComboBox()

        PopulateFileNameFormatComboBox()

        PopulateHeaderformatComboBox()
        SetTextForFileNameFormatComboBox()
    End Sub

    ''' <summary>
    ''' Only the two listed bookmark options change the combo text. Any other value leaves it as it
    ''' was.
    ''' </summary>
    Private Sub SetTextForBookmarkFormatComboBox()
        Select Case PfTOptions.SelectedBookmarkOption
            Case PfTOptions.BookMarkOption.DDMMYYYYSenderName
                cmbBookmarkFormat.Text = PfTOptions.FileNameFormatDDMMYYYYSenderName
            Case PfTOptions.BookMarkOption.SenderNameDDMMYYYY
                cmbBookmarkFormat.Text = PfTOptions.FileNameFormatSenderNameDDMMYYYY
        End Select
    End Sub

    ''' <summary>
    ''' Maps each of the five file-name options to its display string, matching the header mapping
    ''' above.
    ''' </summary>
    Private Sub SetTextForFileNameFormatComboBox()
        Select Case PfTOptions.SelectedFileNameFormatOption
            Case PfTOptions.FileNameOption.SenderNameStandardShortDate
                cmboFileNameFormat.Text = PfTOptions.FileNameFormatSenderNameDDMMYYYY
            Case PfTOptions.FileNameOption.StandardShortDateSenderName
                cmboFileNameFormat.Text = PfTOptions.FileNameFormatDDMMYYYYSenderName
            Case PfTOptions.FileNameOption.StandardShortDateSenderNameToName
                cmboFileNameFormat.Text = PfTOptions.FileNameFormatDDMMYYYYSenderNameToName
            Case PfTOptions.FileNameOption.SortableDateSenderName
                cmboFileNameFormat.Text = PfTOptions.FileNameFormatYYYYMMDDSenderName
            Case PfTOptions.FileNameOption.SortableDateSenderNameToName
                cmboFileNameFormat.Text = PfTOptions.FileNameFormatYYYYMMDDSenderNameToName
        End Select
    End Sub

    ''' <summary>
    ''' Lists the same three formats that CreateHeaderExample can render. The two formats with
    ''' recipient names are not offered here.
    ''' </summary>
    Private Sub PopulateHeaderformatComboBox()
        cmbHeaderFormat.Items.Clear()
        cmbHeaderFormat.Items.Add(PfTOptions.FileNameFormatSenderNameDDMMYYYY)
        cmbHeaderFormat.Items.Add(PfTOptions.FileNameFormatDDMMYYYYSenderName)
        cmbHeaderFormat.Items.Add(PfTOptions.FileNameFormatYYYYMMDDSenderName)

    End Sub

End Class
