<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEdit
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
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.PathGroup = New System.Windows.Forms.GroupBox()
        Me.FixedPathRadio = New System.Windows.Forms.RadioButton()
        Me.SavedPathRadio = New System.Windows.Forms.RadioButton()
        Me.TargetGroup = New System.Windows.Forms.GroupBox()
        Me.TargetFixedRadio = New System.Windows.Forms.RadioButton()
        Me.RenameRadio = New System.Windows.Forms.RadioButton()
        Me.CopyFileNameButton = New System.Windows.Forms.Button()
        Me.FindTextBox = New System.Windows.Forms.TextBox()
        Me.ReplaceTextBox = New System.Windows.Forms.TextBox()
        Me.FindLabel = New System.Windows.Forms.Label()
        Me.ReplaceLabel = New System.Windows.Forms.Label()
        Me.FindAndReplaceButton = New System.Windows.Forms.Button()
        Me.DetachButton = New System.Windows.Forms.Button()
        Me.ChangeToOverlayButton = New System.Windows.Forms.Button()
        Me.ChangeToAttachedButton = New System.Windows.Forms.Button()
        Me.UnloadButton = New System.Windows.Forms.Button()
        Me.ReloadButton = New System.Windows.Forms.Button()
        Me.BindGroup = New System.Windows.Forms.GroupBox()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.ClearButton = New System.Windows.Forms.Button()
        Me.BindInsertButton = New System.Windows.Forms.Button()
        Me.BindButton = New System.Windows.Forms.Button()
        Me.FindReplaceGroup = New System.Windows.Forms.GroupBox()
        Me.PathGroup.SuspendLayout()
        Me.TargetGroup.SuspendLayout()
        Me.BindGroup.SuspendLayout()
        Me.FindReplaceGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(283, 631)
        Me.CloseButton.Name = "cmdCancel"
        Me.CloseButton.Size = New System.Drawing.Size(103, 33)
        Me.CloseButton.TabIndex = 0
        Me.CloseButton.Text = "Cancel"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'PathGroup
        '
        Me.PathGroup.Controls.Add(Me.FixedPathRadio)
        Me.PathGroup.Controls.Add(Me.SavedPathRadio)
        Me.PathGroup.Location = New System.Drawing.Point(12, 24)
        Me.PathGroup.Name = "GroupBox1"
        Me.PathGroup.Size = New System.Drawing.Size(170, 106)
        Me.PathGroup.TabIndex = 1
        Me.PathGroup.TabStop = False
        Me.PathGroup.Text = "Methods applying to :"
        '
        'FixedPathRadio
        '
        Me.FixedPathRadio.AutoSize = True
        Me.FixedPathRadio.Location = New System.Drawing.Point(19, 51)
        Me.FixedPathRadio.Name = "opFixedPath"
        Me.FixedPathRadio.Size = New System.Drawing.Size(75, 17)
        Me.FixedPathRadio.TabIndex = 5
        Me.FixedPathRadio.Text = "Fixed Path"
        Me.FixedPathRadio.UseVisualStyleBackColor = True
        '
        'SavedPathRadio
        '
        Me.SavedPathRadio.AutoSize = True
        Me.SavedPathRadio.Location = New System.Drawing.Point(19, 28)
        Me.SavedPathRadio.Name = "opSavedPath"
        Me.SavedPathRadio.Size = New System.Drawing.Size(81, 17)
        Me.SavedPathRadio.TabIndex = 5
        Me.SavedPathRadio.Text = "Saved Path"
        Me.SavedPathRadio.UseVisualStyleBackColor = True
        '
        'TargetGroup
        '
        Me.TargetGroup.Controls.Add(Me.TargetFixedRadio)
        Me.TargetGroup.Controls.Add(Me.RenameRadio)
        Me.TargetGroup.Location = New System.Drawing.Point(188, 24)
        Me.TargetGroup.Name = "GroupBox2"
        Me.TargetGroup.Size = New System.Drawing.Size(180, 106)
        Me.TargetGroup.TabIndex = 2
        Me.TargetGroup.TabStop = False
        Me.TargetGroup.Text = "Renaming"
        '
        'TargetFixedRadio
        '
        Me.TargetFixedRadio.AutoSize = True
        Me.TargetFixedRadio.Location = New System.Drawing.Point(17, 51)
        Me.TargetFixedRadio.Name = "opFixedPath2"
        Me.TargetFixedRadio.Size = New System.Drawing.Size(75, 17)
        Me.TargetFixedRadio.TabIndex = 5
        Me.TargetFixedRadio.Text = "Fixed Path"
        Me.TargetFixedRadio.UseVisualStyleBackColor = True
        '
        'RenameRadio
        '
        Me.RenameRadio.AutoSize = True
        Me.RenameRadio.Checked = True
        Me.RenameRadio.Location = New System.Drawing.Point(17, 28)
        Me.RenameRadio.Name = "opRename2"
        Me.RenameRadio.Size = New System.Drawing.Size(81, 17)
        Me.RenameRadio.TabIndex = 5
        Me.RenameRadio.TabStop = True
        Me.RenameRadio.Text = "Saved Path"
        Me.RenameRadio.UseVisualStyleBackColor = True
        '
        'CopyFileNameButton
        '
        Me.CopyFileNameButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.CopyFileNameButton.Location = New System.Drawing.Point(188, 136)
        Me.CopyFileNameButton.Name = "cmdCopyFileName"
        Me.CopyFileNameButton.Size = New System.Drawing.Size(180, 34)
        Me.CopyFileNameButton.TabIndex = 3
        Me.CopyFileNameButton.Text = "CopyFileName"
        Me.CopyFileNameButton.UseVisualStyleBackColor = True
        '
        'FindTextBox
        '
        Me.FindTextBox.Location = New System.Drawing.Point(12, 215)
        Me.FindTextBox.Name = "txFind"
        Me.FindTextBox.Size = New System.Drawing.Size(170, 20)
        Me.FindTextBox.TabIndex = 4
        '
        'ReplaceTextBox
        '
        Me.ReplaceTextBox.Location = New System.Drawing.Point(188, 215)
        Me.ReplaceTextBox.Name = "txReplace"
        Me.ReplaceTextBox.Size = New System.Drawing.Size(180, 20)
        Me.ReplaceTextBox.TabIndex = 5
        '
        'FindLabel
        '
        Me.FindLabel.AutoSize = True
        Me.FindLabel.Location = New System.Drawing.Point(12, 197)
        Me.FindLabel.Name = "Label1"
        Me.FindLabel.Size = New System.Drawing.Size(128, 13)
        Me.FindLabel.TabIndex = 8
        Me.FindLabel.Text = "Find in File (wildcard *)"
        '
        'ReplaceLabel
        '
        Me.ReplaceLabel.AutoSize = True
        Me.ReplaceLabel.Location = New System.Drawing.Point(199, 197)
        Me.ReplaceLabel.Name = "Label2"
        Me.ReplaceLabel.Size = New System.Drawing.Size(72, 13)
        Me.ReplaceLabel.TabIndex = 8
        Me.ReplaceLabel.Text = "New Fix Path"
        '
        'FindAndReplaceButton
        '
        Me.FindAndReplaceButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.FindAndReplaceButton.Location = New System.Drawing.Point(188, 241)
        Me.FindAndReplaceButton.Name = "cmdFindAndReplace"
        Me.FindAndReplaceButton.Size = New System.Drawing.Size(180, 34)
        Me.FindAndReplaceButton.TabIndex = 6
        Me.FindAndReplaceButton.Text = "Find and Replace"
        Me.FindAndReplaceButton.UseVisualStyleBackColor = True
        '
        'DetachButton
        '
        Me.DetachButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.DetachButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.DetachButton.Location = New System.Drawing.Point(12, 109)
        Me.DetachButton.Name = "cmdDetach"
        Me.DetachButton.Size = New System.Drawing.Size(116, 34)
        Me.DetachButton.TabIndex = 3
        Me.DetachButton.Text = "Detach"
        Me.DetachButton.UseVisualStyleBackColor = True
        '
        'ChangeToOverlayButton
        '
        Me.ChangeToOverlayButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ChangeToOverlayButton.Location = New System.Drawing.Point(12, 149)
        Me.ChangeToOverlayButton.Name = "cmdChangeToOverlay"
        Me.ChangeToOverlayButton.Size = New System.Drawing.Size(240, 34)
        Me.ChangeToOverlayButton.TabIndex = 4
        Me.ChangeToOverlayButton.Text = "Change to Overlay"
        Me.ChangeToOverlayButton.UseVisualStyleBackColor = True
        '
        'ChangeToAttachedButton
        '
        Me.ChangeToAttachedButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ChangeToAttachedButton.Location = New System.Drawing.Point(12, 189)
        Me.ChangeToAttachedButton.Name = "cmdChangeToAttached"
        Me.ChangeToAttachedButton.Size = New System.Drawing.Size(240, 34)
        Me.ChangeToAttachedButton.TabIndex = 4
        Me.ChangeToAttachedButton.Text = "Change to Attached"
        Me.ChangeToAttachedButton.UseVisualStyleBackColor = True
        '
        'UnloadButton
        '
        Me.UnloadButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.UnloadButton.Location = New System.Drawing.Point(12, 29)
        Me.UnloadButton.Name = "cmdUnload"
        Me.UnloadButton.Size = New System.Drawing.Size(116, 34)
        Me.UnloadButton.TabIndex = 1
        Me.UnloadButton.Text = "Unload"
        Me.UnloadButton.UseVisualStyleBackColor = True
        '
        'ReloadButton
        '
        Me.ReloadButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ReloadButton.Location = New System.Drawing.Point(12, 69)
        Me.ReloadButton.Name = "cmdReload"
        Me.ReloadButton.Size = New System.Drawing.Size(116, 34)
        Me.ReloadButton.TabIndex = 2
        Me.ReloadButton.Text = "Reload"
        Me.ReloadButton.UseVisualStyleBackColor = True
        '
        'BindGroup
        '
        Me.BindGroup.Controls.Add(Me.DescriptionLabel)
        Me.BindGroup.Controls.Add(Me.ChangeToOverlayButton)
        Me.BindGroup.Controls.Add(Me.UnloadButton)
        Me.BindGroup.Controls.Add(Me.DetachButton)
        Me.BindGroup.Controls.Add(Me.ReloadButton)
        Me.BindGroup.Controls.Add(Me.ClearButton)
        Me.BindGroup.Controls.Add(Me.BindInsertButton)
        Me.BindGroup.Controls.Add(Me.BindButton)
        Me.BindGroup.Controls.Add(Me.ChangeToAttachedButton)
        Me.BindGroup.Location = New System.Drawing.Point(12, 311)
        Me.BindGroup.Name = "GroupBox3"
        Me.BindGroup.Size = New System.Drawing.Size(374, 311)
        Me.BindGroup.TabIndex = 2
        Me.BindGroup.TabStop = False
        Me.BindGroup.Text = "AutoCAD Xref Methods applying to Multi-Selected Xrefs"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Location = New System.Drawing.Point(168, 38)
        Me.DescriptionLabel.Name = "lbBricsCADDesc"
        Me.DescriptionLabel.Size = New System.Drawing.Size(191, 90)
        Me.DescriptionLabel.TabIndex = 5
        Me.DescriptionLabel.Text = "cmdDetach, cmdChangeToOverlay, cmdChangeToAttached are grayed out as there is not" & _
    "hing like this in BricsCAD yet."
        Me.DescriptionLabel.Visible = False
        '
        'ClearButton
        '
        Me.ClearButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ClearButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ClearButton.Location = New System.Drawing.Point(188, 269)
        Me.ClearButton.Name = "cmdClear"
        Me.ClearButton.Size = New System.Drawing.Size(180, 34)
        Me.ClearButton.TabIndex = 4
        Me.ClearButton.Text = "Clear from Memory"
        Me.ClearButton.UseVisualStyleBackColor = True
        '
        'BindInsertButton
        '
        Me.BindInsertButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.BindInsertButton.Location = New System.Drawing.Point(12, 269)
        Me.BindInsertButton.Name = "cmdBindInsert"
        Me.BindInsertButton.Size = New System.Drawing.Size(151, 34)
        Me.BindInsertButton.TabIndex = 4
        Me.BindInsertButton.Text = "Bind and Insert"
        Me.BindInsertButton.UseVisualStyleBackColor = True
        '
        'BindButton
        '
        Me.BindButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.BindButton.Location = New System.Drawing.Point(12, 229)
        Me.BindButton.Name = "cmdBind"
        Me.BindButton.Size = New System.Drawing.Size(151, 34)
        Me.BindButton.TabIndex = 4
        Me.BindButton.Text = "Bind Menu"
        Me.BindButton.UseVisualStyleBackColor = True
        '
        'FindReplaceGroup
        '
        Me.FindReplaceGroup.Controls.Add(Me.PathGroup)
        Me.FindReplaceGroup.Controls.Add(Me.CopyFileNameButton)
        Me.FindReplaceGroup.Controls.Add(Me.ReplaceLabel)
        Me.FindReplaceGroup.Controls.Add(Me.FindAndReplaceButton)
        Me.FindReplaceGroup.Controls.Add(Me.FindLabel)
        Me.FindReplaceGroup.Controls.Add(Me.TargetGroup)
        Me.FindReplaceGroup.Controls.Add(Me.ReplaceTextBox)
        Me.FindReplaceGroup.Controls.Add(Me.FindTextBox)
        Me.FindReplaceGroup.Location = New System.Drawing.Point(12, 12)
        Me.FindReplaceGroup.Name = "GroupBox4"
        Me.FindReplaceGroup.Size = New System.Drawing.Size(374, 284)
        Me.FindReplaceGroup.TabIndex = 1
        Me.FindReplaceGroup.TabStop = False
        Me.FindReplaceGroup.Text = "BricsCAD Xref Methods (Single sel)"
        '
        'frmEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(398, 676)
        Me.Controls.Add(Me.FindReplaceGroup)
        Me.Controls.Add(Me.CloseButton)
        Me.Controls.Add(Me.BindGroup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEdit"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "FENROTOR FixRefs 2013 for AutoCAD 2006-2013 : Methods"
        Me.PathGroup.ResumeLayout(False)
        Me.PathGroup.PerformLayout()
        Me.TargetGroup.ResumeLayout(False)
        Me.TargetGroup.PerformLayout()
        Me.BindGroup.ResumeLayout(False)
        Me.FindReplaceGroup.ResumeLayout(False)
        Me.FindReplaceGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents PathGroup As System.Windows.Forms.GroupBox
    Friend WithEvents FixedPathRadio As System.Windows.Forms.RadioButton
    Friend WithEvents SavedPathRadio As System.Windows.Forms.RadioButton
    Friend WithEvents TargetGroup As System.Windows.Forms.GroupBox
    Friend WithEvents TargetFixedRadio As System.Windows.Forms.RadioButton
    Friend WithEvents RenameRadio As System.Windows.Forms.RadioButton
    Friend WithEvents CopyFileNameButton As System.Windows.Forms.Button
    Friend WithEvents FindTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ReplaceTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FindLabel As System.Windows.Forms.Label
    Friend WithEvents ReplaceLabel As System.Windows.Forms.Label
    Friend WithEvents FindAndReplaceButton As System.Windows.Forms.Button
    Friend WithEvents DetachButton As System.Windows.Forms.Button
    Friend WithEvents ChangeToOverlayButton As System.Windows.Forms.Button
    Friend WithEvents ChangeToAttachedButton As System.Windows.Forms.Button
    Friend WithEvents UnloadButton As System.Windows.Forms.Button
    Friend WithEvents ReloadButton As System.Windows.Forms.Button
    Friend WithEvents BindGroup As System.Windows.Forms.GroupBox
    Friend WithEvents FindReplaceGroup As System.Windows.Forms.GroupBox
    Friend WithEvents BindInsertButton As System.Windows.Forms.Button
    Friend WithEvents BindButton As System.Windows.Forms.Button
    Friend WithEvents ClearButton As System.Windows.Forms.Button
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
End Class
