Namespace Global.AddIn

    ''' <summary>
    ''' The add-in's start: Outlook's host calls OnStartup once, a ribbon command's handler on each
    ''' click, and OnShutdown when Outlook closes.
    ''' </summary>
    Public Class AddinModule

        ''' <summary>
        ''' My.Application.Info describes the entry assembly when a managed program hosts the add-in,
        ''' so the add-in's own assembly is named here.
        ''' </summary>
        Public Sub OnStartup(application As Microsoft.Office.Interop.Outlook.Application)
            AddinUtils.Init(application, New ApplicationServices.AssemblyInfo(GetType(AddinModule).Assembly))
            PrintForTrial.oLicence = New PrintForTrial.Licence()
            ErrorHandler.LicenceMessage = PrintForTrial.oLicence.LicenceMessage
        End Sub

        ''' <summary>
        ''' Opens the main form, which loads the emails selected in the explorer, or the one open
        ''' in an inspector, once it is shown.
        ''' </summary>
        Public Function OnPrintForTrialClick() As PrintForTrial.frmP4TMain
            Dim frm As New PrintForTrial.frmP4TMain()
            frm.Licenced = PrintForTrial.oLicence.Licenced
            frm.Show()
            Return frm
        End Function

        ''' <summary>
        ''' Shows the search assistant as the dialog it is: the command returns once it is done.
        ''' </summary>
        Public Sub OnSearchAssistantClick()
            Using frm As New frmPfTFinder()
                frm.ShowDialog()
            End Using
        End Sub

        Public Sub OnShutdown()
            Log.WriteToFile()
        End Sub

    End Class

End Namespace
