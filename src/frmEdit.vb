' Collects find/replace text and column choices, saves them to My.Settings when any action button
' is pressed, records that button in clicked and hides with an OK result. On load the controls are
' refilled from the same settings.
Imports System.Windows.Forms

Public Class frmEdit

    ''' <summary>
    ''' Holds the last action button pressed; CloseButton leaves it unchanged.
    ''' </summary>
    Public clicked As System.Windows.Forms.Button

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        ' Hides without saving settings or setting DialogResult.
        Me.Hide()
    End Sub
    Private Sub ActionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyFileNameButton.Click, FindAndReplaceButton.Click, DetachButton.Click, ChangeToOverlayButton.Click, ChangeToAttachedButton.Click, UnloadButton.Click, ReloadButton.Click, ClearButton.Click, BindInsertButton.Click, BindButton.Click
        My.Settings.EditFind = FindTextBox.Text
        My.Settings.EditReplace = ReplaceTextBox.Text

        ' If neither path radio is checked, EditFromCol keeps its earlier value.
        If SavedPathRadio.Checked = True Then
            My.Settings.EditFromCol = 2
        End If

        If FixedPathRadio.Checked Then
            My.Settings.EditFromCol = 3
        End If

        If RenameRadio.Checked = True Then
            My.Settings.EditToCol = 1
        Else
            My.Settings.EditToCol = 2
        End If

        My.Settings.Save()

        ' Set before DialogResult so it is ready when the dialog returns OK.
        clicked = sender

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Hide()

    End Sub

    Private Sub LoadXMLSettings(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '' Retrieve the settings:
        FindTextBox.Text = My.Settings.EditFind
        ReplaceTextBox.Text = My.Settings.EditReplace

        ' Any stored value other than 2, including 3, selects FixedPathRadio.
        If My.Settings.EditFromCol = 2 Then
            SavedPathRadio.Checked = True
        Else
            FixedPathRadio.Checked = True
        End If

        If My.Settings.EditToCol = 1 Then
            RenameRadio.Checked = True
        Else
            TargetFixedRadio.Checked = True
        End If


    End Sub
    
End Class
