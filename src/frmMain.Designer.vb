<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.pnlBase = New System.Windows.Forms.Panel
        Me.btnAbout = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmbDial = New System.Windows.Forms.ComboBox
        Me.lblComm = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnTel = New System.Windows.Forms.Button
        Me.btnDial = New System.Windows.Forms.Button
        Me.btnSetup = New System.Windows.Forms.Button
        Me.pnlBase.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlBase
        '
        Me.pnlBase.Controls.Add(Me.btnAbout)
        Me.pnlBase.Controls.Add(Me.Label2)
        Me.pnlBase.Controls.Add(Me.cmbDial)
        Me.pnlBase.Controls.Add(Me.lblComm)
        Me.pnlBase.Controls.Add(Me.Label1)
        Me.pnlBase.Controls.Add(Me.btnTel)
        Me.pnlBase.Controls.Add(Me.btnDial)
        Me.pnlBase.Controls.Add(Me.btnSetup)
        Me.pnlBase.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBase.Location = New System.Drawing.Point(0, 0)
        Me.pnlBase.Name = "pnlBase"
        Me.pnlBase.Size = New System.Drawing.Size(311, 195)
        Me.pnlBase.TabIndex = 0
        '
        'btnAbout
        '
        Me.btnAbout.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(222, Byte))
        Me.btnAbout.Location = New System.Drawing.Point(256, 163)
        Me.btnAbout.Name = "btnAbout"
        Me.btnAbout.Size = New System.Drawing.Size(48, 23)
        Me.btnAbout.TabIndex = 10
        Me.btnAbout.Text = "About"
        Me.btnAbout.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(59, 100)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(192, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Please select Site and Phone Number ."
        '
        'cmbDial
        '
        Me.cmbDial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDial.FormattingEnabled = True
        Me.cmbDial.Location = New System.Drawing.Point(52, 118)
        Me.cmbDial.Name = "cmbDial"
        Me.cmbDial.Size = New System.Drawing.Size(206, 21)
        Me.cmbDial.TabIndex = 7
        '
        'lblComm
        '
        Me.lblComm.AutoSize = True
        Me.lblComm.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(222, Byte))
        Me.lblComm.Location = New System.Drawing.Point(205, 9)
        Me.lblComm.Name = "lblComm"
        Me.lblComm.Size = New System.Drawing.Size(25, 24)
        Me.lblComm.TabIndex = 4
        Me.lblComm.Text = "..."
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(222, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label1.Location = New System.Drawing.Point(79, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(113, 24)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Commport : "
        '
        'btnTel
        '
        Me.btnTel.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(222, Byte))
        Me.btnTel.Location = New System.Drawing.Point(203, 147)
        Me.btnTel.Name = "btnTel"
        Me.btnTel.Size = New System.Drawing.Size(33, 39)
        Me.btnTel.TabIndex = 2
        Me.btnTel.Text = "..."
        Me.btnTel.UseVisualStyleBackColor = True
        '
        'btnDial
        '
        Me.btnDial.Enabled = False
        Me.btnDial.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(222, Byte))
        Me.btnDial.Location = New System.Drawing.Point(75, 147)
        Me.btnDial.Name = "btnDial"
        Me.btnDial.Size = New System.Drawing.Size(124, 39)
        Me.btnDial.TabIndex = 1
        Me.btnDial.Text = "Dial Modem"
        Me.btnDial.UseVisualStyleBackColor = True
        '
        'btnSetup
        '
        Me.btnSetup.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(222, Byte))
        Me.btnSetup.Location = New System.Drawing.Point(75, 47)
        Me.btnSetup.Name = "btnSetup"
        Me.btnSetup.Size = New System.Drawing.Size(161, 39)
        Me.btnSetup.TabIndex = 0
        Me.btnSetup.Text = "Setup Modem"
        Me.btnSetup.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(311, 195)
        Me.Controls.Add(Me.pnlBase)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "[Status : OFFLine] - ObroLix"
        Me.pnlBase.ResumeLayout(False)
        Me.pnlBase.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlBase As System.Windows.Forms.Panel
    Friend WithEvents btnTel As System.Windows.Forms.Button
    Friend WithEvents btnDial As System.Windows.Forms.Button
    Friend WithEvents btnSetup As System.Windows.Forms.Button
    Friend WithEvents lblComm As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbDial As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnAbout As System.Windows.Forms.Button

End Class
