' Copies the state of the form's controls into the shared PfTOptions settings and handles the
' form's closing. SetOptionsFromControls is the hub: it reads check boxes and text boxes directly
' and calls the Set... helpers, some of which also write the title or intro choice into PfTOptions
' as a side effect. The output type must be stored before the licence check runs, because that
' check reads it back. On closing, the settings are gathered once more with no sender and written
' to the registry, and the printer and Internet Explorer header and footer settings are reset
' before the log is written to file.
Imports CyviTia.AddinUtils

Partial Public Class frmP4TMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the file name combo with the five format strings, in this order. SetFileNameFormat
    ''' matches the selected text against these same strings, so the two lists must stay in step.
    ''' </summary>
    Private Sub PopulateFileNameFormatComboBox()
        cmboFileNameFormat.Items.Clear()
        cmboFileNameFormat.Items.Add(PfTOptions.FileNameFormatSenderNameDDMMYYYY)
        cmboFileNameFormat.Items.Add(PfTOptions.FileNameFormatDDMMYYYYSenderName)
        cmboFileNameFormat.Items.Add(PfTOptions.FileNameFormatDDMMYYYYSenderNameToName)
        cmboFileNameFormat.Items.Add(PfTOptions.FileNameFormatYYYYMMDDSenderName)
        cmboFileNameFormat.Items.Add(PfTOptions.FileNameFormatYYYYMMDDSenderNameToName)
    End Sub

    ''' <summary>
    ''' The bookmark combo offers only two of the file name format strings. SetBookMarkFormatOption
    ''' maps this pair to its own enum.
    ''' </summary>
    Private Sub PopulateBookmarkFormatComboBox()
        cmbBookmarkFormat.Items.Clear()
        cmbBookmarkFormat.Items.Add(PfTOptions.FileNameFormatDDMMYYYYSenderName)
        cmbBookmarkFormat.Items.Add(PfTOptions.FileNameFormatSenderNameDDMMYYYY)
    End Sub

    ''' <summary>
    ''' Builds the full option set from the controls. A button sender picks the output type, and
    ''' Nothing means Preview. Ends by logging the options.
    ''' </summary>
    Private Sub SetOptionsFromControls(ByVal sender As Object)
        PfTOptions.AddHyperlinks = chkHyperlinks.Checked
        PfTOptions.CompanyName = txtCompanyName.Text
        PfTOptions.CoverTableFontSize = cmbCoverTableFontSize.Text
        PfTOptions.HeaderWord = txtHeaderWord.Text
        PfTOptions.PrintAttachments = chkPrintAttachments.Checked
        PfTOptions.IncludeAttachmentsInDocument = chkIncludeAttachmentsInDocument.Checked
        PfTOptions.IncludeCoverPageInOutput = chkPrintCoverPage.Checked
        PfTOptions.IncludeMessagesInOutput = chkPrintMessages.Checked
        PfTOptions.RemoveDivs = chkRemoveDivs.Checked
        PfTOptions.SelectedFileOrganisation = SetFileOrganisation()
        PfTOptions.SelectedHeaderFormat = SetHeaderFormatOption()
        If optUseDefaultIntroduction.Checked Then PfTOptions.SelectedIntroOption = PfTOptions.IntroOption.Default
        ' Also sets SelectedIntroOption to Default or UserDefined. If neither option button is
        ' checked, the intro text becomes empty and the previous option is kept.
        PfTOptions.SelectedIntroText = SetIntroduction()
        PfTOptions.SelectedOutputType = SetOutputType(sender)
        ' The printer comes from the current Windows default, not from any control on this form.
        PfTOptions.SelectedPrinterName = Printer.CurrentWindowsDefaultPrinterName
        ' Like SetIntroduction, this also records SelectedTitleOption.
        PfTOptions.SelectedTitleText = SetTitle()
        PfTOptions.SelectedBookmarkOption = SetBookMarkFormatOption()
        PfTOptions.SelectedFileNameFormatOption = SetFileNameFormat()
        PfTOptions.SetOutputAllowedByLicenceAndOutputType = SetPrintingAllowedByLicence()
        PfTOptions.ShowCompanyName = chkShowCompanyName.Checked
        PfTOptions.ShowHeaderNumber = chkMessageNumber.Checked
        PfTOptions.ShowHeaderWord = chkHeaderWord.Checked
        PfTOptions.ShowPageSetupDialog = chkShowPageSetup.Checked
        PfTOptions.ShowPageHeaderForEachPage = chkShowPageHeadingForEachMessage.Checked
        PfTOptions.ShowPageNumbering = chkPageNumbering.Checked
        PfTOptions.ShowPrintDialog = chkShowPrintDialog.Checked
        PfTOptions.UsePagebreaks = chkNewPage.Checked
        PfTOptions.UserDefinedTitle = txtUserDefinedTitle.Text
        PfTOptions.UserDefinedIntro = txtUserDefinedIntro.Text
        PfTOptions.UseEmailSubjectAsTitle = optUseEmailSubjectAsTitle.Checked
        PfTOptions.UseUserDefinedIntro = optUseUserDefinedIntroduction.Checked
        PfTOptions.UseUserDefinedTitle = optUserDefinedTitle.Checked

        PfTOptions.LogOutputOptions()
    End Sub

    ''' <summary>
    ''' Only an unlicensed run with a real output type can get None. Both a preview (no button) and a
    ''' licensed copy give Unlimited.
    ''' </summary>
    Private Function SetPrintingAllowedByLicence() As PfTOptions.OutputAllowed

        If PfTOptions.SelectedOutputType = PfTOptions.OutputType.Preview Then
            Return PfTOptions.OutputAllowed.Unlimited
        Else
            If oLicence.Licenced = True Then
                Return PfTOptions.OutputAllowed.Unlimited
            Else
                If oLicence.PrintingAllowed = True Then
                    Return PfTOptions.OutputAllowed.Limited
                Else
                    Return PfTOptions.OutputAllowed.None
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' When neither option button is checked, the stored organisation is returned unchanged, so the
    ''' setting survives an undecided form.
    ''' </summary>
    Private Function SetFileOrganisation() As PfTOptions.FileOrganisation

        If optSingleDocument.Checked Then
            Return PfTOptions.FileOrganisation.AllSelectedMessageInSingleFile
        ElseIf optMultipleDocuments.Checked Then
            Return PfTOptions.FileOrganisation.EachSelectedMessageInSeparateFile
        Else
            Return PfTOptions.SelectedFileOrganisation
        End If

    End Function

    Private Function SetIntroduction() As String

        If optUseDefaultIntroduction.Checked Then
            PfTOptions.SelectedIntroOption = PfTOptions.IntroOption.Default
            Return lblDefaultIntro.Text
        ElseIf optUseUserDefinedIntroduction.Checked Then
            PfTOptions.SelectedIntroOption = PfTOptions.IntroOption.UserDefined
            Return Me.txtUserDefinedIntro.Text
        Else
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' Buttons are matched by their Name, so renaming a button in the designer still works. Any
    ''' other sender gives Preview.
    ''' </summary>
    Private Function SetOutputType(ByVal sender As Object) As PfTOptions.OutputType

        If sender Is Nothing Then
            Return (PfTOptions.OutputType.Preview)
        End If

        ' A sender that is not Nothing and is not a Button makes this cast throw, so only buttons
        ' or Nothing should be passed in.
        Select Case CType(sender, Button).Name

            Case btnHTML.Name
                Return (PfTOptions.OutputType.HTML)

            Case btnPDF.Name
                Return (PfTOptions.OutputType.PDF)

            Case btnWord.Name
                Return (PfTOptions.OutputType.Word)

            Case btnPrint.Name
                Return (PfTOptions.OutputType.Print)

            Case Else
                Return (PfTOptions.OutputType.Preview)
        End Select

    End Function

    Private Function SetTitle() As String

        If optUseDefaultTitle.Checked Then

            PfTOptions.SelectedTitleOption = PfTOptions.TitleOption.Default
            Return lblDefaultTitle.Text

        ElseIf optUseEmailSubjectAsTitle.Checked Then

            PfTOptions.SelectedTitleOption = PfTOptions.TitleOption.SubjectOfEmail
            Return lblEmailSubject.Text

        ElseIf optUserDefinedTitle.Checked Then

            PfTOptions.SelectedTitleOption = PfTOptions.TitleOption.UserDefined
            Return Me.txtUserDefinedTitle.Text

        Else
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' Any text other than the two listed strings, including an empty combo, falls back to
    ''' SenderNameDDMMYYYY, the same as an explicit choice of that format.
    ''' </summary>
    Private Function SetBookMarkFormatOption() As PfTOptions.BookMarkOption

        Select Case cmbBookmarkFormat.Text
            Case PfTOptions.FileNameFormatDDMMYYYYSenderName
                Return PfTOptions.BookMarkOption.DDMMYYYYSenderName
            Case PfTOptions.FileNameFormatSenderNameDDMMYYYY
                Return PfTOptions.BookMarkOption.SenderNameDDMMYYYY
            Case Else
                Return PfTOptions.BookMarkOption.SenderNameDDMMYYYY
        End Select

    End Function

    ''' <summary>
    ''' Reads the header combo but uses the file name strings and the FileNameOption enum, so header
    ''' and file name choices share one vocabulary.
    ''' </summary>
    Private Function SetHeaderFormatOption() As PfTOptions.FileNameOption

        Select Case cmbHeaderFormat.Text
            Case PfTOptions.FileNameFormatSenderNameDDMMYYYY
                Return PfTOptions.FileNameOption.SenderNameStandardShortDate
            Case PfTOptions.FileNameFormatDDMMYYYYSenderName
                Return PfTOptions.FileNameOption.StandardShortDateSenderName
            Case PfTOptions.FileNameFormatDDMMYYYYSenderNameToName
                Return PfTOptions.FileNameOption.StandardShortDateSenderNameToName
            Case PfTOptions.FileNameFormatYYYYMMDDSenderName
                Return PfTOptions.FileNameOption.SortableDateSenderName
            Case Else
                ' Unmatched text is overwritten as well as mapped. For example, an empty combo is
                ' set to the YYYYMMDD sender/to-name string, and SortableDateSenderNameToName is
                ' returned, so the control shows the value actually used.
                cmbHeaderFormat.Text = PfTOptions.FileNameFormatYYYYMMDDSenderNameToName
                Return PfTOptions.FileNameOption.SortableDateSenderNameToName
        End Select

    End Function

    ''' <summary>
    ''' Unlike the header version, this has no Case Else. Text that matches none of the five strings
    ''' leaves the function returning the enum's default (zero) value, and the combo is left as it
    ''' is.
    ''' </summary>
    Private Function SetFileNameFormat() As PfTOptions.FileNameOption

        Select Case cmboFileNameFormat.Text
            Case PfTOptions.FileNameFormatSenderNameDDMMYYYY
                Return PfTOptions.FileNameOption.SenderNameStandardShortDate
            Case PfTOptions.FileNameFormatDDMMYYYYSenderName
                Return PfTOptions.FileNameOption.StandardShortDateSenderName
            Case PfTOptions.FileNameFormatDDMMYYYYSenderNameToName
                Return PfTOptions.FileNameOption.StandardShortDateSenderNameToName
            Case PfTOptions.FileNameFormatYYYYMMDDSenderName
                Return PfTOptions.FileNameOption.SortableDateSenderName
            Case PfTOptions.FileNameFormatYYYYMMDDSenderNameToName
                Return PfTOptions.FileNameOption.SortableDateSenderNameToName
        End Select

    End Function

    ''' <summary>
    ''' Closes the form only after a real output (not Preview), when the keep-open box is unchecked
    ''' and blnRejected is False. A preview therefore always leaves the form open.
    ''' </summary>
    Private Sub CloseFormIfAllowed()
        If PfTOptions.SelectedOutputType <> PfTOptions.OutputType.Preview _
                AndAlso chkKeepFormOpen.Checked = False _
                AndAlso blnRejected = False Then
            Me.Close()
        End If
    End Sub

    Private Sub frmP4TMain_FormClosing(ByVal sender As System.Object, _
    ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only a print job asks for confirmation, because the printer and Internet Explorer
        ' settings reset below are still needed while the job spools.
        If PfTOptions.SelectedOutputType = PfTOptions.OutputType.Print Then
            Dim mb As New System.Text.StringBuilder
            mb.AppendLine("Please do not close this window until your print job has completed.")
            mb.AppendLine()
            mb.Append("This is because PJ1 changes some computer settings in order to print correctly ")
            mb.AppendLine("and changes them back when this window closes.")
            mb.AppendLine()
            mb.Append("If this window is closed too soon the changes made could be reset before the print job has started.")
            mb.AppendLine("The result could be that your choice of printer and footers may not be as you intended.")
            If MessageBox.Show(mb.ToString, "Print for Trial: Are you sure?", _
                                           MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.Cancel Then
                ' Cancelling stops the close before anything is saved or reset, so the temporary
                ' printer and footer settings stay in place.
                e.Cancel = True
                Exit Sub
            End If
        End If

        ' Passing Nothing records the output type as Preview, so the licence result stored on closing
        ' is Unlimited whatever the licence state.
        SetOptionsFromControls(Nothing)
        ' Writes the options gathered just above. Restoring the printer and footers happens only
        ' after the settings have been saved.
        PfTOptions.WriteToRegistry()
        Printer.ResetPrinterToPreviousWindowsDefault()
        InternetExplorerUtils.resetInternetExplorerHeaderAndFooter()

        FormUtils.SaveSizeAndPosition(Me)

        ' Logging comes last, so the closing record is included in the file that is written.
        Log.BlankLine()
        Log.Record("***** Form closing *****")
        Log.WriteToFile()
    End Sub

    Private Sub chkTabsOnLeft_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles chkTabsOnLeft.CheckedChanged
        ' Left-aligned tabs use fixed-size, owner-drawn items, so every tab gets the same 70 by
        ' 250 size and the form must paint the tab captions itself. Unchecking restores top
        ' alignment, normal drawing and normal sizing.
        If chkTabsOnLeft.Checked = True Then
            With Me.TabControl1
                .Alignment = TabAlignment.Left
                .DrawMode() = TabDrawMode.OwnerDrawFixed
                .ItemSize = New System.Drawing.Size(70, 250)
                .SizeMode = TabSizeMode.Fixed
            End With
        Else
            With Me.TabControl1
                .Alignment = TabAlignment.Top
                .DrawMode() = TabDrawMode.Normal
                .ItemSize = New System.Drawing.Size(130, 50)
                .SizeMode = TabSizeMode.Normal
            End With
        End If
    End Sub

    Enum TargetType
        Explorer
        Inspector
    End Enum

End Class
