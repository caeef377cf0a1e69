Partial Class frmP4TMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmP4TMain))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ImageList32 = New System.Windows.Forms.ImageList(Me.components)
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tabLoad = New System.Windows.Forms.TabPage()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblLoadingFeedback = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.grpCorrespondenceOverview = New System.Windows.Forms.GroupBox()
        Me.lblSummary5a = New System.Windows.Forms.Label()
        Me.lblSummary5 = New System.Windows.Forms.Label()
        Me.lblSummary4 = New System.Windows.Forms.Label()
        Me.lblSummary3 = New System.Windows.Forms.Label()
        Me.lblSummary2 = New System.Windows.Forms.Label()
        Me.lblSummary1 = New System.Windows.Forms.Label()
        Me.lblSummary4a = New System.Windows.Forms.Label()
        Me.lblSummary3a = New System.Windows.Forms.Label()
        Me.lblSummary2a = New System.Windows.Forms.Label()
        Me.lblSummary1a = New System.Windows.Forms.Label()
        Me.lblLoadIntro = New System.Windows.Forms.Label()
        Me.tabSenders = New System.Windows.Forms.TabPage()
        Me.sendersFlowLayoutPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.lblSelectSenders = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.tabMessagesTabs = New System.Windows.Forms.TabPage()
        Me.messagesTabControl = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.btnDeSelectAll = New System.Windows.Forms.Button()
        Me.lblSelectMessages = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tabMessagesGrid = New System.Windows.Forms.TabPage()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.CorrespondenceDataGridView = New System.Windows.Forms.DataGridView()
        Me.SelectedDataGridViewCheckBoxColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.AppendedDataGridViewCheckBoxColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Number = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FromDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ToDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SentOnDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SentOnAsTextDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SubjectDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PlainTextBodyDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.HTMLBodyDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AttachmentCountDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.HtmlBeforeBodyDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.HtmlAfterBodyDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.HtmlBookmarkDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SortingColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MessageIDDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CorrespondenceBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.Correspondence = New CyviTia.AddinUtils.DataSets.Correspondence()
        Me.Panel14 = New System.Windows.Forms.Panel()
        Me.btnAttachments = New System.Windows.Forms.Button()
        Me.btnAll = New System.Windows.Forms.Button()
        Me.chkAllowEditing = New System.Windows.Forms.CheckBox()
        Me.chkShowOnlySelected = New System.Windows.Forms.CheckBox()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.lblSelectMessagesGrid = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.tabLayout = New System.Windows.Forms.TabPage()
        Me.grpNavigation = New System.Windows.Forms.GroupBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.chkRemoveDivs = New System.Windows.Forms.CheckBox()
        Me.chkBookmarks = New System.Windows.Forms.CheckBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lblHeaderExample = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.chkHeaderWord = New System.Windows.Forms.CheckBox()
        Me.cmbHeaderFormat = New System.Windows.Forms.ComboBox()
        Me.chkMessageNumber = New System.Windows.Forms.CheckBox()
        Me.txtHeaderWord = New System.Windows.Forms.TextBox()
        Me.cmbBookmarkFormat = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.chkNewPage = New System.Windows.Forms.CheckBox()
        Me.chkPageNumbering = New System.Windows.Forms.CheckBox()
        Me.chkHyperlinks = New System.Windows.Forms.CheckBox()
        Me.chkShowPageHeadingForEachMessage = New System.Windows.Forms.CheckBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.panSpacer = New System.Windows.Forms.Panel()
        Me.grpContent = New System.Windows.Forms.GroupBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.chkPrintMessages = New System.Windows.Forms.CheckBox()
        Me.chkPrintCoverPage = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.tabCoverPage = New System.Windows.Forms.TabPage()
        Me.grpIntroduction = New System.Windows.Forms.GroupBox()
        Me.IntroTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.txtUserDefinedIntro = New System.Windows.Forms.TextBox()
        Me.optUseUserDefinedIntroduction = New System.Windows.Forms.RadioButton()
        Me.lblDefaultIntro = New System.Windows.Forms.Label()
        Me.optUseDefaultIntroduction = New System.Windows.Forms.RadioButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.grpMessageList = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbCoverTableFontSize = New System.Windows.Forms.ComboBox()
        Me.panSpacer2 = New System.Windows.Forms.Panel()
        Me.grpTitle = New System.Windows.Forms.GroupBox()
        Me.TitleTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.optUseEmailSubjectAsTitle = New System.Windows.Forms.RadioButton()
        Me.optUseDefaultTitle = New System.Windows.Forms.RadioButton()
        Me.txtUserDefinedTitle = New System.Windows.Forms.TextBox()
        Me.lblDefaultTitle = New System.Windows.Forms.Label()
        Me.optUserDefinedTitle = New System.Windows.Forms.RadioButton()
        Me.btnPasteEmailSubject = New System.Windows.Forms.Button()
        Me.lblEmailSubject = New System.Windows.Forms.Label()
        Me.panSpacer1 = New System.Windows.Forms.Panel()
        Me.panShowCompanyName = New System.Windows.Forms.Panel()
        Me.txtCompanyName = New System.Windows.Forms.TextBox()
        Me.chkShowCompanyName = New System.Windows.Forms.CheckBox()
        Me.lblHeadings = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.tabPreview = New System.Windows.Forms.TabPage()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.WebBrowserForPreview = New System.Windows.Forms.WebBrowser()
        Me.lblPreview = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.tabOutput = New System.Windows.Forms.TabPage()
        Me.lblOutputFeedback = New System.Windows.Forms.Label()
        Me.grpOutput = New System.Windows.Forms.GroupBox()
        Me.chkShowPageSetup = New System.Windows.Forms.CheckBox()
        Me.lblCurrentPrinter = New System.Windows.Forms.Label()
        Me.chkPrintAttachments = New System.Windows.Forms.CheckBox()
        Me.chkShowPrintDialog = New System.Windows.Forms.CheckBox()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.grpFileOrganisation = New System.Windows.Forms.GroupBox()
        Me.chkIncludeAttachmentsInDocument = New System.Windows.Forms.CheckBox()
        Me.cmboFileNameFormat = New System.Windows.Forms.ComboBox()
        Me.lblFileNameFormat = New System.Windows.Forms.Label()
        Me.cmboCSV = New System.Windows.Forms.ComboBox()
        Me.chkCSV = New System.Windows.Forms.CheckBox()
        Me.optMultipleDocuments = New System.Windows.Forms.RadioButton()
        Me.btnWord = New System.Windows.Forms.Button()
        Me.optSingleDocument = New System.Windows.Forms.RadioButton()
        Me.btnHTML = New System.Windows.Forms.Button()
        Me.btnPDF = New System.Windows.Forms.Button()
        Me.chkKeepFormOpen = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.WebBrowserForPrinting = New System.Windows.Forms.WebBrowser()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.btnCopy = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.chkTabsOnLeft = New System.Windows.Forms.CheckBox()
        Me.btnHelpsplitting = New System.Windows.Forms.Button()
        Me.btnRegister = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.tabLoad.SuspendLayout()
        Me.grpCorrespondenceOverview.SuspendLayout()
        Me.tabSenders.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.tabMessagesTabs.SuspendLayout()
        Me.messagesTabControl.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.tabMessagesGrid.SuspendLayout()
        Me.Panel9.SuspendLayout()
        CType(Me.CorrespondenceDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CorrespondenceBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Correspondence, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel14.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.tabLayout.SuspendLayout()
        Me.grpNavigation.SuspendLayout()
        Me.grpContent.SuspendLayout()
        Me.tabCoverPage.SuspendLayout()
        Me.grpIntroduction.SuspendLayout()
        Me.IntroTableLayoutPanel.SuspendLayout()
        Me.grpMessageList.SuspendLayout()
        Me.grpTitle.SuspendLayout()
        Me.TitleTableLayoutPanel.SuspendLayout()
        Me.panShowCompanyName.SuspendLayout()
        Me.tabPreview.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.tabOutput.SuspendLayout()
        Me.grpOutput.SuspendLayout()
        Me.grpFileOrganisation.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ImageList32
        '
        Me.ImageList32.ImageStream = CType(resources.GetObject("ImageList32.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList32.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList32.Images.SetKeyName(0, "Word32.jpg")
        Me.ImageList32.Images.SetKeyName(1, "Printer.png")
        Me.ImageList32.Images.SetKeyName(2, "3 envelopes.ico")
        Me.ImageList32.Images.SetKeyName(3, "3 heads.ico")
        Me.ImageList32.Images.SetKeyName(4, "security_icon.png")
        Me.ImageList32.Images.SetKeyName(5, "Speeding envelope.png")
        Me.ImageList32.Images.SetKeyName(6, "WriteHeadings.ico")
        Me.ImageList32.Images.SetKeyName(7, "versions.png")
        Me.ImageList32.Images.SetKeyName(8, "splitcon_firstlook_mail_write_48.png")
        Me.ImageList32.Images.SetKeyName(9, "HTML.jpg")
        Me.ImageList32.Images.SetKeyName(10, "pdfshell.bmp")
        Me.ImageList32.Images.SetKeyName(11, "LayoutOptions.png")
        '
        'TabControl1
        '
        Me.TabControl1.Alignment = System.Windows.Forms.TabAlignment.Left
        Me.TabControl1.Controls.Add(Me.tabLoad)
        Me.TabControl1.Controls.Add(Me.tabSenders)
        Me.TabControl1.Controls.Add(Me.tabMessagesTabs)
        Me.TabControl1.Controls.Add(Me.tabMessagesGrid)
        Me.TabControl1.Controls.Add(Me.tabLayout)
        Me.TabControl1.Controls.Add(Me.tabCoverPage)
        Me.TabControl1.Controls.Add(Me.tabPreview)
        Me.TabControl1.Controls.Add(Me.tabOutput)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.TabControl1.ImageList = Me.ImageList32
        Me.TabControl1.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.TabControl1.ItemSize = New System.Drawing.Size(70, 250)
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Multiline = True
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.ShowToolTips = True
        Me.TabControl1.Size = New System.Drawing.Size(1047, 565)
        Me.TabControl1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabControl1.TabIndex = 1
        '
        'tabLoad
        '
        Me.tabLoad.Controls.Add(Me.btnCancel)
        Me.tabLoad.Controls.Add(Me.lblLoadingFeedback)
        Me.tabLoad.Controls.Add(Me.Label3)
        Me.tabLoad.Controls.Add(Me.grpCorrespondenceOverview)
        Me.tabLoad.Controls.Add(Me.lblLoadIntro)
        Me.tabLoad.Controls.Add(Me.btnHelpsplitting)
        Me.tabLoad.Location = New System.Drawing.Point(254, 4)
        Me.tabLoad.Name = "tabLoad"
        Me.tabLoad.Padding = New System.Windows.Forms.Padding(10, 3, 10, 10)
        Me.tabLoad.Size = New System.Drawing.Size(789, 557)
        Me.tabLoad.TabIndex = 0
        Me.tabLoad.Text = "1. Load"
        Me.tabLoad.ToolTipText = "Show details of the emails loaded"
        Me.tabLoad.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(319, 368)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(94, 48)
        Me.btnCancel.TabIndex = 18
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblLoadingFeedback
        '
        Me.lblLoadingFeedback.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLoadingFeedback.BackColor = System.Drawing.Color.Coral
        Me.lblLoadingFeedback.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLoadingFeedback.Location = New System.Drawing.Point(16, 236)
        Me.lblLoadingFeedback.Name = "lblLoadingFeedback"
        Me.lblLoadingFeedback.Size = New System.Drawing.Size(760, 73)
        Me.lblLoadingFeedback.TabIndex = 19
        Me.lblLoadingFeedback.Text = "lblFeedback"
        Me.lblLoadingFeedback.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 21.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.DimGray
        Me.Label3.Location = New System.Drawing.Point(13, 5)
        Me.Label3.Margin = New System.Windows.Forms.Padding(3)
        Me.Label3.Name = "Label3"
        Me.Label3.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.Label3.Size = New System.Drawing.Size(229, 45)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Print for Trial 3"
        '
        'grpCorrespondenceOverview
        '
        Me.grpCorrespondenceOverview.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me.grpCorrespondenceOverview.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpCorrespondenceOverview.BackColor = System.Drawing.Color.Transparent
        Me.grpCorrespondenceOverview.Controls.Add(Me.lblSummary5a)
        Me.grpCorrespondenceOverview.Controls.Add(Me.lblSummary5)
        Me.grpCorrespondenceOverview.Controls.Add(Me.lblSummary4)
        Me.grpCorrespondenceOverview.Controls.Add(Me.lblSummary3)
        Me.grpCorrespondenceOverview.Controls.Add(Me.lblSummary2)
        Me.grpCorrespondenceOverview.Controls.Add(Me.lblSummary1)
        Me.grpCorrespondenceOverview.Controls.Add(Me.lblSummary4a)
        Me.grpCorrespondenceOverview.Controls.Add(Me.lblSummary3a)
        Me.grpCorrespondenceOverview.Controls.Add(Me.lblSummary2a)
        Me.grpCorrespondenceOverview.Controls.Add(Me.lblSummary1a)
        Me.grpCorrespondenceOverview.Location = New System.Drawing.Point(16, 56)
        Me.grpCorrespondenceOverview.Margin = New System.Windows.Forms.Padding(30, 3, 3, 3)
        Me.grpCorrespondenceOverview.MinimumSize = New System.Drawing.Size(0, 150)
        Me.grpCorrespondenceOverview.Name = "grpCorrespondenceOverview"
        Me.grpCorrespondenceOverview.Padding = New System.Windows.Forms.Padding(20, 18, 2, 2)
        Me.grpCorrespondenceOverview.Size = New System.Drawing.Size(760, 164)
        Me.grpCorrespondenceOverview.TabIndex = 16
        Me.grpCorrespondenceOverview.TabStop = False
        Me.grpCorrespondenceOverview.Text = "Correspondence overview"
        Me.grpCorrespondenceOverview.Visible = False
        '
        'lblSummary5a
        '
        Me.lblSummary5a.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSummary5a.BackColor = System.Drawing.Color.Transparent
        Me.lblSummary5a.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary5a.ForeColor = System.Drawing.Color.Black
        Me.lblSummary5a.Location = New System.Drawing.Point(258, 135)
        Me.lblSummary5a.Name = "lblSummary5a"
        Me.lblSummary5a.Size = New System.Drawing.Size(496, 21)
        Me.lblSummary5a.TabIndex = 20
        Me.lblSummary5a.Text = "processing"
        '
        'lblSummary5
        '
        Me.lblSummary5.BackColor = System.Drawing.Color.Transparent
        Me.lblSummary5.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary5.ForeColor = System.Drawing.Color.DimGray
        Me.lblSummary5.Location = New System.Drawing.Point(38, 135)
        Me.lblSummary5.Name = "lblSummary5"
        Me.lblSummary5.Size = New System.Drawing.Size(219, 21)
        Me.lblSummary5.TabIndex = 19
        Me.lblSummary5.Text = "Messages in correspondence"
        '
        'lblSummary4
        '
        Me.lblSummary4.BackColor = System.Drawing.Color.Transparent
        Me.lblSummary4.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary4.ForeColor = System.Drawing.Color.DimGray
        Me.lblSummary4.Location = New System.Drawing.Point(38, 109)
        Me.lblSummary4.Name = "lblSummary4"
        Me.lblSummary4.Size = New System.Drawing.Size(198, 21)
        Me.lblSummary4.TabIndex = 18
        Me.lblSummary4.Text = "Messages in correspondence"
        '
        'lblSummary3
        '
        Me.lblSummary3.BackColor = System.Drawing.Color.Transparent
        Me.lblSummary3.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary3.ForeColor = System.Drawing.Color.DimGray
        Me.lblSummary3.Location = New System.Drawing.Point(38, 83)
        Me.lblSummary3.Name = "lblSummary3"
        Me.lblSummary3.Size = New System.Drawing.Size(201, 21)
        Me.lblSummary3.TabIndex = 17
        Me.lblSummary3.Text = "Sender of earlist message"
        '
        'lblSummary2
        '
        Me.lblSummary2.BackColor = System.Drawing.Color.Transparent
        Me.lblSummary2.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary2.ForeColor = System.Drawing.Color.DimGray
        Me.lblSummary2.Location = New System.Drawing.Point(38, 57)
        Me.lblSummary2.Name = "lblSummary2"
        Me.lblSummary2.Size = New System.Drawing.Size(198, 21)
        Me.lblSummary2.TabIndex = 16
        Me.lblSummary2.Text = "Sender of most recent mesage"
        '
        'lblSummary1
        '
        Me.lblSummary1.BackColor = System.Drawing.Color.Transparent
        Me.lblSummary1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary1.ForeColor = System.Drawing.Color.DimGray
        Me.lblSummary1.Location = New System.Drawing.Point(38, 31)
        Me.lblSummary1.Name = "lblSummary1"
        Me.lblSummary1.Size = New System.Drawing.Size(201, 21)
        Me.lblSummary1.TabIndex = 15
        Me.lblSummary1.Text = "Subject of most recent message"
        '
        'lblSummary4a
        '
        Me.lblSummary4a.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSummary4a.BackColor = System.Drawing.Color.Transparent
        Me.lblSummary4a.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary4a.ForeColor = System.Drawing.Color.Black
        Me.lblSummary4a.Location = New System.Drawing.Point(258, 109)
        Me.lblSummary4a.Name = "lblSummary4a"
        Me.lblSummary4a.Size = New System.Drawing.Size(496, 21)
        Me.lblSummary4a.TabIndex = 14
        Me.lblSummary4a.Text = "processing"
        '
        'lblSummary3a
        '
        Me.lblSummary3a.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSummary3a.BackColor = System.Drawing.Color.Transparent
        Me.lblSummary3a.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary3a.ForeColor = System.Drawing.Color.Black
        Me.lblSummary3a.Location = New System.Drawing.Point(258, 83)
        Me.lblSummary3a.Name = "lblSummary3a"
        Me.lblSummary3a.Size = New System.Drawing.Size(496, 21)
        Me.lblSummary3a.TabIndex = 13
        Me.lblSummary3a.Text = "processing"
        '
        'lblSummary2a
        '
        Me.lblSummary2a.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSummary2a.BackColor = System.Drawing.Color.Transparent
        Me.lblSummary2a.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary2a.ForeColor = System.Drawing.Color.Black
        Me.lblSummary2a.Location = New System.Drawing.Point(258, 57)
        Me.lblSummary2a.Name = "lblSummary2a"
        Me.lblSummary2a.Size = New System.Drawing.Size(496, 21)
        Me.lblSummary2a.TabIndex = 12
        Me.lblSummary2a.Text = "processing"
        '
        'lblSummary1a
        '
        Me.lblSummary1a.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSummary1a.BackColor = System.Drawing.Color.Transparent
        Me.lblSummary1a.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSummary1a.ForeColor = System.Drawing.Color.Black
        Me.lblSummary1a.Location = New System.Drawing.Point(258, 31)
        Me.lblSummary1a.Name = "lblSummary1a"
        Me.lblSummary1a.Size = New System.Drawing.Size(496, 21)
        Me.lblSummary1a.TabIndex = 11
        Me.lblSummary1a.Text = "processing"
        '
        'lblLoadIntro
        '
        Me.lblLoadIntro.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLoadIntro.BackColor = System.Drawing.Color.Transparent
        Me.lblLoadIntro.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLoadIntro.Location = New System.Drawing.Point(18, 223)
        Me.lblLoadIntro.Name = "lblLoadIntro"
        Me.lblLoadIntro.Padding = New System.Windows.Forms.Padding(0, 20, 0, 0)
        Me.lblLoadIntro.Size = New System.Drawing.Size(761, 324)
        Me.lblLoadIntro.TabIndex = 17
        '
        'tabSenders
        '
        Me.tabSenders.Controls.Add(Me.sendersFlowLayoutPanel)
        Me.tabSenders.Controls.Add(Me.Panel4)
        Me.tabSenders.Controls.Add(Me.Label18)
        Me.tabSenders.ImageIndex = 3
        Me.tabSenders.Location = New System.Drawing.Point(254, 4)
        Me.tabSenders.Name = "tabSenders"
        Me.tabSenders.Padding = New System.Windows.Forms.Padding(10, 0, 10, 10)
        Me.tabSenders.Size = New System.Drawing.Size(789, 557)
        Me.tabSenders.TabIndex = 2
        Me.tabSenders.Text = "2. Select senders"
        Me.tabSenders.ToolTipText = "Select which of the senders you want included in your output"
        Me.tabSenders.UseVisualStyleBackColor = True
        '
        'sendersFlowLayoutPanel
        '
        Me.sendersFlowLayoutPanel.AutoScroll = True
        Me.sendersFlowLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sendersFlowLayoutPanel.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.sendersFlowLayoutPanel.Location = New System.Drawing.Point(10, 187)
        Me.sendersFlowLayoutPanel.Name = "sendersFlowLayoutPanel"
        Me.sendersFlowLayoutPanel.Padding = New System.Windows.Forms.Padding(20, 20, 0, 0)
        Me.sendersFlowLayoutPanel.Size = New System.Drawing.Size(769, 360)
        Me.sendersFlowLayoutPanel.TabIndex = 5
        '
        'Panel4
        '
        Me.Panel4.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Panel4.Controls.Add(Me.lblSelectSenders)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(10, 45)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(769, 142)
        Me.Panel4.TabIndex = 6
        '
        'lblSelectSenders
        '
        Me.lblSelectSenders.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSelectSenders.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectSenders.Location = New System.Drawing.Point(0, 0)
        Me.lblSelectSenders.Name = "lblSelectSenders"
        Me.lblSelectSenders.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.lblSelectSenders.Size = New System.Drawing.Size(769, 142)
        Me.lblSelectSenders.TabIndex = 4
        Me.lblSelectSenders.Text = "lblSelectSenders"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label18.Font = New System.Drawing.Font("Segoe UI", 21.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.ForeColor = System.Drawing.Color.DimGray
        Me.Label18.Location = New System.Drawing.Point(10, 0)
        Me.Label18.Margin = New System.Windows.Forms.Padding(3)
        Me.Label18.Name = "Label18"
        Me.Label18.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.Label18.Size = New System.Drawing.Size(206, 45)
        Me.Label18.TabIndex = 3
        Me.Label18.Text = "Select senders"
        '
        'tabMessagesTabs
        '
        Me.tabMessagesTabs.Controls.Add(Me.messagesTabControl)
        Me.tabMessagesTabs.Controls.Add(Me.Panel3)
        Me.tabMessagesTabs.Controls.Add(Me.lblSelectMessages)
        Me.tabMessagesTabs.Controls.Add(Me.Label2)
        Me.tabMessagesTabs.ImageIndex = 2
        Me.tabMessagesTabs.Location = New System.Drawing.Point(254, 4)
        Me.tabMessagesTabs.Name = "tabMessagesTabs"
        Me.tabMessagesTabs.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.tabMessagesTabs.Size = New System.Drawing.Size(789, 557)
        Me.tabMessagesTabs.TabIndex = 11
        Me.tabMessagesTabs.Text = "3a. Select messages (tabs)"
        Me.tabMessagesTabs.ToolTipText = "Select which messages you want to include using a tabbed display where you can s" &
    "ee the text of each message in full."
        Me.tabMessagesTabs.UseVisualStyleBackColor = True
        '
        'messagesTabControl
        '
        Me.messagesTabControl.Controls.Add(Me.TabPage1)
        Me.messagesTabControl.Controls.Add(Me.TabPage2)
        Me.messagesTabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.messagesTabControl.Location = New System.Drawing.Point(10, 207)
        Me.messagesTabControl.Name = "messagesTabControl"
        Me.messagesTabControl.SelectedIndex = 0
        Me.messagesTabControl.Size = New System.Drawing.Size(769, 350)
        Me.messagesTabControl.TabIndex = 31
        '
        'TabPage1
        '
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(761, 324)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(761, 324)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.btnDeSelectAll)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(10, 161)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(769, 46)
        Me.Panel3.TabIndex = 35
        '
        'btnDeSelectAll
        '
        Me.btnDeSelectAll.Location = New System.Drawing.Point(38, 7)
        Me.btnDeSelectAll.Name = "btnDeSelectAll"
        Me.btnDeSelectAll.Size = New System.Drawing.Size(112, 27)
        Me.btnDeSelectAll.TabIndex = 0
        Me.btnDeSelectAll.Text = "De-select all"
        Me.btnDeSelectAll.UseVisualStyleBackColor = True
        '
        'lblSelectMessages
        '
        Me.lblSelectMessages.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblSelectMessages.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectMessages.Location = New System.Drawing.Point(10, 45)
        Me.lblSelectMessages.Name = "lblSelectMessages"
        Me.lblSelectMessages.Size = New System.Drawing.Size(769, 116)
        Me.lblSelectMessages.TabIndex = 34
        Me.lblSelectMessages.Text = "Label4"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 21.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle))
        Me.Label2.ForeColor = System.Drawing.Color.DimGray
        Me.Label2.Location = New System.Drawing.Point(10, 0)
        Me.Label2.Margin = New System.Windows.Forms.Padding(3)
        Me.Label2.Name = "Label2"
        Me.Label2.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.Label2.Size = New System.Drawing.Size(233, 45)
        Me.Label2.TabIndex = 33
        Me.Label2.Text = "Select messages"
        '
        'tabMessagesGrid
        '
        Me.tabMessagesGrid.Controls.Add(Me.Panel9)
        Me.tabMessagesGrid.ImageIndex = 2
        Me.tabMessagesGrid.Location = New System.Drawing.Point(254, 4)
        Me.tabMessagesGrid.Name = "tabMessagesGrid"
        Me.tabMessagesGrid.Padding = New System.Windows.Forms.Padding(10, 0, 10, 10)
        Me.tabMessagesGrid.Size = New System.Drawing.Size(789, 557)
        Me.tabMessagesGrid.TabIndex = 4
        Me.tabMessagesGrid.Text = "3b. Select messages (grid)"
        Me.tabMessagesGrid.ToolTipText = "Select which messages you want to include using a grid with a line for each messa" &
    "ge"
        Me.tabMessagesGrid.UseVisualStyleBackColor = True
        '
        'Panel9
        '
        Me.Panel9.AutoScroll = True
        Me.Panel9.AutoSize = True
        Me.Panel9.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Panel9.Controls.Add(Me.CorrespondenceDataGridView)
        Me.Panel9.Controls.Add(Me.Panel14)
        Me.Panel9.Controls.Add(Me.Panel8)
        Me.Panel9.Controls.Add(Me.Label23)
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel9.Location = New System.Drawing.Point(10, 0)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Padding = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.Panel9.Size = New System.Drawing.Size(769, 547)
        Me.Panel9.TabIndex = 3
        '
        'CorrespondenceDataGridView
        '
        Me.CorrespondenceDataGridView.AllowUserToAddRows = False
        Me.CorrespondenceDataGridView.AllowUserToDeleteRows = False
        Me.CorrespondenceDataGridView.AllowUserToOrderColumns = True
        Me.CorrespondenceDataGridView.AutoGenerateColumns = False
        Me.CorrespondenceDataGridView.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        Me.CorrespondenceDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.CorrespondenceDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.SelectedDataGridViewCheckBoxColumn, Me.AppendedDataGridViewCheckBoxColumn, Me.Number, Me.FromDataGridViewTextBoxColumn, Me.ToDataGridViewTextBoxColumn, Me.SentOnDataGridViewTextBoxColumn, Me.SentOnAsTextDataGridViewTextBoxColumn, Me.SubjectDataGridViewTextBoxColumn, Me.PlainTextBodyDataGridViewTextBoxColumn, Me.HTMLBodyDataGridViewTextBoxColumn, Me.AttachmentCountDataGridViewTextBoxColumn, Me.HtmlBeforeBodyDataGridViewTextBoxColumn, Me.HtmlAfterBodyDataGridViewTextBoxColumn, Me.HtmlBookmarkDataGridViewTextBoxColumn, Me.SortingColumn, Me.MessageIDDataGridViewTextBoxColumn})
        Me.CorrespondenceDataGridView.DataSource = Me.CorrespondenceBindingSource
        Me.CorrespondenceDataGridView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CorrespondenceDataGridView.Location = New System.Drawing.Point(0, 114)
        Me.CorrespondenceDataGridView.Name = "CorrespondenceDataGridView"
        Me.CorrespondenceDataGridView.RowHeadersVisible = False
        Me.CorrespondenceDataGridView.Size = New System.Drawing.Size(769, 423)
        Me.CorrespondenceDataGridView.TabIndex = 4
        '
        'SelectedDataGridViewCheckBoxColumn
        '
        Me.SelectedDataGridViewCheckBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.SelectedDataGridViewCheckBoxColumn.DataPropertyName = "Selected"
        Me.SelectedDataGridViewCheckBoxColumn.HeaderText = "Selected"
        Me.SelectedDataGridViewCheckBoxColumn.Name = "SelectedDataGridViewCheckBoxColumn"
        Me.SelectedDataGridViewCheckBoxColumn.Width = 55
        '
        'AppendedDataGridViewCheckBoxColumn
        '
        Me.AppendedDataGridViewCheckBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.AppendedDataGridViewCheckBoxColumn.DataPropertyName = "Appended"
        Me.AppendedDataGridViewCheckBoxColumn.HeaderText = "Appended"
        Me.AppendedDataGridViewCheckBoxColumn.Name = "AppendedDataGridViewCheckBoxColumn"
        Me.AppendedDataGridViewCheckBoxColumn.ReadOnly = True
        Me.AppendedDataGridViewCheckBoxColumn.Width = 62
        '
        'Number
        '
        Me.Number.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.Number.DataPropertyName = "Number"
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Number.DefaultCellStyle = DataGridViewCellStyle1
        Me.Number.HeaderText = "Number"
        Me.Number.Name = "Number"
        Me.Number.ReadOnly = True
        Me.Number.Width = 69
        '
        'FromDataGridViewTextBoxColumn
        '
        Me.FromDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.FromDataGridViewTextBoxColumn.DataPropertyName = "From"
        Me.FromDataGridViewTextBoxColumn.HeaderText = "From"
        Me.FromDataGridViewTextBoxColumn.Name = "FromDataGridViewTextBoxColumn"
        Me.FromDataGridViewTextBoxColumn.ReadOnly = True
        '
        'ToDataGridViewTextBoxColumn
        '
        Me.ToDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ToDataGridViewTextBoxColumn.DataPropertyName = "To"
        Me.ToDataGridViewTextBoxColumn.HeaderText = "To"
        Me.ToDataGridViewTextBoxColumn.Name = "ToDataGridViewTextBoxColumn"
        Me.ToDataGridViewTextBoxColumn.ReadOnly = True
        '
        'SentOnDataGridViewTextBoxColumn
        '
        Me.SentOnDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.SentOnDataGridViewTextBoxColumn.DataPropertyName = "SentOn"
        Me.SentOnDataGridViewTextBoxColumn.HeaderText = "SentOn"
        Me.SentOnDataGridViewTextBoxColumn.Name = "SentOnDataGridViewTextBoxColumn"
        Me.SentOnDataGridViewTextBoxColumn.Width = 68
        '
        'SentOnAsTextDataGridViewTextBoxColumn
        '
        Me.SentOnAsTextDataGridViewTextBoxColumn.DataPropertyName = "SentOnAsText"
        Me.SentOnAsTextDataGridViewTextBoxColumn.HeaderText = "SentOnAsText"
        Me.SentOnAsTextDataGridViewTextBoxColumn.Name = "SentOnAsTextDataGridViewTextBoxColumn"
        Me.SentOnAsTextDataGridViewTextBoxColumn.ReadOnly = True
        Me.SentOnAsTextDataGridViewTextBoxColumn.Visible = False
        '
        'SubjectDataGridViewTextBoxColumn
        '
        Me.SubjectDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.SubjectDataGridViewTextBoxColumn.DataPropertyName = "Subject"
        Me.SubjectDataGridViewTextBoxColumn.HeaderText = "Subject"
        Me.SubjectDataGridViewTextBoxColumn.Name = "SubjectDataGridViewTextBoxColumn"
        Me.SubjectDataGridViewTextBoxColumn.ReadOnly = True
        '
        'PlainTextBodyDataGridViewTextBoxColumn
        '
        Me.PlainTextBodyDataGridViewTextBoxColumn.DataPropertyName = "PlainTextBody"
        Me.PlainTextBodyDataGridViewTextBoxColumn.HeaderText = "PlainTextBody"
        Me.PlainTextBodyDataGridViewTextBoxColumn.Name = "PlainTextBodyDataGridViewTextBoxColumn"
        Me.PlainTextBodyDataGridViewTextBoxColumn.ReadOnly = True
        '
        'HTMLBodyDataGridViewTextBoxColumn
        '
        Me.HTMLBodyDataGridViewTextBoxColumn.DataPropertyName = "HTMLBody"
        Me.HTMLBodyDataGridViewTextBoxColumn.HeaderText = "HTMLBody"
        Me.HTMLBodyDataGridViewTextBoxColumn.Name = "HTMLBodyDataGridViewTextBoxColumn"
        Me.HTMLBodyDataGridViewTextBoxColumn.Visible = False
        '
        'AttachmentCountDataGridViewTextBoxColumn
        '
        Me.AttachmentCountDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.AttachmentCountDataGridViewTextBoxColumn.DataPropertyName = "AttachmentCount"
        Me.AttachmentCountDataGridViewTextBoxColumn.HeaderText = "Attachments"
        Me.AttachmentCountDataGridViewTextBoxColumn.Name = "AttachmentCountDataGridViewTextBoxColumn"
        Me.AttachmentCountDataGridViewTextBoxColumn.ReadOnly = True
        Me.AttachmentCountDataGridViewTextBoxColumn.Width = 91
        '
        'HtmlBeforeBodyDataGridViewTextBoxColumn
        '
        Me.HtmlBeforeBodyDataGridViewTextBoxColumn.DataPropertyName = "HtmlBeforeBody"
        Me.HtmlBeforeBodyDataGridViewTextBoxColumn.HeaderText = "HtmlBeforeBody"
        Me.HtmlBeforeBodyDataGridViewTextBoxColumn.Name = "HtmlBeforeBodyDataGridViewTextBoxColumn"
        Me.HtmlBeforeBodyDataGridViewTextBoxColumn.Visible = False
        '
        'HtmlAfterBodyDataGridViewTextBoxColumn
        '
        Me.HtmlAfterBodyDataGridViewTextBoxColumn.DataPropertyName = "HtmlAfterBody"
        Me.HtmlAfterBodyDataGridViewTextBoxColumn.HeaderText = "HtmlAfterBody"
        Me.HtmlAfterBodyDataGridViewTextBoxColumn.Name = "HtmlAfterBodyDataGridViewTextBoxColumn"
        Me.HtmlAfterBodyDataGridViewTextBoxColumn.Visible = False
        '
        'HtmlBookmarkDataGridViewTextBoxColumn
        '
        Me.HtmlBookmarkDataGridViewTextBoxColumn.DataPropertyName = "HtmlBookmark"
        Me.HtmlBookmarkDataGridViewTextBoxColumn.HeaderText = "HtmlBookmark"
        Me.HtmlBookmarkDataGridViewTextBoxColumn.Name = "HtmlBookmarkDataGridViewTextBoxColumn"
        Me.HtmlBookmarkDataGridViewTextBoxColumn.Visible = False
        '
        'SortingColumn
        '
        Me.SortingColumn.HeaderText = "Order"
        Me.SortingColumn.Name = "SortingColumn"
        Me.SortingColumn.Visible = False
        '
        'MessageIDDataGridViewTextBoxColumn
        '
        Me.MessageIDDataGridViewTextBoxColumn.DataPropertyName = "MessageID"
        Me.MessageIDDataGridViewTextBoxColumn.HeaderText = "MessageID"
        Me.MessageIDDataGridViewTextBoxColumn.Name = "MessageIDDataGridViewTextBoxColumn"
        Me.MessageIDDataGridViewTextBoxColumn.ReadOnly = True
        Me.MessageIDDataGridViewTextBoxColumn.Visible = False
        '
        'CorrespondenceBindingSource
        '
        Me.CorrespondenceBindingSource.DataMember = "Messages"
        Me.CorrespondenceBindingSource.DataSource = Me.Correspondence
        Me.CorrespondenceBindingSource.Sort = ""
        '
        'Correspondence
        '
        Me.Correspondence.DataSetName = "Correspondence"
        Me.Correspondence.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'Panel14
        '
        Me.Panel14.Controls.Add(Me.btnAttachments)
        Me.Panel14.Controls.Add(Me.btnAll)
        Me.Panel14.Controls.Add(Me.chkAllowEditing)
        Me.Panel14.Controls.Add(Me.chkShowOnlySelected)
        Me.Panel14.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel14.Location = New System.Drawing.Point(0, 83)
        Me.Panel14.Name = "Panel14"
        Me.Panel14.Size = New System.Drawing.Size(769, 31)
        Me.Panel14.TabIndex = 6
        '
        'btnAttachments
        '
        Me.btnAttachments.Location = New System.Drawing.Point(540, 1)
        Me.btnAttachments.Name = "btnAttachments"
        Me.btnAttachments.Size = New System.Drawing.Size(159, 24)
        Me.btnAttachments.TabIndex = 4
        Me.btnAttachments.Text = DeSelectAllAttachments
        Me.btnAttachments.UseVisualStyleBackColor = True
        '
        'btnAll
        '
        Me.btnAll.Location = New System.Drawing.Point(429, 1)
        Me.btnAll.Name = "btnAll"
        Me.btnAll.Size = New System.Drawing.Size(105, 24)
        Me.btnAll.TabIndex = 3
        Me.btnAll.Text = SelectAll
        Me.btnAll.UseVisualStyleBackColor = True
        '
        'chkAllowEditing
        '
        Me.chkAllowEditing.AutoSize = True
        Me.chkAllowEditing.Location = New System.Drawing.Point(233, 6)
        Me.chkAllowEditing.Name = "chkAllowEditing"
        Me.chkAllowEditing.Padding = New System.Windows.Forms.Padding(20, 0, 0, 0)
        Me.chkAllowEditing.Size = New System.Drawing.Size(190, 17)
        Me.chkAllowEditing.TabIndex = 2
        Me.chkAllowEditing.Text = "Allow editing of SentOn entries"
        Me.chkAllowEditing.UseVisualStyleBackColor = True
        '
        'chkShowOnlySelected
        '
        Me.chkShowOnlySelected.AutoSize = True
        Me.chkShowOnlySelected.Location = New System.Drawing.Point(20, 6)
        Me.chkShowOnlySelected.Name = "chkShowOnlySelected"
        Me.chkShowOnlySelected.Padding = New System.Windows.Forms.Padding(20, 0, 0, 0)
        Me.chkShowOnlySelected.Size = New System.Drawing.Size(188, 17)
        Me.chkShowOnlySelected.TabIndex = 1
        Me.chkShowOnlySelected.Text = "Show only selected messages"
        Me.chkShowOnlySelected.UseVisualStyleBackColor = True
        '
        'Panel8
        '
        Me.Panel8.AutoSize = True
        Me.Panel8.Controls.Add(Me.lblSelectMessagesGrid)
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel8.Location = New System.Drawing.Point(0, 56)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(769, 27)
        Me.Panel8.TabIndex = 5
        '
        'lblSelectMessagesGrid
        '
        Me.lblSelectMessagesGrid.AutoSize = True
        Me.lblSelectMessagesGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSelectMessagesGrid.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectMessagesGrid.Location = New System.Drawing.Point(0, 0)
        Me.lblSelectMessagesGrid.Name = "lblSelectMessagesGrid"
        Me.lblSelectMessagesGrid.Padding = New System.Windows.Forms.Padding(20, 0, 10, 10)
        Me.lblSelectMessagesGrid.Size = New System.Drawing.Size(158, 27)
        Me.lblSelectMessagesGrid.TabIndex = 4
        Me.lblSelectMessagesGrid.Text = "lblSelectMessagesGrid"
        '
        'Label23
        '
        Me.Label23.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label23.Font = New System.Drawing.Font("Segoe UI", 21.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle))
        Me.Label23.ForeColor = System.Drawing.Color.DimGray
        Me.Label23.Location = New System.Drawing.Point(0, 0)
        Me.Label23.Margin = New System.Windows.Forms.Padding(3)
        Me.Label23.Name = "Label23"
        Me.Label23.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.Label23.Size = New System.Drawing.Size(769, 56)
        Me.Label23.TabIndex = 3
        Me.Label23.Text = "Select messages"
        '
        'tabLayout
        '
        Me.tabLayout.Controls.Add(Me.grpNavigation)
        Me.tabLayout.Controls.Add(Me.panSpacer)
        Me.tabLayout.Controls.Add(Me.grpContent)
        Me.tabLayout.Controls.Add(Me.Label7)
        Me.tabLayout.ImageIndex = 11
        Me.tabLayout.Location = New System.Drawing.Point(254, 4)
        Me.tabLayout.Name = "tabLayout"
        Me.tabLayout.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.tabLayout.Size = New System.Drawing.Size(789, 557)
        Me.tabLayout.TabIndex = 13
        Me.tabLayout.Text = "4. Layout options"
        Me.tabLayout.ToolTipText = "Set options covering the content and presentation"
        Me.tabLayout.UseVisualStyleBackColor = True
        '
        'grpNavigation
        '
        Me.grpNavigation.Controls.Add(Me.Label11)
        Me.grpNavigation.Controls.Add(Me.chkRemoveDivs)
        Me.grpNavigation.Controls.Add(Me.chkBookmarks)
        Me.grpNavigation.Controls.Add(Me.Label8)
        Me.grpNavigation.Controls.Add(Me.lblHeaderExample)
        Me.grpNavigation.Controls.Add(Me.Label10)
        Me.grpNavigation.Controls.Add(Me.chkHeaderWord)
        Me.grpNavigation.Controls.Add(Me.cmbHeaderFormat)
        Me.grpNavigation.Controls.Add(Me.chkMessageNumber)
        Me.grpNavigation.Controls.Add(Me.txtHeaderWord)
        Me.grpNavigation.Controls.Add(Me.cmbBookmarkFormat)
        Me.grpNavigation.Controls.Add(Me.Label6)
        Me.grpNavigation.Controls.Add(Me.chkNewPage)
        Me.grpNavigation.Controls.Add(Me.chkPageNumbering)
        Me.grpNavigation.Controls.Add(Me.chkHyperlinks)
        Me.grpNavigation.Controls.Add(Me.chkShowPageHeadingForEachMessage)
        Me.grpNavigation.Controls.Add(Me.Label12)
        Me.grpNavigation.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpNavigation.Location = New System.Drawing.Point(10, 172)
        Me.grpNavigation.Margin = New System.Windows.Forms.Padding(3, 30, 3, 3)
        Me.grpNavigation.Name = "grpNavigation"
        Me.grpNavigation.Padding = New System.Windows.Forms.Padding(3, 30, 3, 3)
        Me.grpNavigation.Size = New System.Drawing.Size(769, 382)
        Me.grpNavigation.TabIndex = 50
        Me.grpNavigation.TabStop = False
        Me.grpNavigation.Text = "Layout and navigation"
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(124, 354)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(605, 25)
        Me.Label11.TabIndex = 61
        Me.Label11.Text = "In some circumstances this can eliminate unwanted page breaks."
        '
        'chkRemoveDivs
        '
        Me.chkRemoveDivs.BackColor = System.Drawing.Color.Transparent
        Me.chkRemoveDivs.Checked = True
        Me.chkRemoveDivs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkRemoveDivs.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkRemoveDivs.Location = New System.Drawing.Point(78, 330)
        Me.chkRemoveDivs.Name = "chkRemoveDivs"
        Me.chkRemoveDivs.Size = New System.Drawing.Size(225, 21)
        Me.chkRemoveDivs.TabIndex = 60
        Me.chkRemoveDivs.Text = "Remove &DIVs from HTML code"
        Me.chkRemoveDivs.UseVisualStyleBackColor = False
        '
        'chkBookmarks
        '
        Me.chkBookmarks.BackColor = System.Drawing.Color.Transparent
        Me.chkBookmarks.Checked = True
        Me.chkBookmarks.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkBookmarks.Enabled = False
        Me.chkBookmarks.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkBookmarks.Location = New System.Drawing.Point(74, 66)
        Me.chkBookmarks.Name = "chkBookmarks"
        Me.chkBookmarks.Size = New System.Drawing.Size(225, 21)
        Me.chkBookmarks.TabIndex = 59
        Me.chkBookmarks.Text = "Bookmarks"
        Me.chkBookmarks.UseVisualStyleBackColor = False
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(124, 288)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(605, 39)
        Me.Label8.TabIndex = 58
        Me.Label8.Text = "Hyperlinks are useful in HTML, PDF and Word documents where they enable the user t" &
    "o jump from the cover page message list to a particualr message and back again."
        '
        'lblHeaderExample
        '
        Me.lblHeaderExample.AutoSize = True
        Me.lblHeaderExample.Location = New System.Drawing.Point(130, 243)
        Me.lblHeaderExample.Name = "lblHeaderExample"
        Me.lblHeaderExample.Size = New System.Drawing.Size(84, 13)
        Me.lblHeaderExample.TabIndex = 57
        Me.lblHeaderExample.Text = "Header example"
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(124, 175)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(605, 37)
        Me.Label10.TabIndex = 54
        Me.Label10.Text = "The heading can have a message number with a preceding word (""Message"" by default" &
    "). " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "You can select the order for the date and sender." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'chkHeaderWord
        '
        Me.chkHeaderWord.AutoSize = True
        Me.chkHeaderWord.Checked = True
        Me.chkHeaderWord.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkHeaderWord.Location = New System.Drawing.Point(133, 215)
        Me.chkHeaderWord.Name = "chkHeaderWord"
        Me.chkHeaderWord.Size = New System.Drawing.Size(55, 17)
        Me.chkHeaderWord.TabIndex = 53
        Me.chkHeaderWord.Text = "Word:"
        Me.chkHeaderWord.UseVisualStyleBackColor = True
        '
        'cmbHeaderFormat
        '
        Me.cmbHeaderFormat.FormattingEnabled = True
        Me.cmbHeaderFormat.Location = New System.Drawing.Point(367, 213)
        Me.cmbHeaderFormat.Name = "cmbHeaderFormat"
        Me.cmbHeaderFormat.Size = New System.Drawing.Size(293, 21)
        Me.cmbHeaderFormat.TabIndex = 52
        '
        'chkMessageNumber
        '
        Me.chkMessageNumber.AutoSize = True
        Me.chkMessageNumber.Checked = True
        Me.chkMessageNumber.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkMessageNumber.Location = New System.Drawing.Point(285, 215)
        Me.chkMessageNumber.Name = "chkMessageNumber"
        Me.chkMessageNumber.Size = New System.Drawing.Size(63, 17)
        Me.chkMessageNumber.TabIndex = 51
        Me.chkMessageNumber.Text = "Number"
        Me.chkMessageNumber.UseVisualStyleBackColor = True
        '
        'txtHeaderWord
        '
        Me.txtHeaderWord.Location = New System.Drawing.Point(190, 213)
        Me.txtHeaderWord.Name = "txtHeaderWord"
        Me.txtHeaderWord.Size = New System.Drawing.Size(85, 20)
        Me.txtHeaderWord.TabIndex = 49
        Me.txtHeaderWord.Text = "Message"
        '
        'cmbBookmarkFormat
        '
        Me.cmbBookmarkFormat.FormattingEnabled = True
        Me.cmbBookmarkFormat.Location = New System.Drawing.Point(367, 120)
        Me.cmbBookmarkFormat.Name = "cmbBookmarkFormat"
        Me.cmbBookmarkFormat.Size = New System.Drawing.Size(293, 21)
        Me.cmbBookmarkFormat.TabIndex = 47
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(261, 123)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(87, 13)
        Me.Label6.TabIndex = 48
        Me.Label6.Text = "Bookmark format"
        '
        'chkNewPage
        '
        Me.chkNewPage.BackColor = System.Drawing.Color.Transparent
        Me.chkNewPage.Checked = True
        Me.chkNewPage.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkNewPage.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkNewPage.Location = New System.Drawing.Point(75, 21)
        Me.chkNewPage.Name = "chkNewPage"
        Me.chkNewPage.Size = New System.Drawing.Size(302, 21)
        Me.chkNewPage.TabIndex = 42
        Me.chkNewPage.Text = "Begin each message on a &separate page"
        Me.chkNewPage.UseVisualStyleBackColor = False
        '
        'chkPageNumbering
        '
        Me.chkPageNumbering.BackColor = System.Drawing.Color.Transparent
        Me.chkPageNumbering.Checked = True
        Me.chkPageNumbering.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkPageNumbering.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPageNumbering.Location = New System.Drawing.Point(75, 43)
        Me.chkPageNumbering.Name = "chkPageNumbering"
        Me.chkPageNumbering.Size = New System.Drawing.Size(225, 21)
        Me.chkPageNumbering.TabIndex = 44
        Me.chkPageNumbering.Text = "Show page n&umbers"
        Me.chkPageNumbering.UseVisualStyleBackColor = False
        '
        'chkHyperlinks
        '
        Me.chkHyperlinks.BackColor = System.Drawing.Color.Transparent
        Me.chkHyperlinks.Checked = True
        Me.chkHyperlinks.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkHyperlinks.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkHyperlinks.Location = New System.Drawing.Point(78, 264)
        Me.chkHyperlinks.Name = "chkHyperlinks"
        Me.chkHyperlinks.Size = New System.Drawing.Size(225, 21)
        Me.chkHyperlinks.TabIndex = 43
        Me.chkHyperlinks.Text = "Add h&yperlinks "
        Me.chkHyperlinks.UseVisualStyleBackColor = False
        '
        'chkShowPageHeadingForEachMessage
        '
        Me.chkShowPageHeadingForEachMessage.BackColor = System.Drawing.Color.Transparent
        Me.chkShowPageHeadingForEachMessage.Checked = True
        Me.chkShowPageHeadingForEachMessage.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkShowPageHeadingForEachMessage.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkShowPageHeadingForEachMessage.Location = New System.Drawing.Point(74, 153)
        Me.chkShowPageHeadingForEachMessage.Name = "chkShowPageHeadingForEachMessage"
        Me.chkShowPageHeadingForEachMessage.Size = New System.Drawing.Size(655, 21)
        Me.chkShowPageHeadingForEachMessage.TabIndex = 45
        Me.chkShowPageHeadingForEachMessage.Text = "Show heading for each message (this is a page heading when eachmessage is on a se" &
    "parate page.)"
        Me.chkShowPageHeadingForEachMessage.UseVisualStyleBackColor = False
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(127, 86)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(622, 42)
        Me.Label12.TabIndex = 56
        Me.Label12.Text = "Bookmarks for each meesage are always included. They are used for navigation in W" &
    "ord and PDFs." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "You can change the format." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'panSpacer
        '
        Me.panSpacer.Dock = System.Windows.Forms.DockStyle.Top
        Me.panSpacer.Location = New System.Drawing.Point(10, 158)
        Me.panSpacer.Name = "panSpacer"
        Me.panSpacer.Size = New System.Drawing.Size(769, 14)
        Me.panSpacer.TabIndex = 51
        '
        'grpContent
        '
        Me.grpContent.Controls.Add(Me.Label9)
        Me.grpContent.Controls.Add(Me.chkPrintMessages)
        Me.grpContent.Controls.Add(Me.chkPrintCoverPage)
        Me.grpContent.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpContent.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpContent.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpContent.Location = New System.Drawing.Point(10, 45)
        Me.grpContent.Margin = New System.Windows.Forms.Padding(3, 3, 3, 30)
        Me.grpContent.Name = "grpContent"
        Me.grpContent.Size = New System.Drawing.Size(769, 113)
        Me.grpContent.TabIndex = 49
        Me.grpContent.TabStop = False
        Me.grpContent.Text = "Content"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(75, 72)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(434, 15)
        Me.Label9.TabIndex = 2
        Me.Label9.Text = "You should have one or both of these ticked, otherwise there will be no content."
        '
        'chkPrintMessages
        '
        Me.chkPrintMessages.AutoSize = True
        Me.chkPrintMessages.Checked = True
        Me.chkPrintMessages.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkPrintMessages.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPrintMessages.Location = New System.Drawing.Point(75, 45)
        Me.chkPrintMessages.Name = "chkPrintMessages"
        Me.chkPrintMessages.Size = New System.Drawing.Size(209, 20)
        Me.chkPrintMessages.TabIndex = 1
        Me.chkPrintMessages.Text = "Include all selected &messages"
        Me.chkPrintMessages.UseVisualStyleBackColor = True
        '
        'chkPrintCoverPage
        '
        Me.chkPrintCoverPage.AutoSize = True
        Me.chkPrintCoverPage.Checked = True
        Me.chkPrintCoverPage.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkPrintCoverPage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPrintCoverPage.Location = New System.Drawing.Point(75, 19)
        Me.chkPrintCoverPage.Name = "chkPrintCoverPage"
        Me.chkPrintCoverPage.Size = New System.Drawing.Size(247, 20)
        Me.chkPrintCoverPage.TabIndex = 0
        Me.chkPrintCoverPage.Text = "Include &cover page and message list"
        Me.chkPrintCoverPage.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 21.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle))
        Me.Label7.ForeColor = System.Drawing.Color.DimGray
        Me.Label7.Location = New System.Drawing.Point(10, 0)
        Me.Label7.Margin = New System.Windows.Forms.Padding(3)
        Me.Label7.Name = "Label7"
        Me.Label7.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.Label7.Size = New System.Drawing.Size(405, 45)
        Me.Label7.TabIndex = 34
        Me.Label7.Text = "Content and Layout Options "
        '
        'tabCoverPage
        '
        Me.tabCoverPage.Controls.Add(Me.grpIntroduction)
        Me.tabCoverPage.Controls.Add(Me.Panel1)
        Me.tabCoverPage.Controls.Add(Me.grpMessageList)
        Me.tabCoverPage.Controls.Add(Me.panSpacer2)
        Me.tabCoverPage.Controls.Add(Me.grpTitle)
        Me.tabCoverPage.Controls.Add(Me.panSpacer1)
        Me.tabCoverPage.Controls.Add(Me.panShowCompanyName)
        Me.tabCoverPage.Controls.Add(Me.lblHeadings)
        Me.tabCoverPage.Controls.Add(Me.Label25)
        Me.tabCoverPage.ImageIndex = 6
        Me.tabCoverPage.Location = New System.Drawing.Point(254, 4)
        Me.tabCoverPage.Name = "tabCoverPage"
        Me.tabCoverPage.Padding = New System.Windows.Forms.Padding(10, 0, 10, 10)
        Me.tabCoverPage.Size = New System.Drawing.Size(789, 557)
        Me.tabCoverPage.TabIndex = 5
        Me.tabCoverPage.Text = "5. Set cover page"
        Me.tabCoverPage.ToolTipText = "Set the details of a cover page if you want one"
        Me.tabCoverPage.UseVisualStyleBackColor = True
        '
        'grpIntroduction
        '
        Me.grpIntroduction.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me.grpIntroduction.BackColor = System.Drawing.Color.Transparent
        Me.grpIntroduction.Controls.Add(Me.IntroTableLayoutPanel)
        Me.grpIntroduction.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpIntroduction.Location = New System.Drawing.Point(10, 331)
        Me.grpIntroduction.Name = "grpIntroduction"
        Me.grpIntroduction.Padding = New System.Windows.Forms.Padding(2, 18, 2, 2)
        Me.grpIntroduction.Size = New System.Drawing.Size(769, 155)
        Me.grpIntroduction.TabIndex = 23
        Me.grpIntroduction.TabStop = False
        Me.grpIntroduction.Text = "Introduction"
        '
        'IntroTableLayoutPanel
        '
        Me.IntroTableLayoutPanel.ColumnCount = 2
        Me.IntroTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 179.0!))
        Me.IntroTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.IntroTableLayoutPanel.Controls.Add(Me.txtUserDefinedIntro, 1, 1)
        Me.IntroTableLayoutPanel.Controls.Add(Me.optUseUserDefinedIntroduction, 0, 1)
        Me.IntroTableLayoutPanel.Controls.Add(Me.lblDefaultIntro, 1, 0)
        Me.IntroTableLayoutPanel.Controls.Add(Me.optUseDefaultIntroduction, 0, 0)
        Me.IntroTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IntroTableLayoutPanel.Location = New System.Drawing.Point(2, 31)
        Me.IntroTableLayoutPanel.Name = "IntroTableLayoutPanel"
        Me.IntroTableLayoutPanel.Padding = New System.Windows.Forms.Padding(0, 0, 0, 5)
        Me.IntroTableLayoutPanel.RowCount = 2
        Me.IntroTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 61.53846!))
        Me.IntroTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 38.46154!))
        Me.IntroTableLayoutPanel.Size = New System.Drawing.Size(765, 122)
        Me.IntroTableLayoutPanel.TabIndex = 12
        '
        'txtUserDefinedIntro
        '
        Me.txtUserDefinedIntro.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtUserDefinedIntro.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUserDefinedIntro.Location = New System.Drawing.Point(182, 74)
        Me.txtUserDefinedIntro.Multiline = True
        Me.txtUserDefinedIntro.Name = "txtUserDefinedIntro"
        Me.txtUserDefinedIntro.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtUserDefinedIntro.Size = New System.Drawing.Size(580, 40)
        Me.txtUserDefinedIntro.TabIndex = 11
        Me.txtUserDefinedIntro.TabStop = False
        '
        'optUseUserDefinedIntroduction
        '
        Me.optUseUserDefinedIntroduction.AutoSize = True
        Me.optUseUserDefinedIntroduction.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optUseUserDefinedIntroduction.Location = New System.Drawing.Point(3, 74)
        Me.optUseUserDefinedIntroduction.Name = "optUseUserDefinedIntroduction"
        Me.optUseUserDefinedIntroduction.Size = New System.Drawing.Size(137, 21)
        Me.optUseUserDefinedIntroduction.TabIndex = 9
        Me.optUseUserDefinedIntroduction.TabStop = True
        Me.optUseUserDefinedIntroduction.Text = "Define Introduction"
        Me.optUseUserDefinedIntroduction.UseVisualStyleBackColor = True
        '
        'lblDefaultIntro
        '
        Me.lblDefaultIntro.BackColor = System.Drawing.Color.Transparent
        Me.lblDefaultIntro.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDefaultIntro.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDefaultIntro.Location = New System.Drawing.Point(182, 0)
        Me.lblDefaultIntro.Name = "lblDefaultIntro"
        Me.lblDefaultIntro.Size = New System.Drawing.Size(580, 71)
        Me.lblDefaultIntro.TabIndex = 10
        Me.lblDefaultIntro.Text = resources.GetString("lblDefaultIntro.Text")
        '
        'optUseDefaultIntroduction
        '
        Me.optUseDefaultIntroduction.AutoSize = True
        Me.optUseDefaultIntroduction.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optUseDefaultIntroduction.Location = New System.Drawing.Point(3, 3)
        Me.optUseDefaultIntroduction.Name = "optUseDefaultIntroduction"
        Me.optUseDefaultIntroduction.Size = New System.Drawing.Size(166, 21)
        Me.optUseDefaultIntroduction.TabIndex = 8
        Me.optUseDefaultIntroduction.TabStop = True
        Me.optUseDefaultIntroduction.Text = "Use default introduction"
        Me.optUseDefaultIntroduction.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(10, 486)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(769, 15)
        Me.Panel1.TabIndex = 27
        '
        'grpMessageList
        '
        Me.grpMessageList.Controls.Add(Me.Label1)
        Me.grpMessageList.Controls.Add(Me.cmbCoverTableFontSize)
        Me.grpMessageList.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.grpMessageList.Location = New System.Drawing.Point(10, 501)
        Me.grpMessageList.Name = "grpMessageList"
        Me.grpMessageList.Size = New System.Drawing.Size(769, 46)
        Me.grpMessageList.TabIndex = 26
        Me.grpMessageList.TabStop = False
        Me.grpMessageList.Text = "Message list"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(185, 13)
        Me.Label1.TabIndex = 50
        Me.Label1.Text = "Font size for Cover page  message list"
        '
        'cmbCoverTableFontSize
        '
        Me.cmbCoverTableFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCoverTableFontSize.FormattingEnabled = True
        Me.cmbCoverTableFontSize.Items.AddRange(New Object() {"Auto", "8", "10", "12", "14"})
        Me.cmbCoverTableFontSize.Location = New System.Drawing.Point(225, 13)
        Me.cmbCoverTableFontSize.Name = "cmbCoverTableFontSize"
        Me.cmbCoverTableFontSize.Size = New System.Drawing.Size(62, 21)
        Me.cmbCoverTableFontSize.TabIndex = 49
        '
        'panSpacer2
        '
        Me.panSpacer2.Dock = System.Windows.Forms.DockStyle.Top
        Me.panSpacer2.Location = New System.Drawing.Point(10, 316)
        Me.panSpacer2.Name = "panSpacer2"
        Me.panSpacer2.Size = New System.Drawing.Size(769, 15)
        Me.panSpacer2.TabIndex = 25
        '
        'grpTitle
        '
        Me.grpTitle.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me.grpTitle.BackColor = System.Drawing.Color.Transparent
        Me.grpTitle.Controls.Add(Me.TitleTableLayoutPanel)
        Me.grpTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpTitle.Location = New System.Drawing.Point(10, 199)
        Me.grpTitle.Margin = New System.Windows.Forms.Padding(3, 30, 3, 30)
        Me.grpTitle.Name = "grpTitle"
        Me.grpTitle.Padding = New System.Windows.Forms.Padding(2)
        Me.grpTitle.Size = New System.Drawing.Size(769, 117)
        Me.grpTitle.TabIndex = 22
        Me.grpTitle.TabStop = False
        Me.grpTitle.Text = "Title"
        '
        'TitleTableLayoutPanel
        '
        Me.TitleTableLayoutPanel.ColumnCount = 3
        Me.TitleTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 179.0!))
        Me.TitleTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TitleTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 118.0!))
        Me.TitleTableLayoutPanel.Controls.Add(Me.optUseEmailSubjectAsTitle, 0, 2)
        Me.TitleTableLayoutPanel.Controls.Add(Me.optUseDefaultTitle, 0, 0)
        Me.TitleTableLayoutPanel.Controls.Add(Me.txtUserDefinedTitle, 1, 1)
        Me.TitleTableLayoutPanel.Controls.Add(Me.lblDefaultTitle, 1, 0)
        Me.TitleTableLayoutPanel.Controls.Add(Me.optUserDefinedTitle, 0, 1)
        Me.TitleTableLayoutPanel.Controls.Add(Me.btnPasteEmailSubject, 2, 1)
        Me.TitleTableLayoutPanel.Controls.Add(Me.lblEmailSubject, 1, 2)
        Me.TitleTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TitleTableLayoutPanel.Location = New System.Drawing.Point(2, 15)
        Me.TitleTableLayoutPanel.Name = "TitleTableLayoutPanel"
        Me.TitleTableLayoutPanel.RowCount = 3
        Me.TitleTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TitleTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TitleTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TitleTableLayoutPanel.Size = New System.Drawing.Size(765, 100)
        Me.TitleTableLayoutPanel.TabIndex = 11
        '
        'optUseEmailSubjectAsTitle
        '
        Me.optUseEmailSubjectAsTitle.AutoSize = True
        Me.optUseEmailSubjectAsTitle.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optUseEmailSubjectAsTitle.Location = New System.Drawing.Point(3, 69)
        Me.optUseEmailSubjectAsTitle.Name = "optUseEmailSubjectAsTitle"
        Me.optUseEmailSubjectAsTitle.Size = New System.Drawing.Size(161, 21)
        Me.optUseEmailSubjectAsTitle.TabIndex = 11
        Me.optUseEmailSubjectAsTitle.TabStop = True
        Me.optUseEmailSubjectAsTitle.Text = "Use email's subject line"
        Me.optUseEmailSubjectAsTitle.UseVisualStyleBackColor = True
        '
        'optUseDefaultTitle
        '
        Me.optUseDefaultTitle.AutoSize = True
        Me.optUseDefaultTitle.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optUseDefaultTitle.Location = New System.Drawing.Point(3, 3)
        Me.optUseDefaultTitle.Name = "optUseDefaultTitle"
        Me.optUseDefaultTitle.Size = New System.Drawing.Size(117, 21)
        Me.optUseDefaultTitle.TabIndex = 7
        Me.optUseDefaultTitle.TabStop = True
        Me.optUseDefaultTitle.Text = "Use default title"
        Me.optUseDefaultTitle.UseVisualStyleBackColor = True
        '
        'txtUserDefinedTitle
        '
        Me.txtUserDefinedTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtUserDefinedTitle.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUserDefinedTitle.Location = New System.Drawing.Point(182, 36)
        Me.txtUserDefinedTitle.Name = "txtUserDefinedTitle"
        Me.txtUserDefinedTitle.Size = New System.Drawing.Size(462, 25)
        Me.txtUserDefinedTitle.TabIndex = 10
        Me.txtUserDefinedTitle.TabStop = False
        '
        'lblDefaultTitle
        '
        Me.lblDefaultTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblDefaultTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDefaultTitle.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDefaultTitle.Location = New System.Drawing.Point(182, 0)
        Me.lblDefaultTitle.Name = "lblDefaultTitle"
        Me.lblDefaultTitle.Size = New System.Drawing.Size(462, 33)
        Me.lblDefaultTitle.TabIndex = 9
        Me.lblDefaultTitle.Text = _DefaultTitle
        '
        'optUserDefinedTitle
        '
        Me.optUserDefinedTitle.AutoSize = True
        Me.optUserDefinedTitle.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optUserDefinedTitle.Location = New System.Drawing.Point(3, 36)
        Me.optUserDefinedTitle.Name = "optUserDefinedTitle"
        Me.optUserDefinedTitle.Size = New System.Drawing.Size(88, 21)
        Me.optUserDefinedTitle.TabIndex = 8
        Me.optUserDefinedTitle.TabStop = True
        Me.optUserDefinedTitle.Text = "Define title"
        Me.optUserDefinedTitle.UseVisualStyleBackColor = True
        '
        'btnPasteEmailSubject
        '
        Me.btnPasteEmailSubject.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnPasteEmailSubject.Location = New System.Drawing.Point(650, 36)
        Me.btnPasteEmailSubject.Name = "btnPasteEmailSubject"
        Me.btnPasteEmailSubject.Size = New System.Drawing.Size(112, 27)
        Me.btnPasteEmailSubject.TabIndex = 13
        Me.btnPasteEmailSubject.Text = "&Paste email subject"
        Me.btnPasteEmailSubject.UseVisualStyleBackColor = True
        '
        'lblEmailSubject
        '
        Me.lblEmailSubject.Font = New System.Drawing.Font("Segoe UI", 9.75!)
        Me.lblEmailSubject.Location = New System.Drawing.Point(182, 69)
        Me.lblEmailSubject.Margin = New System.Windows.Forms.Padding(3)
        Me.lblEmailSubject.Name = "lblEmailSubject"
        Me.lblEmailSubject.Size = New System.Drawing.Size(397, 19)
        Me.lblEmailSubject.TabIndex = 12
        Me.lblEmailSubject.Text = "lblEmailSubject"
        '
        'panSpacer1
        '
        Me.panSpacer1.Dock = System.Windows.Forms.DockStyle.Top
        Me.panSpacer1.Location = New System.Drawing.Point(10, 184)
        Me.panSpacer1.Name = "panSpacer1"
        Me.panSpacer1.Size = New System.Drawing.Size(769, 15)
        Me.panSpacer1.TabIndex = 24
        '
        'panShowCompanyName
        '
        Me.panShowCompanyName.Controls.Add(Me.txtCompanyName)
        Me.panShowCompanyName.Controls.Add(Me.chkShowCompanyName)
        Me.panShowCompanyName.Dock = System.Windows.Forms.DockStyle.Top
        Me.panShowCompanyName.Location = New System.Drawing.Point(10, 156)
        Me.panShowCompanyName.Name = "panShowCompanyName"
        Me.panShowCompanyName.Size = New System.Drawing.Size(769, 28)
        Me.panShowCompanyName.TabIndex = 21
        '
        'txtCompanyName
        '
        Me.txtCompanyName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCompanyName.Location = New System.Drawing.Point(282, 4)
        Me.txtCompanyName.Name = "txtCompanyName"
        Me.txtCompanyName.Size = New System.Drawing.Size(482, 20)
        Me.txtCompanyName.TabIndex = 7
        '
        'chkShowCompanyName
        '
        Me.chkShowCompanyName.AutoSize = True
        Me.chkShowCompanyName.Location = New System.Drawing.Point(3, 6)
        Me.chkShowCompanyName.Name = "chkShowCompanyName"
        Me.chkShowCompanyName.Size = New System.Drawing.Size(251, 17)
        Me.chkShowCompanyName.TabIndex = 6
        Me.chkShowCompanyName.Text = "Show company or professional name above title"
        Me.chkShowCompanyName.UseVisualStyleBackColor = True
        '
        'lblHeadings
        '
        Me.lblHeadings.BackColor = System.Drawing.Color.Transparent
        Me.lblHeadings.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblHeadings.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeadings.Location = New System.Drawing.Point(10, 45)
        Me.lblHeadings.Name = "lblHeadings"
        Me.lblHeadings.Size = New System.Drawing.Size(769, 111)
        Me.lblHeadings.TabIndex = 20
        Me.lblHeadings.Text = "lblHeadings"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.BackColor = System.Drawing.Color.Transparent
        Me.Label25.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label25.Font = New System.Drawing.Font("Segoe UI", 21.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle))
        Me.Label25.ForeColor = System.Drawing.Color.DimGray
        Me.Label25.Location = New System.Drawing.Point(10, 0)
        Me.Label25.Margin = New System.Windows.Forms.Padding(3)
        Me.Label25.Name = "Label25"
        Me.Label25.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.Label25.Size = New System.Drawing.Size(304, 45)
        Me.Label25.TabIndex = 4
        Me.Label25.Text = "Cover Page Headings"
        '
        'tabPreview
        '
        Me.tabPreview.Controls.Add(Me.Panel7)
        Me.tabPreview.Controls.Add(Me.lblPreview)
        Me.tabPreview.Controls.Add(Me.Label30)
        Me.tabPreview.ImageIndex = 7
        Me.tabPreview.Location = New System.Drawing.Point(254, 4)
        Me.tabPreview.Name = "tabPreview"
        Me.tabPreview.Padding = New System.Windows.Forms.Padding(10)
        Me.tabPreview.Size = New System.Drawing.Size(789, 557)
        Me.tabPreview.TabIndex = 6
        Me.tabPreview.Text = "6.Preview selections"
        Me.tabPreview.ToolTipText = "Preview what your selections will look like"
        Me.tabPreview.UseVisualStyleBackColor = True
        '
        'Panel7
        '
        Me.Panel7.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Panel7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel7.Controls.Add(Me.WebBrowserForPreview)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel7.Location = New System.Drawing.Point(10, 204)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Padding = New System.Windows.Forms.Padding(5)
        Me.Panel7.Size = New System.Drawing.Size(769, 343)
        Me.Panel7.TabIndex = 21
        '
        'WebBrowserForPreview
        '
        Me.WebBrowserForPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowserForPreview.IsWebBrowserContextMenuEnabled = False
        Me.WebBrowserForPreview.Location = New System.Drawing.Point(5, 5)
        Me.WebBrowserForPreview.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowserForPreview.Name = "WebBrowserForPreview"
        Me.WebBrowserForPreview.Size = New System.Drawing.Size(757, 331)
        Me.WebBrowserForPreview.TabIndex = 20
        Me.WebBrowserForPreview.Url = New System.Uri("", System.UriKind.Relative)
        Me.WebBrowserForPreview.WebBrowserShortcutsEnabled = False
        '
        'lblPreview
        '
        Me.lblPreview.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblPreview.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPreview.Location = New System.Drawing.Point(10, 73)
        Me.lblPreview.Name = "lblPreview"
        Me.lblPreview.Size = New System.Drawing.Size(769, 131)
        Me.lblPreview.TabIndex = 4
        Me.lblPreview.Text = "lblPreview"
        '
        'Label30
        '
        Me.Label30.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label30.Font = New System.Drawing.Font("Segoe UI", 21.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle))
        Me.Label30.ForeColor = System.Drawing.Color.DimGray
        Me.Label30.Location = New System.Drawing.Point(10, 10)
        Me.Label30.Margin = New System.Windows.Forms.Padding(3)
        Me.Label30.Name = "Label30"
        Me.Label30.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.Label30.Size = New System.Drawing.Size(769, 63)
        Me.Label30.TabIndex = 3
        Me.Label30.Text = "Preview"
        '
        'tabOutput
        '
        Me.tabOutput.Controls.Add(Me.lblOutputFeedback)
        Me.tabOutput.Controls.Add(Me.grpOutput)
        Me.tabOutput.Controls.Add(Me.grpFileOrganisation)
        Me.tabOutput.Controls.Add(Me.chkKeepFormOpen)
        Me.tabOutput.Controls.Add(Me.Label5)
        Me.tabOutput.Controls.Add(Me.Label4)
        Me.tabOutput.Controls.Add(Me.WebBrowserForPrinting)
        Me.tabOutput.Controls.Add(Me.btnRegister)
        Me.tabOutput.ImageIndex = 1
        Me.tabOutput.Location = New System.Drawing.Point(254, 4)
        Me.tabOutput.Name = "tabOutput"
        Me.tabOutput.Padding = New System.Windows.Forms.Padding(10)
        Me.tabOutput.Size = New System.Drawing.Size(789, 557)
        Me.tabOutput.TabIndex = 12
        Me.tabOutput.Text = "7. Output"
        Me.tabOutput.ToolTipText = "Set output options and create output documents"
        Me.tabOutput.UseVisualStyleBackColor = True
        '
        'lblOutputFeedback
        '
        Me.lblOutputFeedback.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblOutputFeedback.BackColor = System.Drawing.Color.DarkOrange
        Me.lblOutputFeedback.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOutputFeedback.Location = New System.Drawing.Point(9, 486)
        Me.lblOutputFeedback.Name = "lblOutputFeedback"
        Me.lblOutputFeedback.Size = New System.Drawing.Size(772, 40)
        Me.lblOutputFeedback.TabIndex = 60
        Me.lblOutputFeedback.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'grpOutput
        '
        Me.grpOutput.Controls.Add(Me.chkShowPageSetup)
        Me.grpOutput.Controls.Add(Me.lblCurrentPrinter)
        Me.grpOutput.Controls.Add(Me.chkPrintAttachments)
        Me.grpOutput.Controls.Add(Me.chkShowPrintDialog)
        Me.grpOutput.Controls.Add(Me.btnPrint)
        Me.grpOutput.Location = New System.Drawing.Point(13, 162)
        Me.grpOutput.Name = "grpOutput"
        Me.grpOutput.Size = New System.Drawing.Size(196, 235)
        Me.grpOutput.TabIndex = 58
        Me.grpOutput.TabStop = False
        Me.grpOutput.Text = "Print"
        '
        'chkShowPageSetup
        '
        Me.chkShowPageSetup.AutoSize = True
        Me.chkShowPageSetup.Location = New System.Drawing.Point(44, 66)
        Me.chkShowPageSetup.Name = "chkShowPageSetup"
        Me.chkShowPageSetup.Size = New System.Drawing.Size(145, 17)
        Me.chkShowPageSetup.TabIndex = 61
        Me.chkShowPageSetup.Text = "Show Page Setup Dialog"
        Me.chkShowPageSetup.UseVisualStyleBackColor = True
        '
        'lblCurrentPrinter
        '
        Me.lblCurrentPrinter.AutoSize = True
        Me.lblCurrentPrinter.Location = New System.Drawing.Point(6, 20)
        Me.lblCurrentPrinter.Name = "lblCurrentPrinter"
        Me.lblCurrentPrinter.Size = New System.Drawing.Size(81, 13)
        Me.lblCurrentPrinter.TabIndex = 60
        Me.lblCurrentPrinter.Text = "lblCurrentPrinter"
        '
        'chkPrintAttachments
        '
        Me.chkPrintAttachments.AutoSize = True
        Me.chkPrintAttachments.Location = New System.Drawing.Point(44, 40)
        Me.chkPrintAttachments.Name = "chkPrintAttachments"
        Me.chkPrintAttachments.Size = New System.Drawing.Size(106, 17)
        Me.chkPrintAttachments.TabIndex = 59
        Me.chkPrintAttachments.Text = "PrintAttachments"
        Me.chkPrintAttachments.UseVisualStyleBackColor = True
        '
        'chkShowPrintDialog
        '
        Me.chkShowPrintDialog.AutoSize = True
        Me.chkShowPrintDialog.Location = New System.Drawing.Point(44, 94)
        Me.chkShowPrintDialog.Name = "chkShowPrintDialog"
        Me.chkShowPrintDialog.Size = New System.Drawing.Size(119, 17)
        Me.chkShowPrintDialog.TabIndex = 58
        Me.chkShowPrintDialog.Text = "Show Printer Dialog"
        Me.chkShowPrintDialog.UseVisualStyleBackColor = True
        '
        'btnPrint
        '
        Me.btnPrint.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPrint.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPrint.ImageIndex = 1
        Me.btnPrint.ImageList = Me.ImageList32
        Me.btnPrint.Location = New System.Drawing.Point(44, 169)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Padding = New System.Windows.Forms.Padding(20, 0, 20, 0)
        Me.btnPrint.Size = New System.Drawing.Size(132, 53)
        Me.btnPrint.TabIndex = 54
        Me.btnPrint.Text = "&Print"
        Me.btnPrint.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'grpFileOrganisation
        '
        Me.grpFileOrganisation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpFileOrganisation.Controls.Add(Me.chkIncludeAttachmentsInDocument)
        Me.grpFileOrganisation.Controls.Add(Me.cmboFileNameFormat)
        Me.grpFileOrganisation.Controls.Add(Me.lblFileNameFormat)
        Me.grpFileOrganisation.Controls.Add(Me.cmboCSV)
        Me.grpFileOrganisation.Controls.Add(Me.chkCSV)
        Me.grpFileOrganisation.Controls.Add(Me.optMultipleDocuments)
        Me.grpFileOrganisation.Controls.Add(Me.btnWord)
        Me.grpFileOrganisation.Controls.Add(Me.optSingleDocument)
        Me.grpFileOrganisation.Controls.Add(Me.btnHTML)
        Me.grpFileOrganisation.Controls.Add(Me.btnPDF)
        Me.grpFileOrganisation.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpFileOrganisation.Location = New System.Drawing.Point(215, 162)
        Me.grpFileOrganisation.Name = "grpFileOrganisation"
        Me.grpFileOrganisation.Size = New System.Drawing.Size(564, 235)
        Me.grpFileOrganisation.TabIndex = 61
        Me.grpFileOrganisation.TabStop = False
        Me.grpFileOrganisation.Text = "Files"
        '
        'chkIncludeAttachmentsInDocument
        '
        Me.chkIncludeAttachmentsInDocument.AutoSize = True
        Me.chkIncludeAttachmentsInDocument.Location = New System.Drawing.Point(21, 130)
        Me.chkIncludeAttachmentsInDocument.Name = "chkIncludeAttachmentsInDocument"
        Me.chkIncludeAttachmentsInDocument.Size = New System.Drawing.Size(467, 19)
        Me.chkIncludeAttachmentsInDocument.TabIndex = 0
        Me.chkIncludeAttachmentsInDocument.Text = "Include within document(s) the attachments marked as selected on the Grid page"
        Me.chkIncludeAttachmentsInDocument.UseVisualStyleBackColor = True
        '
        'cmboFileNameFormat
        '
        Me.cmboFileNameFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmboFileNameFormat.FormattingEnabled = True
        Me.cmboFileNameFormat.Location = New System.Drawing.Point(209, 75)
        Me.cmboFileNameFormat.Name = "cmboFileNameFormat"
        Me.cmboFileNameFormat.Size = New System.Drawing.Size(240, 23)
        Me.cmboFileNameFormat.TabIndex = 61
        '
        'lblFileNameFormat
        '
        Me.lblFileNameFormat.AutoSize = True
        Me.lblFileNameFormat.Location = New System.Drawing.Point(39, 78)
        Me.lblFileNameFormat.Name = "lblFileNameFormat"
        Me.lblFileNameFormat.Size = New System.Drawing.Size(123, 15)
        Me.lblFileNameFormat.TabIndex = 60
        Me.lblFileNameFormat.Text = "Format for file names"
        '
        'cmboCSV
        '
        Me.cmboCSV.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmboCSV.FormattingEnabled = True
        Me.cmboCSV.Location = New System.Drawing.Point(209, 100)
        Me.cmboCSV.Name = "cmboCSV"
        Me.cmboCSV.Size = New System.Drawing.Size(240, 23)
        Me.cmboCSV.TabIndex = 59
        Me.cmboCSV.Visible = False
        '
        'chkCSV
        '
        Me.chkCSV.AutoSize = True
        Me.chkCSV.Location = New System.Drawing.Point(21, 102)
        Me.chkCSV.Name = "chkCSV"
        Me.chkCSV.Size = New System.Drawing.Size(182, 19)
        Me.chkCSV.TabIndex = 58
        Me.chkCSV.Text = "Create message list CSV file "
        Me.chkCSV.UseVisualStyleBackColor = True
        Me.chkCSV.Visible = False
        '
        'optMultipleDocuments
        '
        Me.optMultipleDocuments.AutoSize = True
        Me.optMultipleDocuments.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optMultipleDocuments.Location = New System.Drawing.Point(21, 49)
        Me.optMultipleDocuments.Name = "optMultipleDocuments"
        Me.optMultipleDocuments.Size = New System.Drawing.Size(403, 20)
        Me.optMultipleDocuments.TabIndex = 1
        Me.optMultipleDocuments.Text = "Create a separate file for each selected message or attachment"
        Me.optMultipleDocuments.UseVisualStyleBackColor = True
        '
        'btnWord
        '
        Me.btnWord.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnWord.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnWord.ImageIndex = 0
        Me.btnWord.ImageList = Me.ImageList32
        Me.btnWord.Location = New System.Drawing.Point(317, 175)
        Me.btnWord.Name = "btnWord"
        Me.btnWord.Padding = New System.Windows.Forms.Padding(10, 0, 20, 0)
        Me.btnWord.Size = New System.Drawing.Size(132, 47)
        Me.btnWord.TabIndex = 57
        Me.btnWord.Text = "&Word"
        Me.btnWord.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnWord.UseVisualStyleBackColor = True
        '
        'optSingleDocument
        '
        Me.optSingleDocument.AutoSize = True
        Me.optSingleDocument.Checked = True
        Me.optSingleDocument.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optSingleDocument.Location = New System.Drawing.Point(21, 20)
        Me.optSingleDocument.Name = "optSingleDocument"
        Me.optSingleDocument.Size = New System.Drawing.Size(373, 20)
        Me.optSingleDocument.TabIndex = 0
        Me.optSingleDocument.TabStop = True
        Me.optSingleDocument.Text = "Create a single document with all  the content in a single file"
        Me.optSingleDocument.UseVisualStyleBackColor = True
        '
        'btnHTML
        '
        Me.btnHTML.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnHTML.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHTML.ImageIndex = 9
        Me.btnHTML.ImageList = Me.ImageList32
        Me.btnHTML.Location = New System.Drawing.Point(21, 175)
        Me.btnHTML.Name = "btnHTML"
        Me.btnHTML.Padding = New System.Windows.Forms.Padding(10, 0, 20, 0)
        Me.btnHTML.Size = New System.Drawing.Size(132, 47)
        Me.btnHTML.TabIndex = 55
        Me.btnHTML.Text = "&HTML"
        Me.btnHTML.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnHTML.UseVisualStyleBackColor = True
        '
        'btnPDF
        '
        Me.btnPDF.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPDF.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPDF.ImageIndex = 10
        Me.btnPDF.ImageList = Me.ImageList32
        Me.btnPDF.Location = New System.Drawing.Point(168, 175)
        Me.btnPDF.Name = "btnPDF"
        Me.btnPDF.Padding = New System.Windows.Forms.Padding(20, 0, 20, 0)
        Me.btnPDF.Size = New System.Drawing.Size(132, 47)
        Me.btnPDF.TabIndex = 56
        Me.btnPDF.Text = "P&DF"
        Me.btnPDF.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnPDF.UseVisualStyleBackColor = True
        '
        'chkKeepFormOpen
        '
        Me.chkKeepFormOpen.AutoSize = True
        Me.chkKeepFormOpen.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkKeepFormOpen.Location = New System.Drawing.Point(13, 534)
        Me.chkKeepFormOpen.Name = "chkKeepFormOpen"
        Me.chkKeepFormOpen.Size = New System.Drawing.Size(244, 20)
        Me.chkKeepFormOpen.TabIndex = 53
        Me.chkKeepFormOpen.Text = "Keep this form open after processing"
        Me.chkKeepFormOpen.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(10, 77)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(769, 24)
        Me.Label5.TabIndex = 49
        Me.Label5.Text = "Print for Trial has a range of options designed to produce both paper and screen-b" &
    "ased output."
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 21.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle))
        Me.Label4.ForeColor = System.Drawing.Color.DimGray
        Me.Label4.Location = New System.Drawing.Point(10, 10)
        Me.Label4.Margin = New System.Windows.Forms.Padding(3)
        Me.Label4.Name = "Label4"
        Me.Label4.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.Label4.Size = New System.Drawing.Size(769, 67)
        Me.Label4.TabIndex = 47
        Me.Label4.Text = "Output"
        '
        'WebBrowserForPrinting
        '
        Me.WebBrowserForPrinting.Location = New System.Drawing.Point(950, 438)
        Me.WebBrowserForPrinting.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowserForPrinting.Name = "WebBrowserForPrinting"
        Me.WebBrowserForPrinting.Size = New System.Drawing.Size(124, 25)
        Me.WebBrowserForPrinting.TabIndex = 62
        Me.WebBrowserForPrinting.Visible = False
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(61, 4)
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.Location = New System.Drawing.Point(77, 14)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(106, 23)
        Me.btnHelp.TabIndex = 2
        Me.btnHelp.Text = "&Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'btnCopy
        '
        Me.btnCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCopy.Location = New System.Drawing.Point(338, 11)
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.Size = New System.Drawing.Size(347, 29)
        Me.btnCopy.TabIndex = 21
        Me.btnCopy.Text = "Copy to clipboad as HTML (can be pasted into Word)"
        Me.btnCopy.UseVisualStyleBackColor = True
        Me.btnCopy.Visible = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.chkTabsOnLeft)
        Me.Panel2.Controls.Add(Me.btnHelp)
        Me.Panel2.Controls.Add(Me.btnCopy)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 565)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1047, 52)
        Me.Panel2.TabIndex = 22
        '
        'chkTabsOnLeft
        '
        Me.chkTabsOnLeft.AutoSize = True
        Me.chkTabsOnLeft.Checked = True
        Me.chkTabsOnLeft.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkTabsOnLeft.Location = New System.Drawing.Point(951, 18)
        Me.chkTabsOnLeft.Name = "chkTabsOnLeft"
        Me.chkTabsOnLeft.Size = New System.Drawing.Size(82, 17)
        Me.chkTabsOnLeft.TabIndex = 22
        Me.chkTabsOnLeft.Text = "Tabs on left"
        Me.chkTabsOnLeft.UseVisualStyleBackColor = True
        '
        'btnHelpsplitting
        '
        Me.btnHelpsplitting.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnHelpsplitting.Location = New System.Drawing.Point(560, 18)
        Me.btnHelpsplitting.Name = "btnHelpsplitting"
        Me.btnHelpsplitting.Size = New System.Drawing.Size(216, 28)
        Me.btnHelpsplitting.TabIndex = 20
        Me.btnHelpsplitting.Text = "How messages are split"
        Me.btnHelpsplitting.UseVisualStyleBackColor = True
        '
        'btnRegister
        '
        Me.btnRegister.Location = New System.Drawing.Point(9, 445)
        Me.btnRegister.Name = "btnRegister"
        Me.btnRegister.Size = New System.Drawing.Size(100, 35)
        Me.btnRegister.TabIndex = 63
        Me.btnRegister.Text = "&Register"
        Me.btnRegister.UseVisualStyleBackColor = True
        '
        'frmP4TMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(1047, 617)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel2)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(964, 651)
        Me.Name = "frmP4TMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Print for Trial 3   Present, print or file the messages from one or many emails " &
    "in chronological order"
        Me.TabControl1.ResumeLayout(False)
        Me.tabLoad.ResumeLayout(False)
        Me.grpCorrespondenceOverview.ResumeLayout(False)
        Me.tabSenders.ResumeLayout(False)
        Me.tabSenders.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.tabMessagesTabs.ResumeLayout(False)
        Me.tabMessagesTabs.PerformLayout()
        Me.messagesTabControl.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.tabMessagesGrid.ResumeLayout(False)
        Me.tabMessagesGrid.PerformLayout()
        Me.Panel9.ResumeLayout(False)
        Me.Panel9.PerformLayout()
        CType(Me.CorrespondenceDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CorrespondenceBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Correspondence, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel14.ResumeLayout(False)
        Me.Panel14.PerformLayout()
        Me.Panel8.ResumeLayout(False)
        Me.Panel8.PerformLayout()
        Me.tabLayout.ResumeLayout(False)
        Me.tabLayout.PerformLayout()
        Me.grpNavigation.ResumeLayout(False)
        Me.grpNavigation.PerformLayout()
        Me.grpContent.ResumeLayout(False)
        Me.grpContent.PerformLayout()
        Me.tabCoverPage.ResumeLayout(False)
        Me.tabCoverPage.PerformLayout()
        Me.grpIntroduction.ResumeLayout(False)
        Me.IntroTableLayoutPanel.ResumeLayout(False)
        Me.IntroTableLayoutPanel.PerformLayout()
        Me.grpMessageList.ResumeLayout(False)
        Me.grpMessageList.PerformLayout()
        Me.grpTitle.ResumeLayout(False)
        Me.TitleTableLayoutPanel.ResumeLayout(False)
        Me.TitleTableLayoutPanel.PerformLayout()
        Me.panShowCompanyName.ResumeLayout(False)
        Me.panShowCompanyName.PerformLayout()
        Me.tabPreview.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.tabOutput.ResumeLayout(False)
        Me.tabOutput.PerformLayout()
        Me.grpOutput.ResumeLayout(False)
        Me.grpOutput.PerformLayout()
        Me.grpFileOrganisation.ResumeLayout(False)
        Me.grpFileOrganisation.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnHelpsplitting As System.Windows.Forms.Button
    Friend WithEvents btnRegister As System.Windows.Forms.Button

End Class
