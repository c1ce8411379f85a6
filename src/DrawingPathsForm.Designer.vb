Option Explicit On
Option Strict Off

Imports App.Text

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DrawingPathsForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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

    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents TabControl As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents DgvDrawings As System.Windows.Forms.DataGridView
    Friend WithEvents DgvFilePaths As System.Windows.Forms.DataGridView
    Friend WithEvents ToRelativeButton As System.Windows.Forms.Button
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ToAbsButton As System.Windows.Forms.Button
    Friend WithEvents OpenDrawingButton As System.Windows.Forms.Button
    Friend WithEvents EditButton As System.Windows.Forms.Button
    Friend WithEvents ColDrawings As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColDwgOpenStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColDwgSaveStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColDwgVer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents OpenFolderButton As System.Windows.Forms.Button
    Friend WithEvents ColParentDrawings As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColObjectType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColObjectName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColExistingPath As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColFixedPath As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColFixedName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColAttach As System.Windows.Forms.DataGridViewTextBoxColumn

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.TabControl = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.DgvDrawings = New System.Windows.Forms.DataGridView()
        Me.ColDrawings = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDwgOpenStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDwgSaveStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDwgVer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.DgvFilePaths = New System.Windows.Forms.DataGridView()
        Me.ColParentDrawings = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColObjectType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColObjectName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColExistingPath = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColFixedPath = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColFixedName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColAttach = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ToRelativeButton = New System.Windows.Forms.Button()
        Me.ToAbsButton = New System.Windows.Forms.Button()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.EditButton = New System.Windows.Forms.Button()
        Me.OpenDrawingButton = New System.Windows.Forms.Button()
        Me.OpenFolderButton = New System.Windows.Forms.Button()
        Me.TabControl.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.DgvDrawings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        CType(Me.DgvFilePaths, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(1115, 515)
        Me.OkButton.Name = TextResources.LoadText103()
        Me.OkButton.Size = New System.Drawing.Size(123, 34)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = TextResources.LoadText104()
        Me.ToolTip.SetToolTip(Me.OkButton, TextResources.LoadText105())
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(1244, 515)
        Me.CancelButton.Name = TextResources.LoadText56()
        Me.CancelButton.Size = New System.Drawing.Size(109, 34)
        Me.CancelButton.TabIndex = 1
        Me.CancelButton.Text = TextResources.LoadText57()
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'TabControl
        '
        Me.TabControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl.Controls.Add(Me.TabPage1)
        Me.TabControl.Controls.Add(Me.TabPage2)
        Me.TabControl.Location = New System.Drawing.Point(12, 12)
        Me.TabControl.Name = TextResources.LoadText106()
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(1341, 497)
        Me.TabControl.TabIndex = 2
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.DgvDrawings)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = TextResources.LoadText107()
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(1333, 471)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = TextResources.LoadText108()
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'DgvDrawings
        '
        Me.DgvDrawings.AllowUserToAddRows = False
        Me.DgvDrawings.AllowUserToDeleteRows = False
        Me.DgvDrawings.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvDrawings.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColDrawings, Me.ColDwgOpenStatus, Me.ColDwgSaveStatus, Me.ColDwgVer})
        Me.DgvDrawings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DgvDrawings.Location = New System.Drawing.Point(3, 3)
        Me.DgvDrawings.Name = TextResources.LoadText109()
        Me.DgvDrawings.RowHeadersVisible = False
        Me.DgvDrawings.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DgvDrawings.Size = New System.Drawing.Size(1327, 465)
        Me.DgvDrawings.TabIndex = 0
        '
        'ColDrawings
        '
        Me.ColDrawings.HeaderText = TextResources.LoadText110()
        Me.ColDrawings.Name = TextResources.LoadText111()
        Me.ColDrawings.ReadOnly = True
        Me.ColDrawings.Width = 450
        '
        'ColDwgOpenStatus
        '
        Me.ColDwgOpenStatus.HeaderText = TextResources.LoadText112()
        Me.ColDwgOpenStatus.Name = TextResources.LoadText113()
        Me.ColDwgOpenStatus.ReadOnly = True
        '
        'ColDwgSaveStatus
        '
        Me.ColDwgSaveStatus.HeaderText = TextResources.LoadText114()
        Me.ColDwgSaveStatus.Name = TextResources.LoadText115()
        Me.ColDwgSaveStatus.ReadOnly = True
        '
        'ColDwgVer
        '
        Me.ColDwgVer.HeaderText = TextResources.LoadText116()
        Me.ColDwgVer.Name = TextResources.LoadText117()
        Me.ColDwgVer.ReadOnly = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.DgvFilePaths)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = TextResources.LoadText118()
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(1333, 471)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = TextResources.LoadText119()
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'DgvFilePaths
        '
        Me.DgvFilePaths.AllowUserToAddRows = False
        Me.DgvFilePaths.AllowUserToDeleteRows = False
        Me.DgvFilePaths.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvFilePaths.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColParentDrawings, Me.ColObjectType, Me.ColObjectName, Me.ColExistingPath, Me.ColFixedPath, Me.ColFixedName, Me.ColStatus, Me.ColAttach})
        Me.DgvFilePaths.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DgvFilePaths.Location = New System.Drawing.Point(3, 3)
        Me.DgvFilePaths.Name = TextResources.LoadText120()
        Me.DgvFilePaths.RowHeadersVisible = False
        Me.DgvFilePaths.RowHeadersWidth = 30
        Me.DgvFilePaths.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DgvFilePaths.Size = New System.Drawing.Size(1327, 465)
        Me.DgvFilePaths.TabIndex = 1
        '
        'ColParentDrawings
        '
        Me.ColParentDrawings.Frozen = True
        Me.ColParentDrawings.HeaderText = TextResources.LoadText121()
        Me.ColParentDrawings.Name = TextResources.LoadText122()
        Me.ColParentDrawings.ReadOnly = True
        '
        'ColObjectType
        '
        Me.ColObjectType.Frozen = True
        Me.ColObjectType.HeaderText = TextResources.LoadText123()
        Me.ColObjectType.Name = TextResources.LoadText124()
        Me.ColObjectType.ReadOnly = True
        '
        'ColObjectName
        '
        Me.ColObjectName.HeaderText = TextResources.LoadText125()
        Me.ColObjectName.Name = TextResources.LoadText126()
        '
        'ColExistingPath
        '
        Me.ColExistingPath.HeaderText = TextResources.LoadText127()
        Me.ColExistingPath.Name = TextResources.LoadText128()
        Me.ColExistingPath.ReadOnly = True
        Me.ColExistingPath.Width = 250
        '
        'ColFixedPath
        '
        Me.ColFixedPath.HeaderText = TextResources.LoadText129()
        Me.ColFixedPath.Name = TextResources.LoadText130()
        Me.ColFixedPath.Width = 250
        '
        'ColFixedName
        '
        Me.ColFixedName.HeaderText = TextResources.LoadText68()
        Me.ColFixedName.Name = TextResources.LoadText131()
        Me.ColFixedName.Width = 200
        '
        'ColStatus
        '
        Me.ColStatus.HeaderText = TextResources.LoadText132()
        Me.ColStatus.Name = TextResources.LoadText133()
        Me.ColStatus.ReadOnly = True
        Me.ColStatus.Width = 200
        '
        'ColAttach
        '
        Me.ColAttach.HeaderText = TextResources.LoadText134()
        Me.ColAttach.Name = TextResources.LoadText135()
        Me.ColAttach.ReadOnly = True
        Me.ColAttach.Width = 200
        '
        'ToRelativeButton
        '
        Me.ToRelativeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ToRelativeButton.Location = New System.Drawing.Point(831, 515)
        Me.ToRelativeButton.Name = TextResources.LoadText136()
        Me.ToRelativeButton.Size = New System.Drawing.Size(123, 34)
        Me.ToRelativeButton.TabIndex = 3
        Me.ToRelativeButton.Text = TextResources.LoadText137()
        Me.ToolTip.SetToolTip(Me.ToRelativeButton, TextResources.LoadText138())
        Me.ToRelativeButton.UseVisualStyleBackColor = True
        '
        'ToAbsButton
        '
        Me.ToAbsButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ToAbsButton.Location = New System.Drawing.Point(702, 515)
        Me.ToAbsButton.Name = TextResources.LoadText139()
        Me.ToAbsButton.Size = New System.Drawing.Size(123, 34)
        Me.ToAbsButton.TabIndex = 4
        Me.ToAbsButton.Text = TextResources.LoadText140()
        Me.ToolTip.SetToolTip(Me.ToAbsButton, TextResources.LoadText141())
        Me.ToAbsButton.UseVisualStyleBackColor = True
        '
        'EditButton
        '
        Me.EditButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EditButton.Location = New System.Drawing.Point(960, 515)
        Me.EditButton.Name = TextResources.LoadText142()
        Me.EditButton.Size = New System.Drawing.Size(149, 34)
        Me.EditButton.TabIndex = 6
        Me.EditButton.Text = TextResources.LoadText102()
        Me.EditButton.UseVisualStyleBackColor = True
        '
        'OpenDrawingButton
        '
        Me.OpenDrawingButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.OpenDrawingButton.Location = New System.Drawing.Point(12, 515)
        Me.OpenDrawingButton.Name = TextResources.LoadText143()
        Me.OpenDrawingButton.Size = New System.Drawing.Size(147, 34)
        Me.OpenDrawingButton.TabIndex = 5
        Me.OpenDrawingButton.Text = TextResources.LoadText144()
        Me.OpenDrawingButton.UseVisualStyleBackColor = True
        '
        'OpenFolderButton
        '
        Me.OpenFolderButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.OpenFolderButton.Location = New System.Drawing.Point(165, 515)
        Me.OpenFolderButton.Name = TextResources.LoadText145()
        Me.OpenFolderButton.Size = New System.Drawing.Size(147, 34)
        Me.OpenFolderButton.TabIndex = 5
        Me.OpenFolderButton.Text = TextResources.LoadText146()
        Me.OpenFolderButton.UseVisualStyleBackColor = True
        '
        'DrawingPathsForm
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1365, 561)
        Me.Controls.Add(Me.EditButton)
        Me.Controls.Add(Me.OpenFolderButton)
        Me.Controls.Add(Me.OpenDrawingButton)
        Me.Controls.Add(Me.ToAbsButton)
        Me.Controls.Add(Me.ToRelativeButton)
        Me.Controls.Add(Me.TabControl)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.MinimumSize = New System.Drawing.Size(1200, 600)
        Me.Name = TextResources.LoadText147()
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = TextResources.LoadText148()
        Me.TabControl.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        CType(Me.DgvDrawings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        CType(Me.DgvFilePaths, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
