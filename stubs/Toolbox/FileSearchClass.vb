' Stand-in for the maker's Toolbox file search: the files of a folder (and its subfolders) that
' match a pattern.

Imports System.IO
Imports System.Windows.Forms

Namespace Toolbox

    Public Class FileSearchClass

        ''' <summary>The files found by the last Search.</summary>
        Public ReadOnly Property Files As New List(Of FileInfo)

        ''' <summary>
        ''' Fills Files with the files of folder matching pattern (e.g. *.dwg), and with recursive
        ''' those of its subfolders; unreadable folders are skipped. progress shows the folder being
        ''' searched (the bar moves on with each folder) and its Cancel stops the search; Nothing uses the window of
        ''' MessageBoxX.StartProgressionBarX, if one is open.
        ''' </summary>
        Public Sub Search(ByVal folder As String, ByVal pattern As String, ByVal progress As ProgressionBarX,
                          ByVal recursive As Boolean)
            Files.Clear()
            If progress Is Nothing Then progress = MessageBoxX.ProgressBar
            Dim count As Integer = 0
            Dim pending As New Stack(Of DirectoryInfo)
            pending.Push(New DirectoryInfo(folder))
            While pending.Count > 0
                Dim dir As DirectoryInfo = pending.Pop()
                If progress IsNot Nothing Then
                    count += 1
                    progress.Running(dir.FullName, count Mod 100)
                    If progress.CancelClicked Then Exit While
                End If
                Try
                    Files.AddRange(dir.GetFiles(pattern))
                    If recursive Then
                        Dim subs As DirectoryInfo() = dir.GetDirectories()
                        For i As Integer = subs.Length - 1 To 0 Step -1
                            pending.Push(subs(i))
                        Next
                    End If
                Catch ex As UnauthorizedAccessException
                End Try
            End While
        End Sub

    End Class

End Namespace
