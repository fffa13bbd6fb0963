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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.cmdGo = New System.Windows.Forms.Button
        Me.txInputFolder = New System.Windows.Forms.TextBox
        Me.txOutputFolder = New System.Windows.Forms.TextBox
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmbFormat = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.chkRecurse = New System.Windows.Forms.CheckBox
        Me.cmdBrowseInput = New System.Windows.Forms.Button
        Me.cmdBrowseOutput = New System.Windows.Forms.Button
        Me.cmdExit = New System.Windows.Forms.Button
        Me.rText1 = New System.Windows.Forms.RichTextBox
        Me.chkAppend = New System.Windows.Forms.CheckBox
        Me.chkOverwrite = New System.Windows.Forms.CheckBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'cmdGo
        '
        Me.cmdGo.Location = New System.Drawing.Point(24, 351)
        Me.cmdGo.Name = "cmdGo"
        Me.cmdGo.Size = New System.Drawing.Size(123, 46)
        Me.cmdGo.TabIndex = 9
        Me.cmdGo.Text = "&Go"
        Me.cmdGo.UseVisualStyleBackColor = True
        '
        'txInputFolder
        '
        Me.txInputFolder.Location = New System.Drawing.Point(24, 45)
        Me.txInputFolder.Name = "txInputFolder"
        Me.txInputFolder.Size = New System.Drawing.Size(292, 25)
        Me.txInputFolder.TabIndex = 1
        Me.txInputFolder.Text = "c:\tmp\bsb"
        '
        'txOutputFolder
        '
        Me.txOutputFolder.Location = New System.Drawing.Point(24, 119)
        Me.txOutputFolder.Name = "txOutputFolder"
        Me.txOutputFolder.Size = New System.Drawing.Size(292, 25)
        Me.txOutputFolder.TabIndex = 4
        Me.txOutputFolder.Text = "c:\tmp\bsb\png"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(26, 403)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(719, 25)
        Me.ProgressBar1.TabIndex = 40
        Me.ProgressBar1.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(21, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(138, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "&Source (bsb) Folder"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(21, 97)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(126, 17)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "&Destination Folder"
        '
        'cmbFormat
        '
        Me.cmbFormat.FormattingEnabled = True
        Me.cmbFormat.Items.AddRange(New Object() {".png", ".jpg", ".tif"})
        Me.cmbFormat.Location = New System.Drawing.Point(24, 195)
        Me.cmbFormat.Name = "cmbFormat"
        Me.cmbFormat.Size = New System.Drawing.Size(152, 25)
        Me.cmbFormat.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(22, 173)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(130, 17)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Output &File Format"
        '
        'chkRecurse
        '
        Me.chkRecurse.AutoSize = True
        Me.chkRecurse.Checked = True
        Me.chkRecurse.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkRecurse.Location = New System.Drawing.Point(24, 244)
        Me.chkRecurse.Name = "chkRecurse"
        Me.chkRecurse.Size = New System.Drawing.Size(146, 21)
        Me.chkRecurse.TabIndex = 7
        Me.chkRecurse.Text = "Search s&ubfolders"
        Me.chkRecurse.UseVisualStyleBackColor = True
        '
        'cmdBrowseInput
        '
        Me.cmdBrowseInput.Location = New System.Drawing.Point(322, 45)
        Me.cmdBrowseInput.Name = "cmdBrowseInput"
        Me.cmdBrowseInput.Size = New System.Drawing.Size(85, 27)
        Me.cmdBrowseInput.TabIndex = 2
        Me.cmdBrowseInput.Text = "&Browse..."
        Me.cmdBrowseInput.UseVisualStyleBackColor = True
        '
        'cmdBrowseOutput
        '
        Me.cmdBrowseOutput.Location = New System.Drawing.Point(322, 119)
        Me.cmdBrowseOutput.Name = "cmdBrowseOutput"
        Me.cmdBrowseOutput.Size = New System.Drawing.Size(85, 27)
        Me.cmdBrowseOutput.TabIndex = 5
        Me.cmdBrowseOutput.Text = "B&rowse..."
        Me.cmdBrowseOutput.UseVisualStyleBackColor = True
        '
        'cmdExit
        '
        Me.cmdExit.Location = New System.Drawing.Point(179, 351)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(123, 46)
        Me.cmdExit.TabIndex = 10
        Me.cmdExit.Text = "E&xit"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'rText1
        '
        Me.rText1.Location = New System.Drawing.Point(427, 23)
        Me.rText1.Name = "rText1"
        Me.rText1.Size = New System.Drawing.Size(318, 358)
        Me.rText1.TabIndex = 11
        Me.rText1.Text = ""
        '
        'chkAppend
        '
        Me.chkAppend.AutoSize = True
        Me.chkAppend.Checked = True
        Me.chkAppend.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAppend.Location = New System.Drawing.Point(24, 271)
        Me.chkAppend.Name = "chkAppend"
        Me.chkAppend.Size = New System.Drawing.Size(230, 21)
        Me.chkAppend.TabIndex = 8
        Me.chkAppend.Text = "&Append BSB name to file name"
        Me.chkAppend.UseVisualStyleBackColor = True
        '
        'chkOverwrite
        '
        Me.chkOverwrite.AutoSize = True
        Me.chkOverwrite.Checked = True
        Me.chkOverwrite.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkOverwrite.Location = New System.Drawing.Point(24, 298)
        Me.chkOverwrite.Name = "chkOverwrite"
        Me.chkOverwrite.Size = New System.Drawing.Size(173, 21)
        Me.chkOverwrite.TabIndex = 41
        Me.chkOverwrite.Text = "&Overwrite existing files"
        Me.chkOverwrite.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(290, 205)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(96, 77)
        Me.Button1.TabIndex = 42
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(767, 440)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.chkOverwrite)
        Me.Controls.Add(Me.chkAppend)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.cmdBrowseOutput)
        Me.Controls.Add(Me.cmdBrowseInput)
        Me.Controls.Add(Me.chkRecurse)
        Me.Controls.Add(Me.rText1)
        Me.Controls.Add(Me.cmbFormat)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.txOutputFolder)
        Me.Controls.Add(Me.txInputFolder)
        Me.Controls.Add(Me.cmdGo)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.Text = "BSB Converter"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdGo As System.Windows.Forms.Button
    Friend WithEvents txInputFolder As System.Windows.Forms.TextBox
    Friend WithEvents txOutputFolder As System.Windows.Forms.TextBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbFormat As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkRecurse As System.Windows.Forms.CheckBox
    Friend WithEvents cmdBrowseInput As System.Windows.Forms.Button
    Friend WithEvents cmdBrowseOutput As System.Windows.Forms.Button
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents rText1 As System.Windows.Forms.RichTextBox
    Friend WithEvents chkAppend As System.Windows.Forms.CheckBox
    Friend WithEvents chkOverwrite As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button

End Class
