<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.grpProductSel = New System.Windows.Forms.GroupBox()
        Me.radV2 = New System.Windows.Forms.RadioButton()
        Me.radCN = New System.Windows.Forms.RadioButton()
        Me.grpFwSel = New System.Windows.Forms.GroupBox()
        Me.lblFwInfo = New System.Windows.Forms.Label()
        Me.btnUpgrade = New System.Windows.Forms.Button()
        Me.cmbFwSel = New System.Windows.Forms.ComboBox()
        Me.grpInfo = New System.Windows.Forms.GroupBox()
        Me.lblHost = New System.Windows.Forms.Label()
        Me.lblStudioVer = New System.Windows.Forms.Label()
        Me.pctmkII = New System.Windows.Forms.PictureBox()
        Me.lblNote = New System.Windows.Forms.Label()
        Me.txtNote = New System.Windows.Forms.TextBox()
        Me.lblfwname = New System.Windows.Forms.Label()
        Me.grpSWinfo = New System.Windows.Forms.GroupBox()
        Me.lblSWbuild = New System.Windows.Forms.Label()
        Me.lblSWver = New System.Windows.Forms.Label()
        Me.grpStudioSel = New System.Windows.Forms.GroupBox()
        Me.rbstudio6 = New System.Windows.Forms.RadioButton()
        Me.rbstudio5 = New System.Windows.Forms.RadioButton()
        Me.rbstudio4 = New System.Windows.Forms.RadioButton()
        Me.grpProductSel.SuspendLayout()
        Me.grpFwSel.SuspendLayout()
        Me.grpInfo.SuspendLayout()
        CType(Me.pctmkII, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpSWinfo.SuspendLayout()
        Me.grpStudioSel.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpProductSel
        '
        Me.grpProductSel.Controls.Add(Me.radV2)
        Me.grpProductSel.Controls.Add(Me.radCN)
        Me.grpProductSel.Location = New System.Drawing.Point(9, 9)
        Me.grpProductSel.Name = "grpProductSel"
        Me.grpProductSel.Size = New System.Drawing.Size(105, 83)
        Me.grpProductSel.TabIndex = 0
        Me.grpProductSel.TabStop = False
        Me.grpProductSel.Text = "Select Product"
        '
        'radV2
        '
        Me.radV2.AutoSize = True
        Me.radV2.Location = New System.Drawing.Point(6, 56)
        Me.radV2.Name = "radV2"
        Me.radV2.Size = New System.Drawing.Size(95, 16)
        Me.radV2.TabIndex = 2
        Me.radV2.Text = "mkII Lite V2"
        Me.radV2.UseVisualStyleBackColor = True
        '
        'radCN
        '
        Me.radCN.AutoSize = True
        Me.radCN.Location = New System.Drawing.Point(6, 20)
        Me.radCN.Name = "radCN"
        Me.radCN.Size = New System.Drawing.Size(65, 16)
        Me.radCN.TabIndex = 1
        Me.radCN.Text = "mkII CN"
        Me.radCN.UseVisualStyleBackColor = True
        '
        'grpFwSel
        '
        Me.grpFwSel.Controls.Add(Me.lblFwInfo)
        Me.grpFwSel.Controls.Add(Me.btnUpgrade)
        Me.grpFwSel.Controls.Add(Me.cmbFwSel)
        Me.grpFwSel.Location = New System.Drawing.Point(9, 102)
        Me.grpFwSel.Name = "grpFwSel"
        Me.grpFwSel.Size = New System.Drawing.Size(265, 63)
        Me.grpFwSel.TabIndex = 1
        Me.grpFwSel.TabStop = False
        Me.grpFwSel.Text = "Select Firmware"
        '
        'lblFwInfo
        '
        Me.lblFwInfo.AutoSize = True
        Me.lblFwInfo.Location = New System.Drawing.Point(6, 48)
        Me.lblFwInfo.Name = "lblFwInfo"
        Me.lblFwInfo.Size = New System.Drawing.Size(41, 12)
        Me.lblFwInfo.TabIndex = 2
        Me.lblFwInfo.Text = "Label1"
        '
        'btnUpgrade
        '
        Me.btnUpgrade.Location = New System.Drawing.Point(192, 14)
        Me.btnUpgrade.Name = "btnUpgrade"
        Me.btnUpgrade.Size = New System.Drawing.Size(67, 31)
        Me.btnUpgrade.TabIndex = 1
        Me.btnUpgrade.Text = "Upgrade!"
        Me.btnUpgrade.UseVisualStyleBackColor = True
        '
        'cmbFwSel
        '
        Me.cmbFwSel.FormattingEnabled = True
        Me.cmbFwSel.Location = New System.Drawing.Point(6, 20)
        Me.cmbFwSel.Name = "cmbFwSel"
        Me.cmbFwSel.Size = New System.Drawing.Size(180, 20)
        Me.cmbFwSel.TabIndex = 0
        '
        'grpInfo
        '
        Me.grpInfo.Controls.Add(Me.lblHost)
        Me.grpInfo.Controls.Add(Me.lblStudioVer)
        Me.grpInfo.Location = New System.Drawing.Point(120, 43)
        Me.grpInfo.Name = "grpInfo"
        Me.grpInfo.Size = New System.Drawing.Size(312, 49)
        Me.grpInfo.TabIndex = 2
        Me.grpInfo.TabStop = False
        Me.grpInfo.Text = "System Info"
        '
        'lblHost
        '
        Me.lblHost.AutoSize = True
        Me.lblHost.Location = New System.Drawing.Point(6, 29)
        Me.lblHost.Name = "lblHost"
        Me.lblHost.Size = New System.Drawing.Size(59, 12)
        Me.lblHost.TabIndex = 1
        Me.lblHost.Text = "host info"
        '
        'lblStudioVer
        '
        Me.lblStudioVer.AutoSize = True
        Me.lblStudioVer.Location = New System.Drawing.Point(6, 17)
        Me.lblStudioVer.Name = "lblStudioVer"
        Me.lblStudioVer.Size = New System.Drawing.Size(137, 12)
        Me.lblStudioVer.TabIndex = 0
        Me.lblStudioVer.Text = "Select AVRstudio above"
        '
        'pctmkII
        '
        Me.pctmkII.Location = New System.Drawing.Point(9, 179)
        Me.pctmkII.Name = "pctmkII"
        Me.pctmkII.Size = New System.Drawing.Size(420, 420)
        Me.pctmkII.TabIndex = 3
        Me.pctmkII.TabStop = False
        '
        'lblNote
        '
        Me.lblNote.AutoSize = True
        Me.lblNote.Font = New System.Drawing.Font("Cambria", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNote.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblNote.Location = New System.Drawing.Point(123, 212)
        Me.lblNote.Name = "lblNote"
        Me.lblNote.Size = New System.Drawing.Size(176, 25)
        Me.lblNote.TabIndex = 4
        Me.lblNote.Text = "Update Procedure"
        '
        'txtNote
        '
        Me.txtNote.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtNote.Font = New System.Drawing.Font("Cambria", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNote.ForeColor = System.Drawing.SystemColors.MenuHighlight
        Me.txtNote.Location = New System.Drawing.Point(17, 260)
        Me.txtNote.Multiline = True
        Me.txtNote.Name = "txtNote"
        Me.txtNote.ReadOnly = True
        Me.txtNote.Size = New System.Drawing.Size(398, 260)
        Me.txtNote.TabIndex = 5
        Me.txtNote.Text = resources.GetString("txtNote.Text")
        '
        'lblfwname
        '
        Me.lblfwname.AutoSize = True
        Me.lblfwname.Location = New System.Drawing.Point(12, 164)
        Me.lblfwname.Name = "lblfwname"
        Me.lblfwname.Size = New System.Drawing.Size(41, 12)
        Me.lblfwname.TabIndex = 3
        Me.lblfwname.Text = "fwname"
        Me.lblfwname.Visible = False
        '
        'grpSWinfo
        '
        Me.grpSWinfo.Controls.Add(Me.lblSWbuild)
        Me.grpSWinfo.Controls.Add(Me.lblSWver)
        Me.grpSWinfo.Location = New System.Drawing.Point(284, 102)
        Me.grpSWinfo.Name = "grpSWinfo"
        Me.grpSWinfo.Size = New System.Drawing.Size(148, 62)
        Me.grpSWinfo.TabIndex = 6
        Me.grpSWinfo.TabStop = False
        Me.grpSWinfo.Text = "www.dratavia.com"
        '
        'lblSWbuild
        '
        Me.lblSWbuild.AutoSize = True
        Me.lblSWbuild.Location = New System.Drawing.Point(6, 39)
        Me.lblSWbuild.Name = "lblSWbuild"
        Me.lblSWbuild.Size = New System.Drawing.Size(89, 12)
        Me.lblSWbuild.TabIndex = 1
        Me.lblSWbuild.Text = "build 20121217"
        '
        'lblSWver
        '
        Me.lblSWver.AutoSize = True
        Me.lblSWver.Location = New System.Drawing.Point(6, 20)
        Me.lblSWver.Name = "lblSWver"
        Me.lblSWver.Size = New System.Drawing.Size(65, 12)
        Me.lblSWver.TabIndex = 0
        Me.lblSWver.Text = "ver. 2.1.0"
        '
        'grpStudioSel
        '
        Me.grpStudioSel.Controls.Add(Me.rbstudio6)
        Me.grpStudioSel.Controls.Add(Me.rbstudio5)
        Me.grpStudioSel.Controls.Add(Me.rbstudio4)
        Me.grpStudioSel.Location = New System.Drawing.Point(120, 9)
        Me.grpStudioSel.Name = "grpStudioSel"
        Me.grpStudioSel.Size = New System.Drawing.Size(311, 34)
        Me.grpStudioSel.TabIndex = 7
        Me.grpStudioSel.TabStop = False
        Me.grpStudioSel.Text = "AVRSutido Version"
        '
        'rbstudio6
        '
        Me.rbstudio6.AutoSize = True
        Me.rbstudio6.Location = New System.Drawing.Point(210, 12)
        Me.rbstudio6.Name = "rbstudio6"
        Me.rbstudio6.Size = New System.Drawing.Size(95, 16)
        Me.rbstudio6.TabIndex = 2
        Me.rbstudio6.TabStop = True
        Me.rbstudio6.Text = "ATMELStudio6"
        Me.rbstudio6.UseVisualStyleBackColor = True
        '
        'rbstudio5
        '
        Me.rbstudio5.AutoSize = True
        Me.rbstudio5.Location = New System.Drawing.Point(111, 12)
        Me.rbstudio5.Name = "rbstudio5"
        Me.rbstudio5.Size = New System.Drawing.Size(83, 16)
        Me.rbstudio5.TabIndex = 1
        Me.rbstudio5.TabStop = True
        Me.rbstudio5.Text = "AVRStudio5"
        Me.rbstudio5.UseVisualStyleBackColor = True
        '
        'rbstudio4
        '
        Me.rbstudio4.AutoSize = True
        Me.rbstudio4.Location = New System.Drawing.Point(8, 12)
        Me.rbstudio4.Name = "rbstudio4"
        Me.rbstudio4.Size = New System.Drawing.Size(83, 16)
        Me.rbstudio4.TabIndex = 0
        Me.rbstudio4.TabStop = True
        Me.rbstudio4.Text = "AVRStudio4"
        Me.rbstudio4.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(442, 607)
        Me.Controls.Add(Me.grpStudioSel)
        Me.Controls.Add(Me.grpSWinfo)
        Me.Controls.Add(Me.lblfwname)
        Me.Controls.Add(Me.txtNote)
        Me.Controls.Add(Me.lblNote)
        Me.Controls.Add(Me.pctmkII)
        Me.Controls.Add(Me.grpInfo)
        Me.Controls.Add(Me.grpFwSel)
        Me.Controls.Add(Me.grpProductSel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.Text = "mkII products Firmware Upgrade tool"
        Me.grpProductSel.ResumeLayout(False)
        Me.grpProductSel.PerformLayout()
        Me.grpFwSel.ResumeLayout(False)
        Me.grpFwSel.PerformLayout()
        Me.grpInfo.ResumeLayout(False)
        Me.grpInfo.PerformLayout()
        CType(Me.pctmkII, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpSWinfo.ResumeLayout(False)
        Me.grpSWinfo.PerformLayout()
        Me.grpStudioSel.ResumeLayout(False)
        Me.grpStudioSel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grpProductSel As System.Windows.Forms.GroupBox
    Friend WithEvents grpFwSel As System.Windows.Forms.GroupBox
    Friend WithEvents radV2 As System.Windows.Forms.RadioButton
    Friend WithEvents radCN As System.Windows.Forms.RadioButton
    Friend WithEvents grpInfo As System.Windows.Forms.GroupBox
    Friend WithEvents lblStudioVer As System.Windows.Forms.Label
    Friend WithEvents lblHost As System.Windows.Forms.Label
    Friend WithEvents cmbFwSel As System.Windows.Forms.ComboBox
    Friend WithEvents btnUpgrade As System.Windows.Forms.Button
    Friend WithEvents lblFwInfo As System.Windows.Forms.Label
    Friend WithEvents pctmkII As System.Windows.Forms.PictureBox
    Friend WithEvents lblNote As System.Windows.Forms.Label
    Friend WithEvents txtNote As System.Windows.Forms.TextBox
    Friend WithEvents lblfwname As System.Windows.Forms.Label
    Friend WithEvents grpSWinfo As System.Windows.Forms.GroupBox
    Friend WithEvents lblSWbuild As System.Windows.Forms.Label
    Friend WithEvents lblSWver As System.Windows.Forms.Label
    Friend WithEvents grpStudioSel As System.Windows.Forms.GroupBox
    Friend WithEvents rbstudio5 As System.Windows.Forms.RadioButton
    Friend WithEvents rbstudio4 As System.Windows.Forms.RadioButton
    Friend WithEvents rbstudio6 As System.Windows.Forms.RadioButton

End Class
