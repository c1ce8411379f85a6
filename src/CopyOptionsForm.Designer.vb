<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CopyOptionsForm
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
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdSelectFolder = New System.Windows.Forms.Button
        Me.cmdSelectSubFolders = New System.Windows.Forms.Button
        Me.cmdSelectDrawings = New System.Windows.Forms.Button
        Me.chXrefs = New System.Windows.Forms.CheckBox
        Me.cmdSelectAllOpen = New System.Windows.Forms.Button
        Me.cmdSelectDXEs = New System.Windows.Forms.Button
        Me.chKeepDate = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(209, 281)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(123, 34)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdSelectFolder
        '
        Me.cmdSelectFolder.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdSelectFolder.Location = New System.Drawing.Point(12, 12)
        Me.cmdSelectFolder.Name = "cmdSelectFolder"
        Me.cmdSelectFolder.Size = New System.Drawing.Size(319, 34)
        Me.cmdSelectFolder.TabIndex = 4
        Me.cmdSelectFolder.Text = "Folder"
        Me.cmdSelectFolder.UseVisualStyleBackColor = True
        '
        'cmdSelectSubFolders
        '
        Me.cmdSelectSubFolders.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdSelectSubFolders.Location = New System.Drawing.Point(12, 52)
        Me.cmdSelectSubFolders.Name = "cmdSelectSubFolders"
        Me.cmdSelectSubFolders.Size = New System.Drawing.Size(319, 34)
        Me.cmdSelectSubFolders.TabIndex = 5
        Me.cmdSelectSubFolders.Text = "Folder and Subfolders"
        Me.cmdSelectSubFolders.UseVisualStyleBackColor = True
        '
        'cmdSelectDrawings
        '
        Me.cmdSelectDrawings.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdSelectDrawings.Location = New System.Drawing.Point(12, 92)
        Me.cmdSelectDrawings.Name = "cmdSelectDrawings"
        Me.cmdSelectDrawings.Size = New System.Drawing.Size(319, 34)
        Me.cmdSelectDrawings.TabIndex = 6
        Me.cmdSelectDrawings.Text = "Drawings"
        Me.cmdSelectDrawings.UseVisualStyleBackColor = True
        '
        'chXrefs
        '
        Me.chXrefs.AutoSize = True
        Me.chXrefs.Location = New System.Drawing.Point(12, 189)
        Me.chXrefs.Name = "chXrefs"
        Me.chXrefs.Size = New System.Drawing.Size(180, 17)
        Me.chXrefs.TabIndex = 7
        Me.chXrefs.Text = "Enable Scanning inside Xrefs"
        Me.chXrefs.UseVisualStyleBackColor = True
        '
        'cmdSelectAllOpen
        '
        Me.cmdSelectAllOpen.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdSelectAllOpen.Location = New System.Drawing.Point(12, 136)
        Me.cmdSelectAllOpen.Name = "cmdSelectAllOpen"
        Me.cmdSelectAllOpen.Size = New System.Drawing.Size(319, 34)
        Me.cmdSelectAllOpen.TabIndex = 8
        Me.cmdSelectAllOpen.Text = "Open File(s)"
        Me.cmdSelectAllOpen.UseVisualStyleBackColor = True
        '
        'cmdSelectDXEs
        '
        Me.cmdSelectDXEs.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdSelectDXEs.Location = New System.Drawing.Point(12, 241)
        Me.cmdSelectDXEs.Name = "cmdSelectDXEs"
        Me.cmdSelectDXEs.Size = New System.Drawing.Size(319, 34)
        Me.cmdSelectDXEs.TabIndex = 9
        Me.cmdSelectDXEs.Text = "Cuick Select Objects (DXE's)"
        Me.cmdSelectDXEs.UseVisualStyleBackColor = True
        '
        'chKeepDate
        '
        Me.chKeepDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chKeepDate.AutoSize = True
        Me.chKeepDate.Location = New System.Drawing.Point(12, 212)
        Me.chKeepDate.Name = "chKeepDate"
        Me.chKeepDate.Size = New System.Drawing.Size(83, 17)
        Me.chKeepDate.TabIndex = 10
        Me.chKeepDate.Text = "Keep Date"
        Me.chKeepDate.UseVisualStyleBackColor = True
        '
        'SettingsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(344, 327)
        Me.Controls.Add(Me.chKeepDate)
        Me.Controls.Add(Me.cmdSelectDXEs)
        Me.Controls.Add(Me.cmdSelectAllOpen)
        Me.Controls.Add(Me.chXrefs)
        Me.Controls.Add(Me.cmdSelectDrawings)
        Me.Controls.Add(Me.cmdSelectSubFolders)
        Me.Controls.Add(Me.cmdSelectFolder)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SettingsForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Drawings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdSelectFolder As System.Windows.Forms.Button
    Public WithEvents cmdSelectSubFolders As System.Windows.Forms.Button
    Public WithEvents cmdSelectDrawings As System.Windows.Forms.Button
    Public WithEvents chXrefs As System.Windows.Forms.CheckBox
    Public WithEvents cmdSelectAllOpen As System.Windows.Forms.Button
    Public WithEvents cmdSelectDXEs As System.Windows.Forms.Button
    Friend WithEvents chKeepDate As System.Windows.Forms.CheckBox
End Class
