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
        Me.textITunesXML = New System.Windows.Forms.TextBox()
        Me.btBrowseITunesXML = New System.Windows.Forms.Button()
        Me.labelITunesXML = New System.Windows.Forms.Label()
        Me.textExportFolder = New System.Windows.Forms.TextBox()
        Me.labelExportFolder = New System.Windows.Forms.Label()
        Me.btBrowseExportFolder = New System.Windows.Forms.Button()
        Me.btStart = New System.Windows.Forms.Button()
        Me.progressBar = New System.Windows.Forms.ProgressBar()
        Me.chkIncludeDisabled = New System.Windows.Forms.CheckBox()
        Me.chkOnlyCopyMP3 = New System.Windows.Forms.CheckBox()
        Me.chkExportPlaylistInOneFolder = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'textITunesXML
        '
        Me.textITunesXML.Location = New System.Drawing.Point(12, 24)
        Me.textITunesXML.Name = "textITunesXML"
        Me.textITunesXML.Size = New System.Drawing.Size(488, 20)
        Me.textITunesXML.TabIndex = 0
        '
        'btBrowseITunesXML
        '
        Me.btBrowseITunesXML.Location = New System.Drawing.Point(506, 24)
        Me.btBrowseITunesXML.Name = "btBrowseITunesXML"
        Me.btBrowseITunesXML.Size = New System.Drawing.Size(78, 20)
        Me.btBrowseITunesXML.TabIndex = 1
        Me.btBrowseITunesXML.Text = "Browse..."
        Me.btBrowseITunesXML.UseVisualStyleBackColor = True
        '
        'labelITunesXML
        '
        Me.labelITunesXML.AutoSize = True
        Me.labelITunesXML.Location = New System.Drawing.Point(15, 10)
        Me.labelITunesXML.Name = "labelITunesXML"
        Me.labelITunesXML.Size = New System.Drawing.Size(109, 13)
        Me.labelITunesXML.TabIndex = 2
        Me.labelITunesXML.Text = "iTunes XML/Text File"
        '
        'textExportFolder
        '
        Me.textExportFolder.Location = New System.Drawing.Point(12, 71)
        Me.textExportFolder.Name = "textExportFolder"
        Me.textExportFolder.Size = New System.Drawing.Size(487, 20)
        Me.textExportFolder.TabIndex = 3
        '
        'labelExportFolder
        '
        Me.labelExportFolder.AutoSize = True
        Me.labelExportFolder.Location = New System.Drawing.Point(13, 54)
        Me.labelExportFolder.Name = "labelExportFolder"
        Me.labelExportFolder.Size = New System.Drawing.Size(69, 13)
        Me.labelExportFolder.TabIndex = 4
        Me.labelExportFolder.Text = "Export Folder"
        '
        'btBrowseExportFolder
        '
        Me.btBrowseExportFolder.Location = New System.Drawing.Point(506, 71)
        Me.btBrowseExportFolder.Name = "btBrowseExportFolder"
        Me.btBrowseExportFolder.Size = New System.Drawing.Size(77, 20)
        Me.btBrowseExportFolder.TabIndex = 5
        Me.btBrowseExportFolder.Text = "Browse..."
        Me.btBrowseExportFolder.UseVisualStyleBackColor = True
        '
        'btStart
        '
        Me.btStart.Location = New System.Drawing.Point(532, 143)
        Me.btStart.Name = "btStart"
        Me.btStart.Size = New System.Drawing.Size(102, 26)
        Me.btStart.TabIndex = 6
        Me.btStart.Text = "Start"
        Me.btStart.UseVisualStyleBackColor = True
        '
        'progressBar
        '
        Me.progressBar.Location = New System.Drawing.Point(12, 143)
        Me.progressBar.Name = "progressBar"
        Me.progressBar.Size = New System.Drawing.Size(446, 23)
        Me.progressBar.TabIndex = 7
        '
        'chkIncludeDisabled
        '
        Me.chkIncludeDisabled.AutoSize = True
        Me.chkIncludeDisabled.Location = New System.Drawing.Point(15, 104)
        Me.chkIncludeDisabled.Name = "chkIncludeDisabled"
        Me.chkIncludeDisabled.Size = New System.Drawing.Size(149, 17)
        Me.chkIncludeDisabled.TabIndex = 8
        Me.chkIncludeDisabled.Text = "Include unchecked songs"
        Me.chkIncludeDisabled.UseVisualStyleBackColor = True
        '
        'chkOnlyCopyMP3
        '
        Me.chkOnlyCopyMP3.AutoSize = True
        Me.chkOnlyCopyMP3.Checked = True
        Me.chkOnlyCopyMP3.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkOnlyCopyMP3.Location = New System.Drawing.Point(192, 104)
        Me.chkOnlyCopyMP3.Name = "chkOnlyCopyMP3"
        Me.chkOnlyCopyMP3.Size = New System.Drawing.Size(119, 17)
        Me.chkOnlyCopyMP3.TabIndex = 9
        Me.chkOnlyCopyMP3.Text = "Only copy MP3 files"
        Me.chkOnlyCopyMP3.UseVisualStyleBackColor = True
        '
        'chkExportPlaylistInOneFolder
        '
        Me.chkExportPlaylistInOneFolder.AutoSize = True
        Me.chkExportPlaylistInOneFolder.Location = New System.Drawing.Point(338, 104)
        Me.chkExportPlaylistInOneFolder.Name = "chkExportPlaylistInOneFolder"
        Me.chkExportPlaylistInOneFolder.Size = New System.Drawing.Size(144, 17)
        Me.chkExportPlaylistInOneFolder.TabIndex = 10
        Me.chkExportPlaylistInOneFolder.Text = "Export into a single folder"
        Me.chkExportPlaylistInOneFolder.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(646, 178)
        Me.Controls.Add(Me.chkExportPlaylistInOneFolder)
        Me.Controls.Add(Me.chkOnlyCopyMP3)
        Me.Controls.Add(Me.chkIncludeDisabled)
        Me.Controls.Add(Me.progressBar)
        Me.Controls.Add(Me.btStart)
        Me.Controls.Add(Me.btBrowseExportFolder)
        Me.Controls.Add(Me.labelExportFolder)
        Me.Controls.Add(Me.textExportFolder)
        Me.Controls.Add(Me.labelITunesXML)
        Me.Controls.Add(Me.btBrowseITunesXML)
        Me.Controls.Add(Me.textITunesXML)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.Text = "iTunes Exporter"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents textITunesXML As System.Windows.Forms.TextBox
    Friend WithEvents btBrowseITunesXML As System.Windows.Forms.Button
    Friend WithEvents labelITunesXML As System.Windows.Forms.Label
    Friend WithEvents textExportFolder As System.Windows.Forms.TextBox
    Friend WithEvents labelExportFolder As System.Windows.Forms.Label
    Friend WithEvents btBrowseExportFolder As System.Windows.Forms.Button
    Friend WithEvents btStart As System.Windows.Forms.Button
    Friend WithEvents progressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents chkIncludeDisabled As System.Windows.Forms.CheckBox
    Friend WithEvents chkOnlyCopyMP3 As System.Windows.Forms.CheckBox
    Friend WithEvents chkExportPlaylistInOneFolder As System.Windows.Forms.CheckBox

End Class
