Partial Class frmP4TMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Correspondence As CyviTia.AddinUtils.DataSets.Correspondence

    Friend WithEvents ImageList32 As System.Windows.Forms.ImageList
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabLoad As System.Windows.Forms.TabPage
    Friend WithEvents tabSenders As System.Windows.Forms.TabPage
    Friend WithEvents tabMessagesGrid As System.Windows.Forms.TabPage
    Friend WithEvents tabCoverPage As System.Windows.Forms.TabPage
    Friend WithEvents tabPreview As System.Windows.Forms.TabPage
    Friend WithEvents btnCancel As System.Windows.Forms.Button

#Region "Cover Page Tab"

    Friend WithEvents lblLoadIntro As System.Windows.Forms.Label

    Friend WithEvents grpCorrespondenceOverview As System.Windows.Forms.GroupBox
    Friend WithEvents lblSummary5a As System.Windows.Forms.Label
    Friend WithEvents lblSummary5 As System.Windows.Forms.Label
    Friend WithEvents lblSummary4 As System.Windows.Forms.Label
    Friend WithEvents lblSummary3 As System.Windows.Forms.Label
    Friend WithEvents lblSummary2 As System.Windows.Forms.Label
    Friend WithEvents lblSummary1 As System.Windows.Forms.Label
    Friend WithEvents lblSummary4a As System.Windows.Forms.Label
    Friend WithEvents lblSummary3a As System.Windows.Forms.Label
    Friend WithEvents lblSummary2a As System.Windows.Forms.Label
    Friend WithEvents lblSummary1a As System.Windows.Forms.Label

    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents sendersFlowLayoutPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents lblSelectSenders As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents lblSelectMessagesGrid As System.Windows.Forms.Label
    Friend WithEvents chkShowOnlySelected As System.Windows.Forms.CheckBox
    Friend WithEvents Label23 As System.Windows.Forms.Label

    Friend WithEvents grpIntroduction As System.Windows.Forms.GroupBox
    Friend WithEvents IntroTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents optUseDefaultIntroduction As System.Windows.Forms.RadioButton
    Friend WithEvents txtUserDefinedIntro As System.Windows.Forms.TextBox
    Friend WithEvents optUseUserDefinedIntroduction As System.Windows.Forms.RadioButton
    Friend WithEvents lblDefaultIntro As System.Windows.Forms.Label

    Friend WithEvents grpTitle As System.Windows.Forms.GroupBox
    Friend WithEvents TitleTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents optUseEmailSubjectAsTitle As System.Windows.Forms.RadioButton
    Friend WithEvents optUseDefaultTitle As System.Windows.Forms.RadioButton
    Friend WithEvents txtUserDefinedTitle As System.Windows.Forms.TextBox
    Friend WithEvents lblDefaultTitle As System.Windows.Forms.Label
    Friend WithEvents optUserDefinedTitle As System.Windows.Forms.RadioButton
    Friend WithEvents lblEmailSubject As System.Windows.Forms.Label

    Friend WithEvents panShowCompanyName As System.Windows.Forms.Panel
    Friend WithEvents txtCompanyName As System.Windows.Forms.TextBox
    Friend WithEvents chkShowCompanyName As System.Windows.Forms.CheckBox
    Friend WithEvents lblHeadings As System.Windows.Forms.Label

    Friend WithEvents Label25 As System.Windows.Forms.Label

#End Region

#Region "Preview Tab"

    Friend WithEvents WebBrowserForPreview As System.Windows.Forms.WebBrowser
    Friend WithEvents lblPreview As System.Windows.Forms.Label

#End Region
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents CorrespondenceDataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents panSpacer2 As System.Windows.Forms.Panel
    Friend WithEvents panSpacer1 As System.Windows.Forms.Panel
    Friend WithEvents tabMessagesTabs As System.Windows.Forms.TabPage
    Friend WithEvents messagesTabControl As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents btnDeSelectAll As System.Windows.Forms.Button
    Friend WithEvents lblSelectMessages As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
End Class
