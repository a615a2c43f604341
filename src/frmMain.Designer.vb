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
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtMainDB = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtNewDB = New System.Windows.Forms.TextBox
        Me.btnGo = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.btnBrowseMain = New System.Windows.Forms.Button
        Me.btnBrowseNew = New System.Windows.Forms.Button
        Me.cbSkipArchived = New System.Windows.Forms.CheckBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.pBar = New System.Windows.Forms.ProgressBar
        Me.lblProgress = New System.Windows.Forms.Label
        Me.lblCountMain = New System.Windows.Forms.Label
        Me.lblCountNew = New System.Windows.Forms.Label
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.cbCopyDocs = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(224, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Main database (files will be added to this one):"
        '
        'txtMainDB
        '
        Me.txtMainDB.Location = New System.Drawing.Point(15, 36)
        Me.txtMainDB.Name = "txtMainDB"
        Me.txtMainDB.ReadOnly = True
        Me.txtMainDB.Size = New System.Drawing.Size(331, 20)
        Me.txtMainDB.TabIndex = 1
        Me.txtMainDB.TabStop = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 72)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(165, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Select database wilth files to add:"
        '
        'txtNewDB
        '
        Me.txtNewDB.Location = New System.Drawing.Point(15, 88)
        Me.txtNewDB.Name = "txtNewDB"
        Me.txtNewDB.ReadOnly = True
        Me.txtNewDB.Size = New System.Drawing.Size(331, 20)
        Me.txtNewDB.TabIndex = 3
        Me.txtNewDB.TabStop = False
        '
        'btnGo
        '
        Me.btnGo.Location = New System.Drawing.Point(302, 167)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(75, 23)
        Me.btnGo.TabIndex = 4
        Me.btnGo.Text = "Import"
        Me.btnGo.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(12, 167)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "Close"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'btnBrowseMain
        '
        Me.btnBrowseMain.Location = New System.Drawing.Point(352, 33)
        Me.btnBrowseMain.Name = "btnBrowseMain"
        Me.btnBrowseMain.Size = New System.Drawing.Size(25, 23)
        Me.btnBrowseMain.TabIndex = 6
        Me.btnBrowseMain.Text = "..."
        Me.btnBrowseMain.UseVisualStyleBackColor = True
        '
        'btnBrowseNew
        '
        Me.btnBrowseNew.Location = New System.Drawing.Point(352, 86)
        Me.btnBrowseNew.Name = "btnBrowseNew"
        Me.btnBrowseNew.Size = New System.Drawing.Size(25, 23)
        Me.btnBrowseNew.TabIndex = 7
        Me.btnBrowseNew.Text = "..."
        Me.btnBrowseNew.UseVisualStyleBackColor = True
        '
        'cbSkipArchived
        '
        Me.cbSkipArchived.AutoSize = True
        Me.cbSkipArchived.Checked = True
        Me.cbSkipArchived.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSkipArchived.Location = New System.Drawing.Point(15, 114)
        Me.cbSkipArchived.Name = "cbSkipArchived"
        Me.cbSkipArchived.Size = New System.Drawing.Size(147, 17)
        Me.cbSkipArchived.TabIndex = 8
        Me.cbSkipArchived.Text = "Don't import archived files"
        Me.cbSkipArchived.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(179, 115)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(205, 13)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Important!  Back up your data first!"
        '
        'pBar
        '
        Me.pBar.Location = New System.Drawing.Point(93, 177)
        Me.pBar.Name = "pBar"
        Me.pBar.Size = New System.Drawing.Size(203, 13)
        Me.pBar.TabIndex = 10
        Me.pBar.Visible = False
        '
        'lblProgress
        '
        Me.lblProgress.Location = New System.Drawing.Point(101, 161)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(195, 13)
        Me.lblProgress.TabIndex = 11
        Me.lblProgress.Text = "lblStatus"
        Me.lblProgress.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblProgress.Visible = False
        '
        'lblCountMain
        '
        Me.lblCountMain.Location = New System.Drawing.Point(242, 18)
        Me.lblCountMain.Name = "lblCountMain"
        Me.lblCountMain.Size = New System.Drawing.Size(89, 15)
        Me.lblCountMain.TabIndex = 12
        Me.lblCountMain.Text = "0 files"
        Me.lblCountMain.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCountNew
        '
        Me.lblCountNew.Location = New System.Drawing.Point(214, 67)
        Me.lblCountNew.Name = "lblCountNew"
        Me.lblCountNew.Size = New System.Drawing.Size(117, 18)
        Me.lblCountNew.TabIndex = 13
        Me.lblCountNew.Text = "0 files"
        Me.lblCountNew.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'cbCopyDocs
        '
        Me.cbCopyDocs.AutoSize = True
        Me.cbCopyDocs.Checked = True
        Me.cbCopyDocs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbCopyDocs.Location = New System.Drawing.Point(15, 133)
        Me.cbCopyDocs.Name = "cbCopyDocs"
        Me.cbCopyDocs.Size = New System.Drawing.Size(138, 17)
        Me.cbCopyDocs.TabIndex = 14
        Me.cbCopyDocs.Text = "Import client documents"
        Me.cbCopyDocs.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(392, 202)
        Me.Controls.Add(Me.cbCopyDocs)
        Me.Controls.Add(Me.lblCountNew)
        Me.Controls.Add(Me.lblCountMain)
        Me.Controls.Add(Me.lblProgress)
        Me.Controls.Add(Me.pBar)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cbSkipArchived)
        Me.Controls.Add(Me.btnBrowseNew)
        Me.Controls.Add(Me.btnBrowseMain)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.btnGo)
        Me.Controls.Add(Me.txtNewDB)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtMainDB)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CalveRa One File Import"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtMainDB As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtNewDB As System.Windows.Forms.TextBox
    Friend WithEvents btnGo As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents btnBrowseMain As System.Windows.Forms.Button
    Friend WithEvents btnBrowseNew As System.Windows.Forms.Button
    Friend WithEvents cbSkipArchived As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents pBar As System.Windows.Forms.ProgressBar
    Friend WithEvents lblProgress As System.Windows.Forms.Label
    Friend WithEvents lblCountMain As System.Windows.Forms.Label
    Friend WithEvents lblCountNew As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents cbCopyDocs As System.Windows.Forms.CheckBox

End Class
