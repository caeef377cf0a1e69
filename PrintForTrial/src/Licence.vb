''' <summary>
''' The add-in's licence and what registers it. The form reads these names unqualified.
''' </summary>
Public Module LicenceModule

    ''' <summary>
    ''' Created by AddinModule.OnStartup.
    ''' </summary>
    Public oLicence As Licence

    Public Enum EmailPurpose
        RequestLicence
    End Enum

    ''' <summary>
    ''' Prepares an email to the support address in Outlook and shows it for the user to send.
    ''' </summary>
    Public Sub SendEmail(purpose As EmailPurpose, attachLog As Boolean)
        Dim mail As Microsoft.Office.Interop.Outlook.MailItem = GetNewMailItem()
        mail.To = Info.SupportEmailAddress
        mail.Subject = Info.ProductName & " licence request"
        mail.Body = "Please send me a licence for " & Info.ProductNameAndVersion & "." & vbCrLf & vbCrLf &
                    "My email address: " & Info.UsersSMTPAddress & vbCrLf
        If attachLog Then
            Log.WriteToFile()
            mail.Attachments.Add(Log.FilePath)
        End If
        mail.Display()
    End Sub

    ''' <summary>
    ''' A licence answer may come without the company name; asking the service again fetches it.
    ''' </summary>
    Public Sub GetCompanyNameFromWeb()
        If oLicence.Licenced AndAlso String.IsNullOrEmpty(oLicence.CompanyName) Then oLicence.Register()
    End Sub

End Module

''' <summary>
''' Licenced comes only from the licence service's answer: it is False at every start and nothing
''' stores it. The service's address is the LicenceServiceUrl setting, which has no built-in value.
''' </summary>
Public Class Licence

    Private request As Net.HttpWebRequest
    Private cancelled As Boolean

    Public ReadOnly Property Licenced As Boolean
    Public ReadOnly Property CompanyName As String
    Public ReadOnly Property ProblemCallingWebService As Boolean

    Public ReadOnly Property LicenceMessage As String
        Get
            If Licenced Then
                Return Info.ProductName & " is licensed to " & Info.UsersSMTPAddress &
                    If(String.IsNullOrEmpty(CompanyName), "", " of " & CompanyName) & "."
            End If
            Return Info.ProductName & " is not registered and runs in evaluation mode."
        End Get
    End Property

    ''' <summary>
    ''' Unlicensed users may output ten times.
    ''' </summary>
    Public ReadOnly Property PrintingAllowed As Boolean
        Get
            Return Licenced OrElse RegManager.IntFromRegValue(RegManager.RegKeyEvalsUsed) < 10
        End Get
    End Property

    ''' <summary>
    ''' Posts the user's address to the service's /register. The answer's first line "Licenced"
    ''' licenses this run, its second line is the company name; any other answer is a refusal.
    ''' </summary>
    Public Sub Register()
        cancelled = False
        _ProblemCallingWebService = False
        Dim serviceUrl As String = RegManager.Read("LicenceServiceUrl")
        If String.IsNullOrEmpty(serviceUrl) Then
            _ProblemCallingWebService = True
            Return
        End If
        Try
            request = CType(Net.WebRequest.Create(serviceUrl.TrimEnd("/"c) & "/register"), Net.HttpWebRequest)
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Dim body As Byte() = Text.Encoding.UTF8.GetBytes("email=" & Uri.EscapeDataString(Info.UsersSMTPAddress))
            Using stream As IO.Stream = request.GetRequestStream()
                stream.Write(body, 0, body.Length)
            End Using
            Dim lines As String()
            Using response As Net.WebResponse = request.GetResponse(), reader As New IO.StreamReader(response.GetResponseStream())
                lines = reader.ReadToEnd().Split({vbCrLf, vbLf}, StringSplitOptions.None)
            End Using
            If cancelled Then Return
            _Licenced = lines(0).Trim() = "Licenced"
            _CompanyName = If(Licenced AndAlso lines.Length > 1, lines(1).Trim(), "")
            Log.Record("Licence service answered: " & lines(0))
            ErrorHandler.LicenceMessage = LicenceMessage
        Catch ex As Exception When Not cancelled
            _ProblemCallingWebService = True
            Log.Record("Licence service not reached: " & ex.Message)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Stops a Register call still waiting for the service; its answer is then ignored.
    ''' </summary>
    Public Sub CancelWebServiceCall()
        cancelled = True
        If request IsNot Nothing Then request.Abort()
    End Sub

End Class

''' <summary>
''' Shown while Register runs: it starts the call when shown and closes when the call ends.
''' Cancel closes it at once with Tag "Cancel".
''' </summary>
Public Class frmWebService
    Inherits Form

    Private WithEvents btnCancel As New Button With {.Text = "Cancel", .Location = New Point(140, 62), .Size = New Size(80, 26)}
    Private WithEvents worker As New ComponentModel.BackgroundWorker

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        ControlBox = False
        ClientSize = New Size(360, 100)
        Controls.Add(New Label With {.Text = "Registering " & Info.UsersSMTPAddress & " with the licence service ...", .Location = New Point(12, 12), .Size = New Size(336, 40)})
        Controls.Add(btnCancel)
    End Sub

    Private Sub frmWebService_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        worker.RunWorkerAsync()
    End Sub

    Private Sub worker_DoWork(sender As Object, e As ComponentModel.DoWorkEventArgs) Handles worker.DoWork
        oLicence.Register()
    End Sub

    Private Sub worker_RunWorkerCompleted(sender As Object, e As ComponentModel.RunWorkerCompletedEventArgs) Handles worker.RunWorkerCompleted
        If Visible Then Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Tag = "Cancel"
        Close()
    End Sub

End Class
