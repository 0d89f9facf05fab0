Partial Class ctlExportWizard
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlExportWizard))
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ctlTabControl = New DevComponents.DotNetBar.TabControl()
        Me.TabControlPanel4 = New DevComponents.DotNetBar.TabControlPanel()
        Me.lblFinish = New System.Windows.Forms.Label()
        Me.panelCopy = New System.Windows.Forms.Panel()
        Me.chkCopyFile = New System.Windows.Forms.CheckBox()
        Me.panelAddtoLibrary = New System.Windows.Forms.Panel()
        Me.chkAddtoLibrary = New System.Windows.Forms.CheckBox()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.lblLibrary = New System.Windows.Forms.Label()
        Me.tbPage4 = New DevComponents.DotNetBar.TabItem(Me.components)
        Me.TabControlPanel3 = New DevComponents.DotNetBar.TabControlPanel()
        Me.lblSelectNext3 = New System.Windows.Forms.Label()
        Me.gbProps = New System.Windows.Forms.GroupBox()
        Me.numComponentHeight = New System.Windows.Forms.NumericUpDown()
        Me.lblHeight = New System.Windows.Forms.Label()
        Me.txtPackageName = New System.Windows.Forms.TextBox()
        Me.txtPartNumber = New System.Windows.Forms.TextBox()
        Me.lblPackageName = New System.Windows.Forms.Label()
        Me.lblPartNumber = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.lblProps = New System.Windows.Forms.Label()
        Me.tbPage3 = New DevComponents.DotNetBar.TabItem(Me.components)
        Me.TabControlPanel2 = New DevComponents.DotNetBar.TabControlPanel()
        Me.panelListview = New System.Windows.Forms.Panel()
        Me.lblKeepout = New System.Windows.Forms.Label()
        Me.lblBoardSide = New System.Windows.Forms.Label()
        Me.lblSWFeatureTable = New System.Windows.Forms.Label()
        Me.lblIndividualHolesTable = New System.Windows.Forms.Label()
        Me.atFeatures = New DevComponents.AdvTree.AdvTree()
        Me.colFeature = New DevComponents.AdvTree.ColumnHeader()
        Me.colNewName = New DevComponents.AdvTree.ColumnHeader()
        Me.mnuContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuEmptyContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuClearSelections = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRemoveFeature = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddFeature = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.NodeConnector1 = New DevComponents.AdvTree.NodeConnector()
        Me.ElementStyle1 = New DevComponents.DotNetBar.ElementStyle()
        Me.cboKeepoutType = New System.Windows.Forms.ComboBox()
        Me.cboBoardSide = New System.Windows.Forms.ComboBox()
        Me.lblSelectNext2 = New System.Windows.Forms.Label()
        Me.optPanel = New System.Windows.Forms.Panel()
        Me.rdFeature = New System.Windows.Forms.RadioButton()
        Me.rdCreateCWX = New System.Windows.Forms.RadioButton()
        Me.rdSilhouette = New System.Windows.Forms.RadioButton()
        Me.panelText = New System.Windows.Forms.Panel()
        Me.lblBodyText = New System.Windows.Forms.Label()
        Me.tbPage2 = New DevComponents.DotNetBar.TabItem(Me.components)
        Me.TabControlPanel1 = New DevComponents.DotNetBar.TabControlPanel()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.rdBoard = New System.Windows.Forms.RadioButton()
        Me.rdElectrical = New System.Windows.Forms.RadioButton()
        Me.rdMechanical = New System.Windows.Forms.RadioButton()
        Me.lblSelectNext = New System.Windows.Forms.Label()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.lblECADtype = New System.Windows.Forms.Label()
        Me.tbPage1 = New DevComponents.DotNetBar.TabItem(Me.components)
        Me.lblBack = New System.Windows.Forms.LinkLabel()
        Me.lblNext = New System.Windows.Forms.LinkLabel()
        Me.lblFinish1 = New System.Windows.Forms.LinkLabel()
        Me.lblStartOver = New System.Windows.Forms.LinkLabel()
        Me.panelGuilde = New System.Windows.Forms.Panel()
        Me.pic6 = New System.Windows.Forms.PictureBox()
        Me.pic5 = New System.Windows.Forms.PictureBox()
        Me.pic4 = New System.Windows.Forms.PictureBox()
        Me.pic3 = New System.Windows.Forms.PictureBox()
        Me.pic2 = New System.Windows.Forms.PictureBox()
        Me.pic1 = New System.Windows.Forms.PictureBox()
        Me.lblBoardList7 = New System.Windows.Forms.Label()
        Me.lblBoardList6 = New System.Windows.Forms.Label()
        Me.lblBoardList3 = New System.Windows.Forms.Label()
        Me.lblBoardList4 = New System.Windows.Forms.Label()
        Me.lblBoardList5 = New System.Windows.Forms.Label()
        Me.lblBoardList2 = New System.Windows.Forms.Label()
        Me.lblBoardList1 = New System.Windows.Forms.Label()
        Me.lblCancel = New System.Windows.Forms.LinkLabel()
        Me.picCancel = New System.Windows.Forms.PictureBox()
        Me.picStartOver = New System.Windows.Forms.PictureBox()
        Me.picBack = New System.Windows.Forms.PictureBox()
        Me.picNext = New System.Windows.Forms.PictureBox()
        Me.picFinish1 = New System.Windows.Forms.PictureBox()
        Me.lblHoleOwner = New System.Windows.Forms.Label()
        Me.cboHoleOwner = New System.Windows.Forms.ComboBox()
        Me.lblHoleType = New System.Windows.Forms.Label()
        Me.cboHoleType = New System.Windows.Forms.ComboBox()
        Me.lblHoleAssociatedPart = New System.Windows.Forms.Label()
        Me.cboHoleAssociatedPart = New System.Windows.Forms.ComboBox()
        Me.grdEditFeatureInstances = New System.Windows.Forms.DataGridView()
        Me.CBox_ExportToCW = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.SW_Name = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CW_Name = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.New_Name = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.ctlTabControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctlTabControl.SuspendLayout()
        Me.TabControlPanel4.SuspendLayout()
        Me.panelCopy.SuspendLayout()
        Me.panelAddtoLibrary.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.TabControlPanel3.SuspendLayout()
        Me.gbProps.SuspendLayout()
        CType(Me.numComponentHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel5.SuspendLayout()
        Me.TabControlPanel2.SuspendLayout()
        Me.panelListview.SuspendLayout()
        CType(Me.atFeatures, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mnuContextMenu.SuspendLayout()
        Me.mnuEmptyContextMenu.SuspendLayout()
        Me.optPanel.SuspendLayout()
        Me.panelText.SuspendLayout()
        Me.TabControlPanel1.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.panelGuilde.SuspendLayout()
        CType(Me.pic6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picCancel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picStartOver, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBack, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picNext, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picFinish1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdEditFeatureInstances, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        If UseNewIcons Then
            Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
            Me.ImageList1.ImageSize = New System.Drawing.Size(20, 20)
            Me.ImageList1.Images.Clear()
            Try
                Me.ImageList1.Images.Add("0", DirectCast(resources.GetObject("I_CWFace_20"), System.Drawing.Image))
                Me.ImageList1.Images.Add("1", DirectCast(resources.GetObject("Extrude_20"), System.Drawing.Image))
                Me.ImageList1.Images.Add("2", DirectCast(resources.GetObject("I_CWSketch_20"), System.Drawing.Image))
                Me.ImageList1.Images.Add("3", DirectCast(resources.GetObject("I_RefGeoPlane_20"), System.Drawing.Image))
                Me.ImageList1.Images.Add("4", DirectCast(resources.GetObject("UCS_20"), System.Drawing.Image))
                Me.ImageList1.Images.Add("5", DirectCast(resources.GetObject("Cut-Extrude_20"), System.Drawing.Image))
                Me.ImageList1.Images.Add("6", DirectCast(resources.GetObject("I_HoleWizard_20"), System.Drawing.Image))
                Me.ImageList1.Images.Add("7", DirectCast(resources.GetObject("I_FeaturesLinearPattern_20"), System.Drawing.Image))
                Me.ImageList1.Images.Add("8", DirectCast(resources.GetObject("I_FeaturesCircularPattern_20"), System.Drawing.Image))
                Me.ImageList1.Images.Add("9", DirectCast(resources.GetObject("I_FeaturesSketchDrivenPattern_20"), System.Drawing.Image))
                Me.ImageList1.Images.Add("10", DirectCast(resources.GetObject("I_FeaturesCurveDrivenPattern_20"), System.Drawing.Image))
                Me.ImageList1.Images.Add("11", DirectCast(resources.GetObject("I_FeaturesSimpleHole_20"), System.Drawing.Image))
                Me.ImageList1.Images.Add("12", DirectCast(resources.GetObject("I_FeaturesChamfer_20"), System.Drawing.Image))
                Me.ImageList1.Images.Add("13", DirectCast(resources.GetObject("I_FeaturesFillet_20"), System.Drawing.Image))
                Me.ImageList1.Images.Add("14", DirectCast(resources.GetObject("I_FeaturesTableDrivenPattern_20"), System.Drawing.Image))
                Me.ImageList1.Images.Add("15", DirectCast(resources.GetObject("I_FeaturesMirrorPattern_20"), System.Drawing.Image))
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        Else
            Me.ImageList1.Images.SetKeyName(0, "Face.ico")
            Me.ImageList1.Images.SetKeyName(1, "Extrude.ico")
            Me.ImageList1.Images.SetKeyName(2, "Sketch.ico")
            Me.ImageList1.Images.SetKeyName(3, "Plane.ico")
            Me.ImageList1.Images.SetKeyName(4, "UCS.ico")
            Me.ImageList1.Images.SetKeyName(5, "Cut-Extrude.ico")
        End If
        '
        'ctlTabControl
        '
        Me.ctlTabControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ctlTabControl.BackColor = System.Drawing.Color.Transparent
        Me.ctlTabControl.CanReorderTabs = False
        Me.ctlTabControl.Controls.Add(Me.TabControlPanel2)
        Me.ctlTabControl.Controls.Add(Me.TabControlPanel1)
        Me.ctlTabControl.Controls.Add(Me.TabControlPanel4)
        Me.ctlTabControl.Controls.Add(Me.TabControlPanel3)
        Me.ctlTabControl.Location = New System.Drawing.Point(-1, 146)
        Me.ctlTabControl.Name = "ctlTabControl"
        Me.ctlTabControl.SelectedTabFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ctlTabControl.SelectedTabIndex = 0
        Me.ctlTabControl.Size = New System.Drawing.Size(331, 443)
        Me.ctlTabControl.Style = DevComponents.DotNetBar.eTabStripStyle.[Default]
        Me.ctlTabControl.TabAlignment = DevComponents.DotNetBar.eTabStripAlignment.Right
        Me.ctlTabControl.TabIndex = 53
        Me.ctlTabControl.TabLayoutType = DevComponents.DotNetBar.eTabLayoutType.FixedWithNavigationBox
        Me.ctlTabControl.Tabs.Add(Me.tbPage1)
        Me.ctlTabControl.Tabs.Add(Me.tbPage2)
        Me.ctlTabControl.Tabs.Add(Me.tbPage3)
        Me.ctlTabControl.Tabs.Add(Me.tbPage4)
        Me.ctlTabControl.TabsVisible = False
        Me.ctlTabControl.Text = "TabControl1"
        '
        'TabControlPanel4
        '
        Me.TabControlPanel4.Controls.Add(Me.lblFinish)
        Me.TabControlPanel4.Controls.Add(Me.panelCopy)
        Me.TabControlPanel4.Controls.Add(Me.panelAddtoLibrary)
        Me.TabControlPanel4.Controls.Add(Me.Panel6)
        Me.TabControlPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlPanel4.Location = New System.Drawing.Point(0, 0)
        Me.TabControlPanel4.Name = "TabControlPanel4"
        Me.TabControlPanel4.Padding = New System.Windows.Forms.Padding(1)
        Me.TabControlPanel4.Size = New System.Drawing.Size(331, 421)
        Me.TabControlPanel4.Style.BackColor1.Color = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.TabControlPanel4.Style.BackColor2.Color = System.Drawing.Color.FromArgb(CType(CType(157, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.TabControlPanel4.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.TabControlPanel4.Style.BorderColor.Color = System.Drawing.Color.FromArgb(CType(CType(146, Byte), Integer), CType(CType(165, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.TabControlPanel4.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Top) _
                    Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
        Me.TabControlPanel4.Style.GradientAngle = -90
        Me.TabControlPanel4.TabIndex = 4
        Me.TabControlPanel4.TabItem = Me.tbPage4
        '
        'lblFinish
        '
        Me.lblFinish.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFinish.AutoEllipsis = True
        Me.lblFinish.BackColor = System.Drawing.Color.Transparent
        Me.lblFinish.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFinish.Location = New System.Drawing.Point(4, 400)
        Me.lblFinish.Name = "lblFinish"
        Me.lblFinish.Size = New System.Drawing.Size(315, 19)
        Me.lblFinish.TabIndex = 56
        Me.lblFinish.Text = "Click 'Finish' to close the Wizard."
        Me.lblFinish.Visible = False
        '
        'panelCopy
        '
        Me.panelCopy.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelCopy.BackColor = System.Drawing.Color.Transparent
        Me.panelCopy.Controls.Add(Me.chkCopyFile)
        Me.panelCopy.Location = New System.Drawing.Point(3, 162)
        Me.panelCopy.Name = "panelCopy"
        Me.panelCopy.Size = New System.Drawing.Size(325, 85)
        Me.panelCopy.TabIndex = 2
        '
        'chkCopyFile
        '
        Me.chkCopyFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkCopyFile.AutoEllipsis = True
        Me.chkCopyFile.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkCopyFile.Enabled = False
        Me.chkCopyFile.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCopyFile.Location = New System.Drawing.Point(10, 9)
        Me.chkCopyFile.Name = "chkCopyFile"
        Me.chkCopyFile.Size = New System.Drawing.Size(305, 69)
        Me.chkCopyFile.TabIndex = 1
        Me.chkCopyFile.Text = "Copy this component to CircuitWorks' default 'Components' folder (xxxx)"
        Me.chkCopyFile.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkCopyFile.UseVisualStyleBackColor = True
        '
        'panelAddtoLibrary
        '
        Me.panelAddtoLibrary.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelAddtoLibrary.BackColor = System.Drawing.Color.Transparent
        Me.panelAddtoLibrary.Controls.Add(Me.chkAddtoLibrary)
        Me.panelAddtoLibrary.Location = New System.Drawing.Point(3, 99)
        Me.panelAddtoLibrary.Name = "panelAddtoLibrary"
        Me.panelAddtoLibrary.Size = New System.Drawing.Size(325, 59)
        Me.panelAddtoLibrary.TabIndex = 2
        '
        'chkAddtoLibrary
        '
        Me.chkAddtoLibrary.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkAddtoLibrary.AutoEllipsis = True
        Me.chkAddtoLibrary.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkAddtoLibrary.Checked = True
        Me.chkAddtoLibrary.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAddtoLibrary.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAddtoLibrary.Location = New System.Drawing.Point(10, 7)
        Me.chkAddtoLibrary.Name = "chkAddtoLibrary"
        Me.chkAddtoLibrary.Size = New System.Drawing.Size(308, 45)
        Me.chkAddtoLibrary.TabIndex = 0
        Me.chkAddtoLibrary.Text = "Add this component to the CircuitWorks Library"
        Me.chkAddtoLibrary.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkAddtoLibrary.UseVisualStyleBackColor = True
        '
        'Panel6
        '
        Me.Panel6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel6.BackColor = System.Drawing.Color.LemonChiffon
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel6.Controls.Add(Me.lblLibrary)
        Me.Panel6.Location = New System.Drawing.Point(3, 4)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(325, 93)
        Me.Panel6.TabIndex = 62
        '
        'lblLibrary
        '
        Me.lblLibrary.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLibrary.BackColor = System.Drawing.Color.Transparent
        Me.lblLibrary.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLibrary.Location = New System.Drawing.Point(4, 7)
        Me.lblLibrary.Name = "lblLibrary"
        Me.lblLibrary.Size = New System.Drawing.Size(312, 75)
        Me.lblLibrary.TabIndex = 50
        Me.lblLibrary.Text = "This component isn't currently in the CircuitWorks Library. Would you like to add " & _
    "it to the Library so CircuitWorks can use it in the assemblies it builds?"
        '
        'tbPage4
        '
        Me.tbPage4.AttachedControl = Me.TabControlPanel4
        Me.tbPage4.Name = "tbPage4"
        Me.tbPage4.Text = "tbPage4"
        '
        'TabControlPanel3
        '
        Me.TabControlPanel3.Controls.Add(Me.lblSelectNext3)
        Me.TabControlPanel3.Controls.Add(Me.gbProps)
        Me.TabControlPanel3.Controls.Add(Me.Panel5)
        Me.TabControlPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlPanel3.Location = New System.Drawing.Point(0, 0)
        Me.TabControlPanel3.Name = "TabControlPanel3"
        Me.TabControlPanel3.Padding = New System.Windows.Forms.Padding(1)
        Me.TabControlPanel3.Size = New System.Drawing.Size(331, 421)
        Me.TabControlPanel3.Style.BackColor1.Color = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.TabControlPanel3.Style.BackColor2.Color = System.Drawing.Color.FromArgb(CType(CType(157, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.TabControlPanel3.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.TabControlPanel3.Style.BorderColor.Color = System.Drawing.Color.FromArgb(CType(CType(146, Byte), Integer), CType(CType(165, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.TabControlPanel3.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Top) _
                    Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
        Me.TabControlPanel3.Style.GradientAngle = -90
        Me.TabControlPanel3.TabIndex = 3
        Me.TabControlPanel3.TabItem = Me.tbPage3
        '
        'lblSelectNext3
        '
        Me.lblSelectNext3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSelectNext3.AutoEllipsis = True
        Me.lblSelectNext3.BackColor = System.Drawing.Color.Transparent
        Me.lblSelectNext3.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectNext3.Location = New System.Drawing.Point(4, 400)
        Me.lblSelectNext3.Name = "lblSelectNext3"
        Me.lblSelectNext3.Size = New System.Drawing.Size(316, 20)
        Me.lblSelectNext3.TabIndex = 56
        Me.lblSelectNext3.Text = "Click 'Next' to continue."
        '
        'gbProps
        '
        Me.gbProps.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbProps.BackColor = System.Drawing.Color.Transparent
        Me.gbProps.Controls.Add(Me.numComponentHeight)
        Me.gbProps.Controls.Add(Me.lblHeight)
        Me.gbProps.Controls.Add(Me.txtPackageName)
        Me.gbProps.Controls.Add(Me.txtPartNumber)
        Me.gbProps.Controls.Add(Me.lblPackageName)
        Me.gbProps.Controls.Add(Me.lblPartNumber)
        Me.gbProps.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbProps.Location = New System.Drawing.Point(3, 103)
        Me.gbProps.Name = "gbProps"
        Me.gbProps.Size = New System.Drawing.Size(325, 179)
        Me.gbProps.TabIndex = 58
        Me.gbProps.TabStop = False
        Me.gbProps.Text = "Component Properties:"
        '
        'numComponentHeight
        '
        Me.numComponentHeight.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.numComponentHeight.DecimalPlaces = 4
        Me.numComponentHeight.Location = New System.Drawing.Point(10, 141)
        Me.numComponentHeight.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.numComponentHeight.Name = "numComponentHeight"
        Me.numComponentHeight.Size = New System.Drawing.Size(305, 22)
        Me.numComponentHeight.TabIndex = 66
        '
        'lblHeight
        '
        Me.lblHeight.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHeight.AutoEllipsis = True
        Me.lblHeight.Location = New System.Drawing.Point(10, 122)
        Me.lblHeight.Name = "lblHeight"
        Me.lblHeight.Size = New System.Drawing.Size(305, 16)
        Me.lblHeight.TabIndex = 64
        Me.lblHeight.Text = "ECAD Component Height (Inch/1000)"
        '
        'txtPackageName
        '
        Me.txtPackageName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPackageName.Location = New System.Drawing.Point(10, 45)
        Me.txtPackageName.Name = "txtPackageName"
        Me.txtPackageName.Size = New System.Drawing.Size(305, 22)
        Me.txtPackageName.TabIndex = 62
        '
        'txtPartNumber
        '
        Me.txtPartNumber.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPartNumber.Location = New System.Drawing.Point(10, 93)
        Me.txtPartNumber.Name = "txtPartNumber"
        Me.txtPartNumber.Size = New System.Drawing.Size(305, 22)
        Me.txtPartNumber.TabIndex = 59
        '
        'lblPackageName
        '
        Me.lblPackageName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPackageName.AutoEllipsis = True
        Me.lblPackageName.Location = New System.Drawing.Point(10, 26)
        Me.lblPackageName.Name = "lblPackageName"
        Me.lblPackageName.Size = New System.Drawing.Size(307, 16)
        Me.lblPackageName.TabIndex = 59
        Me.lblPackageName.Text = "ECAD Component Name: "
        '
        'lblPartNumber
        '
        Me.lblPartNumber.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPartNumber.AutoEllipsis = True
        Me.lblPartNumber.Location = New System.Drawing.Point(10, 74)
        Me.lblPartNumber.Name = "lblPartNumber"
        Me.lblPartNumber.Size = New System.Drawing.Size(305, 16)
        Me.lblPartNumber.TabIndex = 61
        Me.lblPartNumber.Text = "ECAD Part Number:"
        '
        'Panel5
        '
        Me.Panel5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel5.BackColor = System.Drawing.Color.LemonChiffon
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.lblProps)
        Me.Panel5.Location = New System.Drawing.Point(3, 4)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(325, 93)
        Me.Panel5.TabIndex = 61
        '
        'lblProps
        '
        Me.lblProps.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblProps.BackColor = System.Drawing.Color.Transparent
        Me.lblProps.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProps.Location = New System.Drawing.Point(4, 7)
        Me.lblProps.Name = "lblProps"
        Me.lblProps.Size = New System.Drawing.Size(312, 75)
        Me.lblProps.TabIndex = 50
        Me.lblProps.Text = "Define the ECAD Package Name and Part Number for this component. This informatio" & _
    "n will be saved in the component's custom properties."
        '
        'tbPage3
        '
        Me.tbPage3.AttachedControl = Me.TabControlPanel3
        Me.tbPage3.Name = "tbPage3"
        Me.tbPage3.Text = "tbPage3"
        '
        'TabControlPanel2
        '
        Me.TabControlPanel2.Controls.Add(Me.panelListview)
        Me.TabControlPanel2.Controls.Add(Me.lblSelectNext2)
        Me.TabControlPanel2.Controls.Add(Me.optPanel)
        Me.TabControlPanel2.Controls.Add(Me.panelText)
        Me.TabControlPanel2.Controls.Add(Me.lblSWFeatureTable)
        Me.TabControlPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TabControlPanel2.Name = "TabControlPanel2"
        Me.TabControlPanel2.Padding = New System.Windows.Forms.Padding(1)
        Me.TabControlPanel2.Size = New System.Drawing.Size(331, 421)
        Me.TabControlPanel2.Style.BackColor1.Color = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.TabControlPanel2.Style.BackColor2.Color = System.Drawing.Color.FromArgb(CType(CType(157, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.TabControlPanel2.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.TabControlPanel2.Style.BorderColor.Color = System.Drawing.Color.FromArgb(CType(CType(146, Byte), Integer), CType(CType(165, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.TabControlPanel2.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Top) _
                    Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
        Me.TabControlPanel2.Style.GradientAngle = -90
        Me.TabControlPanel2.TabIndex = 2
        Me.TabControlPanel2.TabItem = Me.tbPage2
        '
        'panelListview
        '
        Me.panelListview.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelListview.BackColor = System.Drawing.Color.Transparent
        Me.panelListview.Controls.Add(Me.lblKeepout)
        Me.panelListview.Controls.Add(Me.atFeatures)
        Me.panelListview.Controls.Add(Me.cboKeepoutType)
        Me.panelListview.Controls.Add(Me.lblHoleOwner)
        Me.panelListview.Controls.Add(Me.cboHoleOwner)
        Me.panelListview.Controls.Add(Me.lblHoleType)
        Me.panelListview.Controls.Add(Me.cboHoleType)
        Me.panelListview.Controls.Add(Me.lblHoleAssociatedPart)
        Me.panelListview.Controls.Add(Me.cboHoleAssociatedPart)
        Me.panelListview.Controls.Add(Me.grdEditFeatureInstances)
        Me.panelListview.Controls.Add(Me.lblIndividualHolesTable)
        Me.panelListview.Controls.Add(Me.lblBoardSide)
        Me.panelListview.Controls.Add(Me.cboBoardSide)
        Me.panelListview.Location = New System.Drawing.Point(3, 220)
        Me.panelListview.Name = "panelListview"
        Me.panelListview.Size = New System.Drawing.Size(325, 400)
        Me.panelListview.TabIndex = 63
        '
        'lblKeepout
        '
        Me.lblKeepout.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblKeepout.AutoEllipsis = True
        Me.lblKeepout.BackColor = System.Drawing.Color.Transparent
        Me.lblKeepout.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKeepout.Location = New System.Drawing.Point(4, 120)
        Me.lblKeepout.Name = "lblKeepout"
        Me.lblKeepout.Size = New System.Drawing.Size(317, 21)
        Me.lblKeepout.TabIndex = 62
        Me.lblKeepout.Text = "Keep-in/Keep-out type:"
        '
        'lblBoardSide
        '
        Me.lblBoardSide.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBoardSide.AutoEllipsis = True
        Me.lblBoardSide.BackColor = System.Drawing.Color.Transparent
        Me.lblBoardSide.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBoardSide.Location = New System.Drawing.Point(4, 181)
        Me.lblBoardSide.Name = "lblBoardSide"
        Me.lblBoardSide.Size = New System.Drawing.Size(317, 21)
        Me.lblBoardSide.TabIndex = 63
        Me.lblBoardSide.Text = "Board Side:"
        '
        'lblIndividualHolesTable
        '
        Me.lblIndividualHolesTable.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblIndividualHolesTable.AutoEllipsis = True
        Me.lblIndividualHolesTable.BackColor = System.Drawing.Color.Transparent
        Me.lblIndividualHolesTable.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIndividualHolesTable.Location = New System.Drawing.Point(4, 110)
        Me.lblIndividualHolesTable.Name = "lblIndividualHolesTable"
        Me.lblIndividualHolesTable.Size = New System.Drawing.Size(317, 21)
        Me.lblIndividualHolesTable.TabIndex = 64
        Me.lblIndividualHolesTable.Text = "Hole Instances:"
        '
        'atFeatures
        '
        Me.atFeatures.AccessibleRole = System.Windows.Forms.AccessibleRole.Outline
        Me.atFeatures.AllowDrop = True
        Me.atFeatures.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.atFeatures.BackColor = System.Drawing.SystemColors.Window
        Me.atFeatures.BackgroundStyle.Class = "TreeBorderKey"
        Me.atFeatures.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.atFeatures.CellEdit = True
        Me.atFeatures.Columns.Add(Me.colFeature)
        Me.atFeatures.Columns.Add(Me.colNewName)
        Me.atFeatures.ContextMenuStrip = Me.mnuContextMenu
        Me.atFeatures.ExpandWidth = 0
        Me.atFeatures.FullRowSelect = False
        Me.atFeatures.ImageList = Me.ImageList1
        Me.atFeatures.Indent = 0
        Me.atFeatures.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.atFeatures.Location = New System.Drawing.Point(3, 3)
        Me.atFeatures.Name = "atFeatures"
        Me.atFeatures.NodesConnector = Me.NodeConnector1
        Me.atFeatures.NodeStyle = Me.ElementStyle1
        Me.atFeatures.PathSeparator = ";"
        Me.atFeatures.SelectionPerCell = True
        Me.atFeatures.Size = New System.Drawing.Size(319, 109)
        Me.atFeatures.Styles.Add(Me.ElementStyle1)
        Me.atFeatures.TabIndex = 57
        Me.atFeatures.Text = "AdvTree1"
        '
        'colFeature
        '
        Me.colFeature.Editable = False
        Me.colFeature.Name = "colFeature"
        Me.colFeature.Text = "Board Feature"
        Me.colFeature.Width.Absolute = 150
        '
        'colNewName
        '
        Me.colNewName.Name = "colNewName"
        Me.colNewName.Text = "New Name"
        Me.colNewName.Width.Absolute = 150
        '
        'mnuContextMenu
        '
        Me.mnuContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuClearSelections, Me.mnuDelete, Me.mnuRemoveFeature, Me.mnuAddFeature})
        Me.mnuContextMenu.Name = "ContextMenuStrip1"
        Me.mnuContextMenu.Size = New System.Drawing.Size(158, 48)
        '
        'mnuClearSelections
        '
        Me.mnuClearSelections.Name = "mnuClearSelections"
        Me.mnuClearSelections.Size = New System.Drawing.Size(157, 22)
        Me.mnuClearSelections.Text = "Clear Selections"
        '
        'mnuDelete
        '
        Me.mnuDelete.Name = "mnuDelete"
        Me.mnuDelete.Size = New System.Drawing.Size(157, 22)
        Me.mnuDelete.Text = "Delete"
        '
        'mnuRemoveFeature
        '
        Me.mnuRemoveFeature.Name = "mnuRemoveFeature"
        Me.mnuRemoveFeature.Size = New System.Drawing.Size(157, 22)
        Me.mnuRemoveFeature.Text = "Remove Feature From Export"
        '
        'mnuAddFeature
        '
        Me.mnuAddFeature.Enabled = False
        Me.mnuAddFeature.Name = "mnuAddFeature"
        Me.mnuAddFeature.Size = New System.Drawing.Size(157, 22)
        Me.mnuAddFeature.Text = "Add Feature To Export"
        '
        'NodeConnector1
        '
        Me.NodeConnector1.LineColor = System.Drawing.SystemColors.ControlText
        '
        'ElementStyle1
        '
        Me.ElementStyle1.Class = ""
        Me.ElementStyle1.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ElementStyle1.Name = "ElementStyle1"
        Me.ElementStyle1.TextColor = System.Drawing.SystemColors.ControlText
        '
        'cboKeepoutType
        '
        Me.cboKeepoutType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboKeepoutType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboKeepoutType.FormattingEnabled = True
        Me.cboKeepoutType.Location = New System.Drawing.Point(3, 144)
        Me.cboKeepoutType.Name = "cboKeepoutType"
        Me.cboKeepoutType.Size = New System.Drawing.Size(318, 21)
        Me.cboKeepoutType.TabIndex = 59
        '
        'cboBoardSide
        '
        Me.cboBoardSide.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboBoardSide.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBoardSide.FormattingEnabled = True
        Me.cboBoardSide.Location = New System.Drawing.Point(3, 205)
        Me.cboBoardSide.Name = "cboBoardSide"
        Me.cboBoardSide.Size = New System.Drawing.Size(318, 21)
        Me.cboBoardSide.TabIndex = 60
        '
        'lblHoleOwner
        '
        Me.lblHoleOwner.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblHoleOwner.AutoEllipsis = True
        Me.lblHoleOwner.BackColor = System.Drawing.Color.Transparent
        Me.lblHoleOwner.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHoleOwner.Location = New System.Drawing.Point(2, 135)
        Me.lblHoleOwner.Name = "lblHoleOwner"
        Me.lblHoleOwner.Size = New System.Drawing.Size(120, 21)
        Me.lblHoleOwner.TabIndex = 62
        Me.lblHoleOwner.Text = "Hole owner:"
        '
        'cboHoleOwner
        '
        Me.cboHoleOwner.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cboHoleOwner.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboHoleOwner.FormattingEnabled = True
        Me.cboHoleOwner.Location = New System.Drawing.Point(125, 135)
        Me.cboHoleOwner.Name = "cboHoleOwner"
        Me.cboHoleOwner.Size = New System.Drawing.Size(150, 21)
        Me.cboHoleOwner.TabIndex = 60
        '
        'lblHoleType
        '
        Me.lblHoleType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblHoleType.AutoEllipsis = True
        Me.lblHoleType.BackColor = System.Drawing.Color.Transparent
        Me.lblHoleType.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHoleType.Location = New System.Drawing.Point(2, 161)
        Me.lblHoleType.Name = "lblHoleType"
        Me.lblHoleType.Size = New System.Drawing.Size(120, 21)
        Me.lblHoleType.TabIndex = 62
        Me.lblHoleType.Text = "Hole type:"
        '
        'cboHoleType
        '
        Me.cboHoleType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cboHoleType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboHoleType.FormattingEnabled = True
        Me.cboHoleType.Location = New System.Drawing.Point(125, 161)
        Me.cboHoleType.Name = "cboHoleType"
        Me.cboHoleType.Size = New System.Drawing.Size(150, 21)
        Me.cboHoleType.TabIndex = 60
        '
        'lblHoleAssociatedPart
        '
        Me.lblHoleAssociatedPart.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblHoleAssociatedPart.AutoEllipsis = True
        Me.lblHoleAssociatedPart.BackColor = System.Drawing.Color.Transparent
        Me.lblHoleAssociatedPart.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHoleAssociatedPart.Location = New System.Drawing.Point(2, 187)
        Me.lblHoleAssociatedPart.Name = "lblHoleAssociatedPart"
        Me.lblHoleAssociatedPart.Size = New System.Drawing.Size(120, 21)
        Me.lblHoleAssociatedPart.TabIndex = 62
        Me.lblHoleAssociatedPart.Text = "Hole associated part:"
        '
        'cboHoleAssociatedPart
        '
        Me.cboHoleAssociatedPart.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cboHoleAssociatedPart.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboHoleAssociatedPart.FormattingEnabled = True
        Me.cboHoleAssociatedPart.Location = New System.Drawing.Point(125, 187)
        Me.cboHoleAssociatedPart.Name = "cboHoleAssociatedPart"
        Me.cboHoleAssociatedPart.Size = New System.Drawing.Size(150, 21)
        Me.cboHoleAssociatedPart.TabIndex = 60
        '
        'grdEditFeatureInstances
        '
        Me.grdEditFeatureInstances.AllowUserToAddRows = False
        Me.grdEditFeatureInstances.AllowUserToDeleteRows = False
        Me.grdEditFeatureInstances.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdEditFeatureInstances.BackgroundColor = System.Drawing.SystemColors.HighlightText
        Me.grdEditFeatureInstances.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.CBox_ExportToCW, Me.SW_Name, Me.CW_Name, Me.New_Name})
        Me.grdEditFeatureInstances.Location = New System.Drawing.Point(2, 215)
        Me.grdEditFeatureInstances.Name = "grdEditFeatureInstances"
        Me.grdEditFeatureInstances.RowHeadersVisible = False
        Me.grdEditFeatureInstances.RowTemplate.Height = 23
        Me.grdEditFeatureInstances.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdEditFeatureInstances.Size = New System.Drawing.Size(320, 250)
        Me.grdEditFeatureInstances.TabIndex = 66
        Me.grdEditFeatureInstances.ContextMenuStrip = Me.mnuEmptyContextMenu
        '
        'lblSelectNext2
        '
        Me.lblSelectNext2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSelectNext2.AutoEllipsis = True
        Me.lblSelectNext2.BackColor = System.Drawing.Color.Transparent
        Me.lblSelectNext2.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectNext2.Location = New System.Drawing.Point(4, 400)
        Me.lblSelectNext2.Name = "lblSelectNext2"
        Me.lblSelectNext2.Size = New System.Drawing.Size(324, 25)
        Me.lblSelectNext2.TabIndex = 56
        Me.lblSelectNext2.Text = "Click 'Next' to continue."
        '
        'optPanel
        '
        Me.optPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optPanel.BackColor = System.Drawing.Color.Transparent
        Me.optPanel.Controls.Add(Me.rdFeature)
        Me.optPanel.Controls.Add(Me.rdCreateCWX)
        Me.optPanel.Controls.Add(Me.rdSilhouette)
        Me.optPanel.Location = New System.Drawing.Point(3, 125)
        Me.optPanel.Name = "optPanel"
        Me.optPanel.Size = New System.Drawing.Size(325, 80)
        Me.optPanel.TabIndex = 59
        '
        'rdFeature
        '
        Me.rdFeature.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rdFeature.AutoEllipsis = True
        Me.rdFeature.BackColor = System.Drawing.Color.Transparent
        Me.rdFeature.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdFeature.Location = New System.Drawing.Point(8, 61)
        Me.rdFeature.Name = "rdFeature"
        Me.rdFeature.Size = New System.Drawing.Size(313, 25)
        Me.rdFeature.TabIndex = 57
        Me.rdFeature.Text = "Use this SolidWorks feature:"
        Me.rdFeature.UseVisualStyleBackColor = False
        '
        'lblSWFeatureTable
        '
        Me.lblSWFeatureTable.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSWFeatureTable.AutoEllipsis = True
        Me.lblSWFeatureTable.BackColor = System.Drawing.Color.Transparent
        Me.lblSWFeatureTable.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSWFeatureTable.Location = New System.Drawing.Point(4, 210)
        Me.lblSWFeatureTable.Name = "lblSWFeatureTable"
        Me.lblSWFeatureTable.Size = New System.Drawing.Size(317, 21)
        Me.lblSWFeatureTable.TabIndex = 65
        Me.lblSWFeatureTable.Text = "SOLIDWORKS Features:"
        '
        'rdCreateCWX
        '
        Me.rdCreateCWX.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rdCreateCWX.AutoEllipsis = True
        Me.rdCreateCWX.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdCreateCWX.Location = New System.Drawing.Point(8, 5)
        Me.rdCreateCWX.Name = "rdCreateCWX"
        Me.rdCreateCWX.Size = New System.Drawing.Size(312, 25)
        Me.rdCreateCWX.TabIndex = 56
        Me.rdCreateCWX.Text = "Define a coordinate system"
        Me.rdCreateCWX.UseVisualStyleBackColor = True
        '
        'rdSilhouette
        '
        Me.rdSilhouette.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rdSilhouette.AutoEllipsis = True
        Me.rdSilhouette.BackColor = System.Drawing.Color.Transparent
        Me.rdSilhouette.Checked = True
        Me.rdSilhouette.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdSilhouette.Location = New System.Drawing.Point(8, 33)
        Me.rdSilhouette.Name = "rdSilhouette"
        Me.rdSilhouette.Size = New System.Drawing.Size(312, 25)
        Me.rdSilhouette.TabIndex = 54
        Me.rdSilhouette.TabStop = True
        Me.rdSilhouette.Text = "Use Silhouette edges"
        Me.rdSilhouette.UseVisualStyleBackColor = False
        '
        'panelText
        '
        Me.panelText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelText.BackColor = System.Drawing.Color.LemonChiffon
        Me.panelText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelText.Controls.Add(Me.lblBodyText)
        Me.panelText.Location = New System.Drawing.Point(3, 4)
        Me.panelText.Name = "panelText"
        Me.panelText.Size = New System.Drawing.Size(325, 82)
        Me.panelText.TabIndex = 60
        '
        'lblBodyText
        '
        Me.lblBodyText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBodyText.BackColor = System.Drawing.Color.Transparent
        Me.lblBodyText.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBodyText.Location = New System.Drawing.Point(4, 7)
        Me.lblBodyText.Name = "lblBodyText"
        Me.lblBodyText.Size = New System.Drawing.Size(312, 102)
        Me.lblBodyText.TabIndex = 50
        Me.lblBodyText.Text = "Select the feature that represents the top surface of the board. By selecting the " & _
    "top surface of the board, you are indicating the component that represents the b" & _
    "oard, as well as its orientation."
        '
        'tbPage2
        '
        Me.tbPage2.AttachedControl = Me.TabControlPanel2
        Me.tbPage2.Name = "tbPage2"
        Me.tbPage2.Text = "tbPage2"
        '
        'TabControlPanel1
        '
        Me.TabControlPanel1.Controls.Add(Me.Panel8)
        Me.TabControlPanel1.Controls.Add(Me.lblSelectNext)
        Me.TabControlPanel1.Controls.Add(Me.Panel7)
        Me.TabControlPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TabControlPanel1.Name = "TabControlPanel1"
        Me.TabControlPanel1.Padding = New System.Windows.Forms.Padding(1)
        Me.TabControlPanel1.Size = New System.Drawing.Size(331, 421)
        Me.TabControlPanel1.Style.BackColor1.Color = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.TabControlPanel1.Style.BackColor2.Color = System.Drawing.Color.FromArgb(CType(CType(157, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.TabControlPanel1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.TabControlPanel1.Style.BorderColor.Color = System.Drawing.Color.FromArgb(CType(CType(146, Byte), Integer), CType(CType(165, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.TabControlPanel1.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Top) _
                    Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
        Me.TabControlPanel1.Style.GradientAngle = -90
        Me.TabControlPanel1.TabIndex = 1
        Me.TabControlPanel1.TabItem = Me.tbPage1
        '
        'Panel8
        '
        Me.Panel8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel8.BackColor = System.Drawing.Color.Transparent
        Me.Panel8.Controls.Add(Me.rdBoard)
        Me.Panel8.Controls.Add(Me.rdElectrical)
        Me.Panel8.Controls.Add(Me.rdMechanical)
        Me.Panel8.Location = New System.Drawing.Point(4, 88)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(324, 115)
        Me.Panel8.TabIndex = 58
        '
        'rdBoard
        '
        Me.rdBoard.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rdBoard.AutoEllipsis = True
        Me.rdBoard.BackColor = System.Drawing.Color.Transparent
        Me.rdBoard.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdBoard.Location = New System.Drawing.Point(8, 16)
        Me.rdBoard.Name = "rdBoard"
        Me.rdBoard.Size = New System.Drawing.Size(312, 23)
        Me.rdBoard.TabIndex = 50
        Me.rdBoard.Text = "Board"
        Me.rdBoard.UseVisualStyleBackColor = False
        '
        'rdElectrical
        '
        Me.rdElectrical.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rdElectrical.AutoEllipsis = True
        Me.rdElectrical.BackColor = System.Drawing.Color.Transparent
        Me.rdElectrical.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdElectrical.Location = New System.Drawing.Point(8, 47)
        Me.rdElectrical.Name = "rdElectrical"
        Me.rdElectrical.Size = New System.Drawing.Size(312, 23)
        Me.rdElectrical.TabIndex = 51
        Me.rdElectrical.Text = "Electrical Component"
        Me.rdElectrical.UseVisualStyleBackColor = False
        '
        'rdMechanical
        '
        Me.rdMechanical.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rdMechanical.AutoEllipsis = True
        Me.rdMechanical.BackColor = System.Drawing.Color.Transparent
        Me.rdMechanical.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdMechanical.Location = New System.Drawing.Point(8, 79)
        Me.rdMechanical.Name = "rdMechanical"
        Me.rdMechanical.Size = New System.Drawing.Size(312, 23)
        Me.rdMechanical.TabIndex = 52
        Me.rdMechanical.Text = "Mechanical Component"
        Me.rdMechanical.UseVisualStyleBackColor = False
        '
        'lblSelectNext
        '
        Me.lblSelectNext.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSelectNext.AutoEllipsis = True
        Me.lblSelectNext.BackColor = System.Drawing.Color.Transparent
        Me.lblSelectNext.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectNext.Location = New System.Drawing.Point(4, 400)
        Me.lblSelectNext.Name = "lblSelectNext"
        Me.lblSelectNext.Size = New System.Drawing.Size(316, 19)
        Me.lblSelectNext.TabIndex = 49
        Me.lblSelectNext.Text = "Click 'Next' to continue."
        '
        'Panel7
        '
        Me.Panel7.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel7.BackColor = System.Drawing.Color.LemonChiffon
        Me.Panel7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel7.Controls.Add(Me.lblECADtype)
        Me.Panel7.Location = New System.Drawing.Point(3, 4)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(325, 80)
        Me.Panel7.TabIndex = 61
        '
        'lblECADtype
        '
        Me.lblECADtype.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblECADtype.BackColor = System.Drawing.Color.Transparent
        Me.lblECADtype.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblECADtype.Location = New System.Drawing.Point(4, 7)
        Me.lblECADtype.Name = "lblECADtype"
        Me.lblECADtype.Size = New System.Drawing.Size(312, 68)
        Me.lblECADtype.TabIndex = 50
        Me.lblECADtype.Text = "Please choose the type of ECAD object this SolidWorks component represents:"
        '
        'tbPage1
        '
        Me.tbPage1.AttachedControl = Me.TabControlPanel1
        Me.tbPage1.Name = "tbPage1"
        Me.tbPage1.Text = "tbPage1"
        '
        'lblBack
        '
        Me.lblBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblBack.AutoSize = True
        Me.lblBack.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBack.LinkColor = System.Drawing.Color.Black
        Me.lblBack.Location = New System.Drawing.Point(30, 624)
        Me.lblBack.Name = "lblBack"
        Me.lblBack.Size = New System.Drawing.Size(31, 13)
        Me.lblBack.TabIndex = 54
        Me.lblBack.TabStop = True
        Me.lblBack.Text = "Back"
        '
        'lblNext
        '
        Me.lblNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblNext.AutoSize = True
        Me.lblNext.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNext.LinkColor = System.Drawing.Color.Black
        Me.lblNext.Location = New System.Drawing.Point(258, 624)
        Me.lblNext.Name = "lblNext"
        Me.lblNext.Size = New System.Drawing.Size(41, 13)
        Me.lblNext.TabIndex = 55
        Me.lblNext.TabStop = True
        Me.lblNext.Text = "Next"
        Me.lblNext.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblFinish1
        '
        Me.lblFinish1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFinish1.AutoSize = True
        Me.lblFinish1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFinish1.LinkColor = System.Drawing.Color.Black
        Me.lblFinish1.Location = New System.Drawing.Point(235, 624)
        Me.lblFinish1.Name = "lblFinish1"
        Me.lblFinish1.Size = New System.Drawing.Size(41, 13)
        Me.lblFinish1.TabIndex = 56
        Me.lblFinish1.TabStop = True
        Me.lblFinish1.Text = "Finish1"
        Me.lblFinish1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblStartOver
        '
        Me.lblStartOver.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblStartOver.AutoSize = True
        Me.lblStartOver.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStartOver.LinkColor = System.Drawing.Color.Black
        Me.lblStartOver.Location = New System.Drawing.Point(30, 597)
        Me.lblStartOver.Name = "lblStartOver"
        Me.lblStartOver.Size = New System.Drawing.Size(58, 13)
        Me.lblStartOver.TabIndex = 57
        Me.lblStartOver.TabStop = True
        Me.lblStartOver.Text = "Start Over"
        '
        'panelGuilde
        '
        Me.panelGuilde.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelGuilde.BackColor = System.Drawing.Color.WhiteSmoke
        Me.panelGuilde.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelGuilde.Controls.Add(Me.pic6)
        Me.panelGuilde.Controls.Add(Me.pic5)
        Me.panelGuilde.Controls.Add(Me.pic4)
        Me.panelGuilde.Controls.Add(Me.pic3)
        Me.panelGuilde.Controls.Add(Me.pic2)
        Me.panelGuilde.Controls.Add(Me.pic1)
        Me.panelGuilde.Controls.Add(Me.lblBoardList7)
        Me.panelGuilde.Controls.Add(Me.lblBoardList6)
        Me.panelGuilde.Controls.Add(Me.lblBoardList3)
        Me.panelGuilde.Controls.Add(Me.lblBoardList4)
        Me.panelGuilde.Controls.Add(Me.lblBoardList5)
        Me.panelGuilde.Controls.Add(Me.lblBoardList2)
        Me.panelGuilde.Controls.Add(Me.lblBoardList1)
        Me.panelGuilde.ForeColor = System.Drawing.SystemColors.ControlText
        Me.panelGuilde.Location = New System.Drawing.Point(2, 3)
        Me.panelGuilde.Name = "panelGuilde"
        Me.panelGuilde.Size = New System.Drawing.Size(325, 140)
        Me.panelGuilde.TabIndex = 63
        '
        'pic6
        '
        Me.pic6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pic6.Image = CType(resources.GetObject("pic6.Image"), System.Drawing.Image)
        Me.pic6.Location = New System.Drawing.Point(301, 94)
        Me.pic6.Name = "pic6"
        Me.pic6.Size = New System.Drawing.Size(20, 20)
        Me.pic6.TabIndex = 65
        Me.pic6.TabStop = False
        Me.pic6.Visible = False
        '
        'pic5
        '
        Me.pic5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pic5.Image = CType(resources.GetObject("pic5.Image"), System.Drawing.Image)
        Me.pic5.Location = New System.Drawing.Point(301, 76)
        Me.pic5.Name = "pic5"
        Me.pic5.Size = New System.Drawing.Size(20, 20)
        Me.pic5.TabIndex = 64
        Me.pic5.TabStop = False
        Me.pic5.Visible = False
        '
        'pic4
        '
        Me.pic4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pic4.Image = CType(resources.GetObject("pic4.Image"), System.Drawing.Image)
        Me.pic4.Location = New System.Drawing.Point(301, 58)
        Me.pic4.Name = "pic4"
        Me.pic4.Size = New System.Drawing.Size(20, 20)
        Me.pic4.TabIndex = 63
        Me.pic4.TabStop = False
        Me.pic4.Visible = False
        '
        'pic3
        '
        Me.pic3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pic3.Image = CType(resources.GetObject("pic3.Image"), System.Drawing.Image)
        Me.pic3.Location = New System.Drawing.Point(301, 40)
        Me.pic3.Name = "pic3"
        Me.pic3.Size = New System.Drawing.Size(20, 20)
        Me.pic3.TabIndex = 62
        Me.pic3.TabStop = False
        Me.pic3.Visible = False
        '
        'pic2
        '
        Me.pic2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pic2.Image = CType(resources.GetObject("pic2.Image"), System.Drawing.Image)
        Me.pic2.Location = New System.Drawing.Point(301, 22)
        Me.pic2.Name = "pic2"
        Me.pic2.Size = New System.Drawing.Size(20, 20)
        Me.pic2.TabIndex = 61
        Me.pic2.TabStop = False
        Me.pic2.Visible = False
        '
        'pic1
        '
        Me.pic1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pic1.Image = CType(resources.GetObject("pic1.Image"), System.Drawing.Image)
        Me.pic1.Location = New System.Drawing.Point(301, 4)
        Me.pic1.Name = "pic1"
        Me.pic1.Size = New System.Drawing.Size(20, 20)
        Me.pic1.TabIndex = 60
        Me.pic1.TabStop = False
        Me.pic1.Visible = False
        '
        'lblBoardList7
        '
        Me.lblBoardList7.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBoardList7.AutoEllipsis = True
        Me.lblBoardList7.BackColor = System.Drawing.Color.Transparent
        Me.lblBoardList7.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBoardList7.Location = New System.Drawing.Point(4, 113)
        Me.lblBoardList7.Name = "lblBoardList7"
        Me.lblBoardList7.Size = New System.Drawing.Size(313, 18)
        Me.lblBoardList7.TabIndex = 59
        Me.lblBoardList7.Text = "Finish"
        Me.lblBoardList7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBoardList6
        '
        Me.lblBoardList6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBoardList6.AutoEllipsis = True
        Me.lblBoardList6.BackColor = System.Drawing.Color.Transparent
        Me.lblBoardList6.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBoardList6.Location = New System.Drawing.Point(4, 95)
        Me.lblBoardList6.Name = "lblBoardList6"
        Me.lblBoardList6.Size = New System.Drawing.Size(293, 18)
        Me.lblBoardList6.TabIndex = 58
        Me.lblBoardList6.Text = "Copy to CircuitWorks Boards Folder"
        Me.lblBoardList6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBoardList3
        '
        Me.lblBoardList3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBoardList3.AutoEllipsis = True
        Me.lblBoardList3.BackColor = System.Drawing.Color.Transparent
        Me.lblBoardList3.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBoardList3.Location = New System.Drawing.Point(4, 41)
        Me.lblBoardList3.Name = "lblBoardList3"
        Me.lblBoardList3.Size = New System.Drawing.Size(293, 18)
        Me.lblBoardList3.TabIndex = 57
        Me.lblBoardList3.Text = "Select Nonplated Hole Features"
        Me.lblBoardList3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBoardList4
        '
        Me.lblBoardList4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBoardList4.AutoEllipsis = True
        Me.lblBoardList4.BackColor = System.Drawing.Color.Transparent
        Me.lblBoardList4.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBoardList4.Location = New System.Drawing.Point(4, 59)
        Me.lblBoardList4.Name = "lblBoardList4"
        Me.lblBoardList4.Size = New System.Drawing.Size(293, 18)
        Me.lblBoardList4.TabIndex = 56
        Me.lblBoardList4.Text = "Select Plated Hole Features"
        Me.lblBoardList4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBoardList5
        '
        Me.lblBoardList5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBoardList5.AutoEllipsis = True
        Me.lblBoardList5.BackColor = System.Drawing.Color.Transparent
        Me.lblBoardList5.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBoardList5.Location = New System.Drawing.Point(4, 77)
        Me.lblBoardList5.Name = "lblBoardList5"
        Me.lblBoardList5.Size = New System.Drawing.Size(293, 18)
        Me.lblBoardList5.TabIndex = 55
        Me.lblBoardList5.Text = "Select Keep-out/Keep-in Features"
        Me.lblBoardList5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBoardList2
        '
        Me.lblBoardList2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBoardList2.AutoEllipsis = True
        Me.lblBoardList2.BackColor = System.Drawing.Color.Transparent
        Me.lblBoardList2.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBoardList2.Location = New System.Drawing.Point(4, 23)
        Me.lblBoardList2.Name = "lblBoardList2"
        Me.lblBoardList2.Size = New System.Drawing.Size(293, 18)
        Me.lblBoardList2.TabIndex = 54
        Me.lblBoardList2.Text = "Select the Board Outline"
        Me.lblBoardList2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBoardList1
        '
        Me.lblBoardList1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBoardList1.AutoEllipsis = True
        Me.lblBoardList1.BackColor = System.Drawing.Color.Transparent
        Me.lblBoardList1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBoardList1.Location = New System.Drawing.Point(4, 5)
        Me.lblBoardList1.Name = "lblBoardList1"
        Me.lblBoardList1.Size = New System.Drawing.Size(293, 18)
        Me.lblBoardList1.TabIndex = 53
        Me.lblBoardList1.Text = "Select the Top of Board"
        Me.lblBoardList1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCancel
        '
        Me.lblCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCancel.AutoSize = True
        Me.lblCancel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCancel.LinkColor = System.Drawing.Color.Black
        Me.lblCancel.Location = New System.Drawing.Point(258, 597)
        Me.lblCancel.Name = "lblCancel"
        Me.lblCancel.Size = New System.Drawing.Size(41, 13)
        Me.lblCancel.TabIndex = 65
        Me.lblCancel.TabStop = True
        Me.lblCancel.Text = "Cancel"
        Me.lblCancel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'picCancel
        '
        Me.picCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picCancel.BackColor = System.Drawing.Color.Transparent
        Me.picCancel.Image = CType(resources.GetObject("picCancel.Image"), System.Drawing.Image)
        Me.picCancel.Location = New System.Drawing.Point(304, 595)
        Me.picCancel.Name = "picCancel"
        Me.picCancel.Size = New System.Drawing.Size(18, 18)
        Me.picCancel.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picCancel.TabIndex = 64
        Me.picCancel.TabStop = False
        '
        'picStartOver
        '
        Me.picStartOver.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.picStartOver.BackColor = System.Drawing.Color.Transparent
        Me.picStartOver.Image = CType(resources.GetObject("picStartOver.Image"), System.Drawing.Image)
        Me.picStartOver.InitialImage = CType(resources.GetObject("picStartOver.InitialImage"), System.Drawing.Image)
        Me.picStartOver.Location = New System.Drawing.Point(6, 595)
        Me.picStartOver.Name = "picStartOver"
        Me.picStartOver.Size = New System.Drawing.Size(18, 18)
        Me.picStartOver.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picStartOver.TabIndex = 56
        Me.picStartOver.TabStop = False
        '
        'picBack
        '
        Me.picBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.picBack.BackColor = System.Drawing.Color.Transparent
        Me.picBack.Image = CType(resources.GetObject("picBack.Image"), System.Drawing.Image)
        Me.picBack.InitialImage = CType(resources.GetObject("picBack.InitialImage"), System.Drawing.Image)
        Me.picBack.Location = New System.Drawing.Point(6, 622)
        Me.picBack.Name = "picBack"
        Me.picBack.Size = New System.Drawing.Size(18, 18)
        Me.picBack.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picBack.TabIndex = 45
        Me.picBack.TabStop = False
        '
        'picNext
        '
        Me.picNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picNext.BackColor = System.Drawing.Color.Transparent
        Me.picNext.Image = CType(resources.GetObject("picNext.Image"), System.Drawing.Image)
        Me.picNext.Location = New System.Drawing.Point(304, 622)
        Me.picNext.Name = "picNext"
        Me.picNext.Size = New System.Drawing.Size(18, 18)
        Me.picNext.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picNext.TabIndex = 44
        Me.picNext.TabStop = False
        '
        'picFinish1
        '
        Me.picFinish1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picFinish1.BackColor = System.Drawing.Color.Transparent
        Me.picFinish1.Image = CType(resources.GetObject("picNext.Image"), System.Drawing.Image)
        Me.picFinish1.Location = New System.Drawing.Point(246, 622)
        Me.picFinish1.Name = "picFinish1"
        Me.picFinish1.Size = New System.Drawing.Size(18, 18)
        Me.picFinish1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picFinish1.TabIndex = 45
        Me.picFinish1.TabStop = False
        '
        'CBox_ExportToCW
        '
        Me.CBox_ExportToCW.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.CBox_ExportToCW.FillWeight = 200.0!
        Me.CBox_ExportToCW.HeaderText = " "
        Me.CBox_ExportToCW.Name = "CBox_ExportToCW"
        Me.CBox_ExportToCW.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.CBox_ExportToCW.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.CBox_ExportToCW.Width = 62
        '
        'SW_Name
        '
        Me.SW_Name.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.SW_Name.HeaderText = "Feature Name"
        Me.SW_Name.Name = "SW_Name"
        Me.SW_Name.ReadOnly = True
        Me.SW_Name.Width = 81
        '
        'CW_Name
        '
        Me.CW_Name.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.CW_Name.HeaderText = "Exported Name"
        Me.CW_Name.Name = "CW_Name"
        Me.CW_Name.ReadOnly = True
        Me.CW_Name.Width = 81
        '
        'New_Name
        '
        Me.New_Name.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.New_Name.HeaderText = "New Name"
        Me.New_Name.Name = "New_Name"
        Me.New_Name.Width = 105
        '
        'ctlExportWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(212, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Controls.Add(Me.picCancel)
        Me.Controls.Add(Me.lblCancel)
        Me.Controls.Add(Me.ctlTabControl)
        Me.Controls.Add(Me.panelGuilde)
        Me.Controls.Add(Me.picStartOver)
        Me.Controls.Add(Me.lblStartOver)
        Me.Controls.Add(Me.picBack)
        Me.Controls.Add(Me.picNext)
        Me.Controls.Add(Me.picFinish1)
        Me.Controls.Add(Me.lblBack)
        Me.Controls.Add(Me.lblNext)
        Me.Controls.Add(Me.lblFinish1)
        Me.Name = "ctlExportWizard"
        Me.Size = New System.Drawing.Size(329, 645)
        CType(Me.ctlTabControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctlTabControl.ResumeLayout(False)
        Me.TabControlPanel4.ResumeLayout(False)
        Me.panelCopy.ResumeLayout(False)
        Me.panelAddtoLibrary.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.TabControlPanel3.ResumeLayout(False)
        Me.gbProps.ResumeLayout(False)
        Me.gbProps.PerformLayout()
        CType(Me.numComponentHeight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel5.ResumeLayout(False)
        Me.TabControlPanel2.ResumeLayout(False)
        Me.panelListview.ResumeLayout(False)
        CType(Me.atFeatures, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mnuContextMenu.ResumeLayout(False)
        Me.mnuEmptyContextMenu.ResumeLayout(False)
        Me.optPanel.ResumeLayout(False)
        Me.panelText.ResumeLayout(False)
        Me.TabControlPanel1.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.panelGuilde.ResumeLayout(False)
        CType(Me.pic6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picCancel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picStartOver, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBack, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picNext, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picFinish1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdEditFeatureInstances, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
