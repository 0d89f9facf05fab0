<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSWProperties
    Inherits DevComponents.DotNetBar.Office2007Form


    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSWProperties))
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PanelEx1 = New DevComponents.DotNetBar.PanelEx()
        Me.ctlLayer = New cwPropertiesCtl.ctlLayer()
        Me.ctlComponent = New cwPropertiesCtl.ctlComponent()
        Me.ctlOutline = New cwPropertiesCtl.ctlOutline()
        Me.ctlFileInfo = New cwPropertiesCtl.ctlFileInfo()
        Me.ctlHole = New cwPropertiesCtl.ctlHole()
        Me.ctlGroup = New cwPropertiesCtl.ctlGroup()
        Me.ctlFilledArea = New cwPropertiesCtl.ctlFilledArea()
        Me.ctlInstance = New cwPropertiesCtl.ctlInstance()
        Me.ctlBoard = New cwPropertiesCtl.ctlBoard()
        Me.ctlTrace = New cwPropertiesCtl.ctlTrace()
        Me.ctlPad = New cwPropertiesCtl.ctlPad()
        Me.ctlText = New cwPropertiesCtl.ctlText()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelEx1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(211, 444)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 10
        Me.btnClose.Text = "&Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnUpdate
        '
        Me.btnUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUpdate.Location = New System.Drawing.Point(130, 444)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(75, 23)
        Me.btnUpdate.TabIndex = 11
        Me.btnUpdate.Text = "&Update"
        Me.btnUpdate.UseVisualStyleBackColor = True
        '
        'PictureBox2
        '
        Me.PictureBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox2.BackColor = System.Drawing.Color.DarkGray
        Me.PictureBox2.Location = New System.Drawing.Point(0, 432)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(299, 1)
        Me.PictureBox2.TabIndex = 13
        Me.PictureBox2.TabStop = False
        '
        'PanelEx1
        '
        Me.PanelEx1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelEx1.CanvasColor = System.Drawing.SystemColors.Control
        Me.PanelEx1.Controls.Add(Me.ctlLayer)
        Me.PanelEx1.Controls.Add(Me.ctlComponent)
        Me.PanelEx1.Controls.Add(Me.ctlOutline)
        Me.PanelEx1.Controls.Add(Me.ctlFileInfo)
        Me.PanelEx1.Controls.Add(Me.ctlHole)
        Me.PanelEx1.Controls.Add(Me.ctlGroup)
        Me.PanelEx1.Controls.Add(Me.ctlFilledArea)
        Me.PanelEx1.Controls.Add(Me.ctlInstance)
        Me.PanelEx1.Controls.Add(Me.ctlBoard)
        Me.PanelEx1.Controls.Add(Me.ctlTrace)
        Me.PanelEx1.Controls.Add(Me.ctlPad)
        Me.PanelEx1.Controls.Add(Me.ctlText)
        Me.PanelEx1.Location = New System.Drawing.Point(0, 0)
        Me.PanelEx1.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelEx1.Name = "PanelEx1"
        Me.PanelEx1.Size = New System.Drawing.Size(294, 432)
        Me.PanelEx1.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.PanelEx1.Style.BackColor1.Color = System.Drawing.Color.FromArgb(CType(CType(249, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.PanelEx1.Style.BackColor2.Color = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(217, Byte), Integer))
        Me.PanelEx1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarDockedBorder
        Me.PanelEx1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText
        Me.PanelEx1.Style.GradientAngle = 90
        Me.PanelEx1.TabIndex = 14
        '
        'ctlLayer
        '
        Me.ctlLayer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlLayer.Location = New System.Drawing.Point(0, 0)
        Me.ctlLayer.Name = "ctlLayer"
        Me.ctlLayer.Size = New System.Drawing.Size(294, 432)
        Me.ctlLayer.TabIndex = 14
        '
        'ctlComponent
        '
        Me.ctlComponent.BackColor = System.Drawing.Color.Transparent
        Me.ctlComponent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlComponent.Location = New System.Drawing.Point(0, 0)
        Me.ctlComponent.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlComponent.Name = "ctlComponent"
        Me.ctlComponent.Size = New System.Drawing.Size(294, 432)
        Me.ctlComponent.TabIndex = 2
        Me.ctlComponent.Visible = False
        '
        'ctlOutline
        '
        Me.ctlOutline.BackColor = System.Drawing.Color.Transparent
        Me.ctlOutline.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlOutline.Location = New System.Drawing.Point(0, 0)
        Me.ctlOutline.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlOutline.Name = "ctlOutline"
        Me.ctlOutline.Size = New System.Drawing.Size(294, 432)
        Me.ctlOutline.TabIndex = 6
        Me.ctlOutline.Visible = False
        '
        'ctlFileInfo
        '
        Me.ctlFileInfo.BackColor = System.Drawing.Color.Transparent
        Me.ctlFileInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlFileInfo.Location = New System.Drawing.Point(0, 0)
        Me.ctlFileInfo.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlFileInfo.Name = "ctlFileInfo"
        Me.ctlFileInfo.Size = New System.Drawing.Size(294, 432)
        Me.ctlFileInfo.TabIndex = 13
        Me.ctlFileInfo.Visible = False
        '
        'ctlHole
        '
        Me.ctlHole.BackColor = System.Drawing.Color.Transparent
        Me.ctlHole.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlHole.Location = New System.Drawing.Point(0, 0)
        Me.ctlHole.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlHole.Name = "ctlHole"
        Me.ctlHole.Size = New System.Drawing.Size(294, 432)
        Me.ctlHole.TabIndex = 5
        Me.ctlHole.Visible = False
        '
        'ctlGroup
        '
        Me.ctlGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlGroup.Location = New System.Drawing.Point(0, 0)
        Me.ctlGroup.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlGroup.Name = "ctlGroup"
        Me.ctlGroup.Size = New System.Drawing.Size(294, 432)
        Me.ctlGroup.TabIndex = 4
        Me.ctlGroup.Visible = False
        '
        'ctlFilledArea
        '
        Me.ctlFilledArea.BackColor = System.Drawing.Color.Transparent
        Me.ctlFilledArea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlFilledArea.Location = New System.Drawing.Point(0, 0)
        Me.ctlFilledArea.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlFilledArea.Name = "ctlFilledArea"
        Me.ctlFilledArea.Size = New System.Drawing.Size(294, 432)
        Me.ctlFilledArea.TabIndex = 3
        Me.ctlFilledArea.Visible = False
        '
        'ctlInstance
        '
        Me.ctlInstance.BackColor = System.Drawing.Color.Transparent
        Me.ctlInstance.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlInstance.Location = New System.Drawing.Point(0, 0)
        Me.ctlInstance.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlInstance.Name = "ctlInstance"
        Me.ctlInstance.Size = New System.Drawing.Size(294, 432)
        Me.ctlInstance.TabIndex = 0
        Me.ctlInstance.Visible = False
        '
        'ctlBoard
        '
        Me.ctlBoard.BackColor = System.Drawing.Color.Transparent
        Me.ctlBoard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlBoard.Location = New System.Drawing.Point(0, 0)
        Me.ctlBoard.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlBoard.Name = "ctlBoard"
        Me.ctlBoard.Size = New System.Drawing.Size(294, 432)
        Me.ctlBoard.TabIndex = 1
        Me.ctlBoard.Visible = False
        '
        'ctlTrace
        '
        Me.ctlTrace.BackColor = System.Drawing.Color.Transparent
        Me.ctlTrace.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlTrace.Location = New System.Drawing.Point(0, 0)
        Me.ctlTrace.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlTrace.Name = "ctlTrace"
        Me.ctlTrace.Size = New System.Drawing.Size(294, 432)
        Me.ctlTrace.TabIndex = 9
        Me.ctlTrace.Visible = False
        '
        'ctlPad
        '
        Me.ctlPad.BackColor = System.Drawing.Color.Transparent
        Me.ctlPad.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlPad.Location = New System.Drawing.Point(0, 0)
        Me.ctlPad.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlPad.Name = "ctlPad"
        Me.ctlPad.Size = New System.Drawing.Size(294, 432)
        Me.ctlPad.TabIndex = 7
        Me.ctlPad.Visible = False
        '
        'ctlText
        '
        Me.ctlText.BackColor = System.Drawing.Color.Transparent
        Me.ctlText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlText.Location = New System.Drawing.Point(0, 0)
        Me.ctlText.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlText.Name = "ctlText"
        Me.ctlText.Size = New System.Drawing.Size(294, 432)
        Me.ctlText.TabIndex = 8
        Me.ctlText.Visible = False
        '
        'frmSWProperties
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(217, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(294, 473)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PanelEx1)
        Me.Controls.Add(Me.btnUpdate)
        Me.Controls.Add(Me.btnClose)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(240, 370)
        Me.Name = "frmSWProperties"
        Me.Text = "Properties"
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelEx1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents ctlComponent As cwPropertiesCtl.ctlComponent
    Friend WithEvents ctlOutline As cwPropertiesCtl.ctlOutline
    Friend WithEvents ctlText As cwPropertiesCtl.ctlText
    Friend WithEvents ctlPad As cwPropertiesCtl.ctlPad
    Friend WithEvents ctlTrace As cwPropertiesCtl.ctlTrace
    Friend WithEvents ctlBoard As cwPropertiesCtl.ctlBoard
    Friend WithEvents ctlInstance As cwPropertiesCtl.ctlInstance
    Friend WithEvents ctlFilledArea As cwPropertiesCtl.ctlFilledArea
    Friend WithEvents ctlGroup As cwPropertiesCtl.ctlGroup
    Friend WithEvents ctlHole As cwPropertiesCtl.ctlHole
    Friend WithEvents ctlFileInfo As cwPropertiesCtl.ctlFileInfo
    Friend WithEvents PanelEx1 As DevComponents.DotNetBar.PanelEx
    Friend WithEvents ctlLayer As cwPropertiesCtl.ctlLayer
End Class
