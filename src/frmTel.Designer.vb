<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTel
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTel))
        Me.spcBkm = New System.Windows.Forms.SplitContainer
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnAdd = New System.Windows.Forms.Button
        Me.btnSaveAs = New System.Windows.Forms.Button
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.txtDesPath = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.spcBkm1 = New System.Windows.Forms.SplitContainer
        Me.Label34 = New System.Windows.Forms.Label
        Me.trvBkm = New System.Windows.Forms.TreeView
        Me.imlICO = New System.Windows.Forms.ImageList(Me.components)
        Me.ofdl1 = New System.Windows.Forms.OpenFileDialog
        Me.ctmsBkm = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiAddSite = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmiDel = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmiClear = New System.Windows.Forms.ToolStripMenuItem
        Me.sfdl1 = New System.Windows.Forms.SaveFileDialog
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel
        Me.tmrClr = New System.Windows.Forms.Timer(Me.components)
        Me.spcBkm.Panel1.SuspendLayout()
        Me.spcBkm.Panel2.SuspendLayout()
        Me.spcBkm.SuspendLayout()
        Me.spcBkm1.Panel1.SuspendLayout()
        Me.spcBkm1.Panel2.SuspendLayout()
        Me.spcBkm1.SuspendLayout()
        Me.ctmsBkm.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'spcBkm
        '
        Me.spcBkm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcBkm.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcBkm.IsSplitterFixed = True
        Me.spcBkm.Location = New System.Drawing.Point(0, 0)
        Me.spcBkm.Name = "spcBkm"
        Me.spcBkm.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcBkm.Panel1
        '
        Me.spcBkm.Panel1.BackColor = System.Drawing.Color.LightSteelBlue
        Me.spcBkm.Panel1.Controls.Add(Me.btnSave)
        Me.spcBkm.Panel1.Controls.Add(Me.btnAdd)
        Me.spcBkm.Panel1.Controls.Add(Me.btnSaveAs)
        Me.spcBkm.Panel1.Controls.Add(Me.btnBrowse)
        Me.spcBkm.Panel1.Controls.Add(Me.txtDesPath)
        Me.spcBkm.Panel1.Controls.Add(Me.Label14)
        '
        'spcBkm.Panel2
        '
        Me.spcBkm.Panel2.Controls.Add(Me.spcBkm1)
        Me.spcBkm.Size = New System.Drawing.Size(490, 394)
        Me.spcBkm.SplitterDistance = 38
        Me.spcBkm.TabIndex = 1
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSave.Location = New System.Drawing.Point(319, 7)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(40, 25)
        Me.btnSave.TabIndex = 12
        Me.btnSave.Text = "Save"
        Me.btnSave.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnAdd.Image = CType(resources.GetObject("btnAdd.Image"), System.Drawing.Image)
        Me.btnAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAdd.Location = New System.Drawing.Point(414, 7)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(74, 25)
        Me.btnAdd.TabIndex = 11
        Me.btnAdd.Text = "Add Site"
        Me.btnAdd.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAdd.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnSaveAs
        '
        Me.btnSaveAs.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSaveAs.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSaveAs.Location = New System.Drawing.Point(359, 7)
        Me.btnSaveAs.Name = "btnSaveAs"
        Me.btnSaveAs.Size = New System.Drawing.Size(55, 25)
        Me.btnSaveAs.TabIndex = 10
        Me.btnSaveAs.Text = "Save As"
        Me.btnSaveAs.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSaveAs.UseVisualStyleBackColor = True
        '
        'btnBrowse
        '
        Me.btnBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBrowse.Location = New System.Drawing.Point(258, 7)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(61, 25)
        Me.btnBrowse.TabIndex = 9
        Me.btnBrowse.Text = "Browse..."
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'txtDesPath
        '
        Me.txtDesPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDesPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDesPath.Location = New System.Drawing.Point(30, 9)
        Me.txtDesPath.Name = "txtDesPath"
        Me.txtDesPath.Size = New System.Drawing.Size(222, 20)
        Me.txtDesPath.TabIndex = 6
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(-1, 13)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(29, 13)
        Me.Label14.TabIndex = 8
        Me.Label14.Text = "Path"
        '
        'spcBkm1
        '
        Me.spcBkm1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcBkm1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcBkm1.IsSplitterFixed = True
        Me.spcBkm1.Location = New System.Drawing.Point(0, 0)
        Me.spcBkm1.Name = "spcBkm1"
        Me.spcBkm1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcBkm1.Panel1
        '
        Me.spcBkm1.Panel1.BackColor = System.Drawing.Color.PeachPuff
        Me.spcBkm1.Panel1.Controls.Add(Me.Label34)
        '
        'spcBkm1.Panel2
        '
        Me.spcBkm1.Panel2.Controls.Add(Me.trvBkm)
        Me.spcBkm1.Size = New System.Drawing.Size(490, 352)
        Me.spcBkm1.SplitterDistance = 26
        Me.spcBkm1.TabIndex = 7
        '
        'Label34
        '
        Me.Label34.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label34.AutoSize = True
        Me.Label34.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(222, Byte))
        Me.Label34.Location = New System.Drawing.Point(197, 4)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(97, 20)
        Me.Label34.TabIndex = 1
        Me.Label34.Text = "Book Mask"
        '
        'trvBkm
        '
        Me.trvBkm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trvBkm.HideSelection = False
        Me.trvBkm.ImageIndex = 0
        Me.trvBkm.ImageList = Me.imlICO
        Me.trvBkm.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.trvBkm.Location = New System.Drawing.Point(0, 0)
        Me.trvBkm.Name = "trvBkm"
        Me.trvBkm.SelectedImageIndex = 0
        Me.trvBkm.Size = New System.Drawing.Size(490, 322)
        Me.trvBkm.TabIndex = 7
        '
        'imlICO
        '
        Me.imlICO.ImageStream = CType(resources.GetObject("imlICO.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlICO.TransparentColor = System.Drawing.Color.Transparent
        Me.imlICO.Images.SetKeyName(0, "pngTel.png")
        '
        'ofdl1
        '
        Me.ofdl1.FileName = "PhoneBook"
        '
        'ctmsBkm
        '
        Me.ctmsBkm.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiAddSite, Me.tsmiDel, Me.tsmiClear})
        Me.ctmsBkm.Name = "ctmsCd"
        Me.ctmsBkm.Size = New System.Drawing.Size(139, 70)
        '
        'tsmiAddSite
        '
        Me.tsmiAddSite.Image = CType(resources.GetObject("tsmiAddSite.Image"), System.Drawing.Image)
        Me.tsmiAddSite.Name = "tsmiAddSite"
        Me.tsmiAddSite.Size = New System.Drawing.Size(138, 22)
        Me.tsmiAddSite.Text = "Add New Site"
        '
        'tsmiDel
        '
        Me.tsmiDel.Image = CType(resources.GetObject("tsmiDel.Image"), System.Drawing.Image)
        Me.tsmiDel.Name = "tsmiDel"
        Me.tsmiDel.Size = New System.Drawing.Size(138, 22)
        Me.tsmiDel.Text = "Delete"
        '
        'tsmiClear
        '
        Me.tsmiClear.Name = "tsmiClear"
        Me.tsmiClear.Size = New System.Drawing.Size(138, 22)
        Me.tsmiClear.Text = "Clear List"
        '
        'sfdl1
        '
        Me.sfdl1.FileName = "*.xml"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.AutoSize = False
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel3})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 372)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(490, 22)
        Me.StatusStrip1.TabIndex = 58
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(0, 17)
        '
        'tmrClr
        '
        Me.tmrClr.Interval = 2000
        '
        'frmTel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(490, 394)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.spcBkm)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmTel"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Book Mask - ObroLix"
        Me.spcBkm.Panel1.ResumeLayout(False)
        Me.spcBkm.Panel1.PerformLayout()
        Me.spcBkm.Panel2.ResumeLayout(False)
        Me.spcBkm.ResumeLayout(False)
        Me.spcBkm1.Panel1.ResumeLayout(False)
        Me.spcBkm1.Panel1.PerformLayout()
        Me.spcBkm1.Panel2.ResumeLayout(False)
        Me.spcBkm1.ResumeLayout(False)
        Me.ctmsBkm.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents spcBkm As System.Windows.Forms.SplitContainer
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnSaveAs As System.Windows.Forms.Button
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents txtDesPath As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents ofdl1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ctmsBkm As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiAddSite As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiDel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiClear As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents imlICO As System.Windows.Forms.ImageList
    Friend WithEvents sfdl1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel3 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tmrClr As System.Windows.Forms.Timer
    Friend WithEvents spcBkm1 As System.Windows.Forms.SplitContainer
    Friend WithEvents trvBkm As System.Windows.Forms.TreeView
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents btnSave As System.Windows.Forms.Button
End Class
