<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lblsfolder = New System.Windows.Forms.Label
        Me.butSfolder = New System.Windows.Forms.Button
        Me.Folder = New System.Windows.Forms.RadioButton
        Me.CDwg = New System.Windows.Forms.RadioButton
        Me.FolderBrowser = New System.Windows.Forms.FolderBrowserDialog
        Me.butConvert = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.lstMappingFiles = New System.Windows.Forms.ListBox
        Me.FileBrowser = New System.Windows.Forms.OpenFileDialog
        Me.lblFileName = New System.Windows.Forms.Label
        Me.butFile = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblsfolder)
        Me.GroupBox1.Controls.Add(Me.butFile)
        Me.GroupBox1.Controls.Add(Me.butSfolder)
        Me.GroupBox1.Controls.Add(Me.lblFileName)
        Me.GroupBox1.Controls.Add(Me.Folder)
        Me.GroupBox1.Controls.Add(Me.CDwg)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 22)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(475, 91)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Files to Convert"
        '
        'lblsfolder
        '
        Me.lblsfolder.AutoSize = True
        Me.lblsfolder.Location = New System.Drawing.Point(221, 58)
        Me.lblsfolder.Name = "lblsfolder"
        Me.lblsfolder.Size = New System.Drawing.Size(48, 13)
        Me.lblsfolder.TabIndex = 1
        Me.lblsfolder.Text = "C:\DXFs"
        '
        'butSfolder
        '
        Me.butSfolder.Location = New System.Drawing.Point(117, 54)
        Me.butSfolder.Name = "butSfolder"
        Me.butSfolder.Size = New System.Drawing.Size(89, 20)
        Me.butSfolder.TabIndex = 0
        Me.butSfolder.Text = "Source Folder"
        Me.butSfolder.UseVisualStyleBackColor = True
        '
        'Folder
        '
        Me.Folder.AutoSize = True
        Me.Folder.Location = New System.Drawing.Point(15, 54)
        Me.Folder.Name = "Folder"
        Me.Folder.Size = New System.Drawing.Size(99, 17)
        Me.Folder.TabIndex = 1
        Me.Folder.TabStop = True
        Me.Folder.Text = "Folder Contents"
        Me.Folder.UseVisualStyleBackColor = True
        '
        'CDwg
        '
        Me.CDwg.AutoSize = True
        Me.CDwg.Location = New System.Drawing.Point(15, 19)
        Me.CDwg.Name = "CDwg"
        Me.CDwg.Size = New System.Drawing.Size(96, 17)
        Me.CDwg.TabIndex = 0
        Me.CDwg.TabStop = True
        Me.CDwg.Text = "Single Drawing"
        Me.CDwg.UseVisualStyleBackColor = True
        '
        'butConvert
        '
        Me.butConvert.Location = New System.Drawing.Point(18, 116)
        Me.butConvert.Name = "butConvert"
        Me.butConvert.Size = New System.Drawing.Size(56, 27)
        Me.butConvert.TabIndex = 1
        Me.butConvert.Text = "Convert"
        Me.butConvert.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(82, 123)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(118, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Available Mapping Files"
        '
        'lstMappingFiles
        '
        Me.lstMappingFiles.AllowDrop = True
        Me.lstMappingFiles.FormattingEnabled = True
        Me.lstMappingFiles.Location = New System.Drawing.Point(206, 119)
        Me.lstMappingFiles.Name = "lstMappingFiles"
        Me.lstMappingFiles.Size = New System.Drawing.Size(169, 108)
        Me.lstMappingFiles.TabIndex = 4
        '
        'FileBrowser
        '
        Me.FileBrowser.FileName = "FileBrowser"
        Me.FileBrowser.Filter = "DXF Files|*.dxf"
        '
        'lblFileName
        '
        Me.lblFileName.AutoSize = True
        Me.lblFileName.Location = New System.Drawing.Point(191, 21)
        Me.lblFileName.Name = "lblFileName"
        Me.lblFileName.Size = New System.Drawing.Size(25, 13)
        Me.lblFileName.TabIndex = 3
        Me.lblFileName.Text = "???"
        '
        'butFile
        '
        Me.butFile.Location = New System.Drawing.Point(117, 17)
        Me.butFile.Name = "butFile"
        Me.butFile.Size = New System.Drawing.Size(66, 20)
        Me.butFile.TabIndex = 4
        Me.butFile.Text = "Select File"
        Me.butFile.UseVisualStyleBackColor = True
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(498, 243)
        Me.Controls.Add(Me.lstMappingFiles)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.butConvert)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "MainForm"
        Me.Text = "Convert PDMS DXF to DWG"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblsfolder As System.Windows.Forms.Label
    Friend WithEvents butSfolder As System.Windows.Forms.Button
    Friend WithEvents Folder As System.Windows.Forms.RadioButton
    Friend WithEvents CDwg As System.Windows.Forms.RadioButton
    Friend WithEvents FolderBrowser As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents butConvert As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lstMappingFiles As System.Windows.Forms.ListBox
    Friend WithEvents FileBrowser As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lblFileName As System.Windows.Forms.Label
    Friend WithEvents butFile As System.Windows.Forms.Button

End Class
