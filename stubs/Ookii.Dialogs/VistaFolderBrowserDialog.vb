' Stand-in for the Ookii.Dialogs folder browser: hands the choice on to WinForms' FolderBrowserDialog.

Imports System.Windows.Forms

Namespace Ookii.Dialogs

    Public Class VistaFolderBrowserDialog

        Public Property Description As String = ""
        ''' <summary>Kept for the callers; FolderBrowserDialog shows the description inside the dialog.</summary>
        Public Property UseDescriptionForTitle As Boolean
        Public Property ShowNewFolderButton As Boolean = True
        Public Property SelectedPath As String = ""

        Public Function ShowDialog() As DialogResult
            Using dialog As New FolderBrowserDialog()
                dialog.Description = Description
                dialog.ShowNewFolderButton = ShowNewFolderButton
                dialog.SelectedPath = SelectedPath
                Dim result As DialogResult = dialog.ShowDialog()
                If result = DialogResult.OK Then SelectedPath = dialog.SelectedPath
                Return result
            End Using
        End Function

    End Class

End Namespace
