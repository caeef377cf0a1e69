Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmP4TMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents chkShowPageHeadingForEachMessage As System.Windows.Forms.CheckBox
    Friend WithEvents chkPageNumbering As System.Windows.Forms.CheckBox
    Friend WithEvents chkHyperlinks As System.Windows.Forms.CheckBox
    Friend WithEvents chkNewPage As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrintMessages As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrintCoverPage As System.Windows.Forms.CheckBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents grpNavigation As System.Windows.Forms.GroupBox
    Friend WithEvents panSpacer As System.Windows.Forms.Panel
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents chkMessageNumber As System.Windows.Forms.CheckBox
    Friend WithEvents txtHeaderWord As System.Windows.Forms.TextBox
    Friend WithEvents cmbHeaderFormat As System.Windows.Forms.ComboBox
    Friend WithEvents chkHeaderWord As System.Windows.Forms.CheckBox
    Friend WithEvents lblHeaderExample As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents chkBookmarks As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' A second WebBrowser, separate from WebBrowserForPreview. Each control keeps its own loaded document,
    ''' so loading one leaves the other unchanged.
    ''' </summary>
    Friend WithEvents WebBrowserForPrinting As System.Windows.Forms.WebBrowser
    Friend WithEvents chkTabsOnLeft As System.Windows.Forms.CheckBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents chkRemoveDivs As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' A DataView filters and sorts the rows of its table without copying them, so edits to the
    ''' table show through it. It stays Nothing until assigned.
    ''' </summary>
    Private dvMessages As System.Data.DataView

    ''' <summary>
    ''' List of senders whose message should be loaded and printed
    ''' </summary>
    ''' <remarks></remarks>
    Private _sendersList As ArrayList

#Region "Constants"
    Private Const _DefaultTitle As String = "Record of an email chain"
    ''' <summary>
    ''' Built from literals joined with &amp; across line continuations, so the whole text is still
    ''' a compile-time constant.
    ''' </summary>
    Private Const _DefaultIntroduction As String = "This report presents the messages contained within one or more emails. Each email may contain earlier messages " & _
       "that were appended to it in the process of replies going back and forth.  The original email that began the chain is printed first followed by all " & _
       "the subsequent messages in date order."

    ''' <summary>
    ''' The ampersand marks the next letter as the access key, so this text shows as "Select All"
    ''' with Alt+A as its shortcut. A literal ampersand in the text would have to be doubled.
    ''' </summary>
    Private Const SelectAll As String = "Select &All"
    ''' <summary>
    ''' Uses the same &amp;A access key as SelectAll, so Alt+A keeps working whichever of the two
    ''' texts a control shows.
    ''' </summary>
    Private Const DeSelectAll As String = "De-select &All"
    ''' <summary>
    ''' The attachments pair shares its own access key, &amp;t (Alt+T), separate from the Alt+A pair
    ''' above.
    ''' </summary>
    Private Const SelectAllAttachments As String = "Select all a&ttachments"
    Private Const DeSelectAllAttachments As String = "De-select all a&ttachments"
#End Region

    'set true when form is loaded
    Private blnFormLoaded As Boolean
    ''' <summary>
    ''' Like the other flags here, a Boolean field starts as False, so each one reads False until
    ''' code sets it.
    ''' </summary>
    Private blnRejected As Boolean
    Private blnSelectionHasBeenChanged As Boolean
    Private blnDocumentCompletedFired As Boolean

    ''' <summary>
    ''' The target device in an Print_Documents context. The target device is always gbtFile in a Send_Documents context.
    ''' </summary>
    ''' <remarks></remarks>
    Private displayTarget As TargetType

#Region "Send Feedback"
    ''' <summary>
    ''' Starts as False until set, like the flags above.
    ''' </summary>
    Private _SendFeedback As Boolean

    ''' <summary>
    ''' Declared as String rather than Boolean, so it holds Nothing until assigned and after that
    ''' whatever text is stored in it.
    ''' </summary>
    Private isLicenced As String

#End Region

End Class
