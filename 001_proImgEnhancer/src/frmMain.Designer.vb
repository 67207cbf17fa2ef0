<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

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
        Me.lstFile = New System.Windows.Forms.ListBox()
        Me.picResult = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtCX = New System.Windows.Forms.TextBox()
        Me.txtCY = New System.Windows.Forms.TextBox()
        Me.txtCW = New System.Windows.Forms.TextBox()
        Me.txtCH = New System.Windows.Forms.TextBox()
        Me.txtMin = New System.Windows.Forms.TextBox()
        Me.txtMax = New System.Windows.Forms.TextBox()
        Me.rbWhiteOnBlack = New System.Windows.Forms.RadioButton()
        Me.rbBlackOnWhite = New System.Windows.Forms.RadioButton()
        Me.btnGetSetting = New System.Windows.Forms.Button()
        Me.btnExecute = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnMinPlus = New System.Windows.Forms.Button()
        Me.btnMinMinus = New System.Windows.Forms.Button()
        Me.btnMaxMinus = New System.Windows.Forms.Button()
        Me.btnMaxPlus = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.chkUseCustom = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        CType(Me.picResult, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstFile
        '
        Me.lstFile.FormattingEnabled = True
        Me.lstFile.Location = New System.Drawing.Point(12, 202)
        Me.lstFile.Name = "lstFile"
        Me.lstFile.Sorted = True
        Me.lstFile.Size = New System.Drawing.Size(287, 95)
        Me.lstFile.TabIndex = 6
        '
        'picResult
        '
        Me.picResult.Location = New System.Drawing.Point(12, 303)
        Me.picResult.Name = "picResult"
        Me.picResult.Size = New System.Drawing.Size(287, 138)
        Me.picResult.TabIndex = 5
        Me.picResult.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(21, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "CX"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 53)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(21, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "CY"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 83)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(25, 13)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "CW"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(13, 114)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(22, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "CH"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(7, 43)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(57, 13)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Scale Max"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(7, 17)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(54, 13)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "Scale Min"
        '
        'txtCX
        '
        Me.txtCX.Location = New System.Drawing.Point(41, 20)
        Me.txtCX.Name = "txtCX"
        Me.txtCX.Size = New System.Drawing.Size(60, 20)
        Me.txtCX.TabIndex = 13
        '
        'txtCY
        '
        Me.txtCY.Location = New System.Drawing.Point(41, 50)
        Me.txtCY.Name = "txtCY"
        Me.txtCY.Size = New System.Drawing.Size(60, 20)
        Me.txtCY.TabIndex = 14
        '
        'txtCW
        '
        Me.txtCW.Location = New System.Drawing.Point(41, 80)
        Me.txtCW.Name = "txtCW"
        Me.txtCW.Size = New System.Drawing.Size(60, 20)
        Me.txtCW.TabIndex = 15
        '
        'txtCH
        '
        Me.txtCH.Location = New System.Drawing.Point(41, 111)
        Me.txtCH.Name = "txtCH"
        Me.txtCH.Size = New System.Drawing.Size(60, 20)
        Me.txtCH.TabIndex = 16
        '
        'txtMin
        '
        Me.txtMin.Location = New System.Drawing.Point(67, 14)
        Me.txtMin.Name = "txtMin"
        Me.txtMin.Size = New System.Drawing.Size(54, 20)
        Me.txtMin.TabIndex = 17
        '
        'txtMax
        '
        Me.txtMax.Location = New System.Drawing.Point(67, 40)
        Me.txtMax.Name = "txtMax"
        Me.txtMax.Size = New System.Drawing.Size(54, 20)
        Me.txtMax.TabIndex = 18
        '
        'rbWhiteOnBlack
        '
        Me.rbWhiteOnBlack.AutoSize = True
        Me.rbWhiteOnBlack.Checked = True
        Me.rbWhiteOnBlack.Location = New System.Drawing.Point(10, 66)
        Me.rbWhiteOnBlack.Name = "rbWhiteOnBlack"
        Me.rbWhiteOnBlack.Size = New System.Drawing.Size(100, 17)
        Me.rbWhiteOnBlack.TabIndex = 19
        Me.rbWhiteOnBlack.TabStop = True
        Me.rbWhiteOnBlack.Text = "White On Black"
        Me.rbWhiteOnBlack.UseVisualStyleBackColor = True
        '
        'rbBlackOnWhite
        '
        Me.rbBlackOnWhite.AutoSize = True
        Me.rbBlackOnWhite.Location = New System.Drawing.Point(10, 89)
        Me.rbBlackOnWhite.Name = "rbBlackOnWhite"
        Me.rbBlackOnWhite.Size = New System.Drawing.Size(100, 17)
        Me.rbBlackOnWhite.TabIndex = 20
        Me.rbBlackOnWhite.Text = "Black On White"
        Me.rbBlackOnWhite.UseVisualStyleBackColor = True
        '
        'btnGetSetting
        '
        Me.btnGetSetting.Location = New System.Drawing.Point(230, 158)
        Me.btnGetSetting.Name = "btnGetSetting"
        Me.btnGetSetting.Size = New System.Drawing.Size(75, 23)
        Me.btnGetSetting.TabIndex = 21
        Me.btnGetSetting.Text = "Get Setting"
        Me.btnGetSetting.UseVisualStyleBackColor = True
        '
        'btnExecute
        '
        Me.btnExecute.Location = New System.Drawing.Point(129, 158)
        Me.btnExecute.Name = "btnExecute"
        Me.btnExecute.Size = New System.Drawing.Size(75, 23)
        Me.btnExecute.TabIndex = 22
        Me.btnExecute.Text = "Execute"
        Me.btnExecute.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(25, 158)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(81, 23)
        Me.btnSave.TabIndex = 23
        Me.btnSave.Text = "Save Setting"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnMinPlus
        '
        Me.btnMinPlus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMinPlus.Location = New System.Drawing.Point(127, 12)
        Me.btnMinPlus.Name = "btnMinPlus"
        Me.btnMinPlus.Size = New System.Drawing.Size(17, 23)
        Me.btnMinPlus.TabIndex = 24
        Me.btnMinPlus.Text = "+"
        Me.btnMinPlus.UseVisualStyleBackColor = True
        '
        'btnMinMinus
        '
        Me.btnMinMinus.Location = New System.Drawing.Point(150, 12)
        Me.btnMinMinus.Name = "btnMinMinus"
        Me.btnMinMinus.Size = New System.Drawing.Size(18, 23)
        Me.btnMinMinus.TabIndex = 25
        Me.btnMinMinus.Text = "-"
        Me.btnMinMinus.UseVisualStyleBackColor = True
        '
        'btnMaxMinus
        '
        Me.btnMaxMinus.Location = New System.Drawing.Point(150, 38)
        Me.btnMaxMinus.Name = "btnMaxMinus"
        Me.btnMaxMinus.Size = New System.Drawing.Size(18, 23)
        Me.btnMaxMinus.TabIndex = 27
        Me.btnMaxMinus.Text = "-"
        Me.btnMaxMinus.UseVisualStyleBackColor = True
        '
        'btnMaxPlus
        '
        Me.btnMaxPlus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMaxPlus.Location = New System.Drawing.Point(127, 38)
        Me.btnMaxPlus.Name = "btnMaxPlus"
        Me.btnMaxPlus.Size = New System.Drawing.Size(17, 23)
        Me.btnMaxPlus.TabIndex = 26
        Me.btnMaxPlus.Text = "+"
        Me.btnMaxPlus.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtCH)
        Me.GroupBox1.Controls.Add(Me.txtCW)
        Me.GroupBox1.Controls.Add(Me.txtCY)
        Me.GroupBox1.Controls.Add(Me.txtCX)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 9)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(116, 137)
        Me.GroupBox1.TabIndex = 28
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Crop"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnMaxMinus)
        Me.GroupBox2.Controls.Add(Me.btnMaxPlus)
        Me.GroupBox2.Controls.Add(Me.btnMinMinus)
        Me.GroupBox2.Controls.Add(Me.btnMinPlus)
        Me.GroupBox2.Controls.Add(Me.rbBlackOnWhite)
        Me.GroupBox2.Controls.Add(Me.rbWhiteOnBlack)
        Me.GroupBox2.Controls.Add(Me.txtMax)
        Me.GroupBox2.Controls.Add(Me.txtMin)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Location = New System.Drawing.Point(141, 9)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(177, 113)
        Me.GroupBox2.TabIndex = 29
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Text"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(12, 452)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(215, 23)
        Me.ProgressBar1.TabIndex = 30
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(242, 452)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(75, 23)
        Me.btnStart.TabIndex = 31
        Me.btnStart.Text = "Start"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'chkUseCustom
        '
        Me.chkUseCustom.AutoSize = True
        Me.chkUseCustom.Location = New System.Drawing.Point(151, 129)
        Me.chkUseCustom.Name = "chkUseCustom"
        Me.chkUseCustom.Size = New System.Drawing.Size(83, 17)
        Me.chkUseCustom.TabIndex = 32
        Me.chkUseCustom.Text = "Use Custom"
        Me.chkUseCustom.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(230, 126)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 20)
        Me.Button1.TabIndex = 33
        Me.Button1.Text = "Custom"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(329, 192)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.chkUseCustom)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnExecute)
        Me.Controls.Add(Me.btnGetSetting)
        Me.Controls.Add(Me.lstFile)
        Me.Controls.Add(Me.picResult)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.Text = "Infinite Enhancer"
        CType(Me.picResult, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstFile As System.Windows.Forms.ListBox
    Friend WithEvents picResult As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtCX As System.Windows.Forms.TextBox
    Friend WithEvents txtCY As System.Windows.Forms.TextBox
    Friend WithEvents txtCW As System.Windows.Forms.TextBox
    Friend WithEvents txtCH As System.Windows.Forms.TextBox
    Friend WithEvents txtMin As System.Windows.Forms.TextBox
    Friend WithEvents txtMax As System.Windows.Forms.TextBox
    Friend WithEvents rbWhiteOnBlack As System.Windows.Forms.RadioButton
    Friend WithEvents rbBlackOnWhite As System.Windows.Forms.RadioButton
    Friend WithEvents btnGetSetting As System.Windows.Forms.Button
    Friend WithEvents btnExecute As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnMinPlus As System.Windows.Forms.Button
    Friend WithEvents btnMinMinus As System.Windows.Forms.Button
    Friend WithEvents btnMaxMinus As System.Windows.Forms.Button
    Friend WithEvents btnMaxPlus As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents chkUseCustom As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button

End Class
