' Copies files into a destination tree and resolves destination paths against a current folder.
' CopyPath makes sure the destination's folder exists by calling itself on both parent
' directories, then copies the file. ResolveDestinationPath climbs from the current folder for
' sDot, sDotSlash or sDotDotSlash prefixes, otherwise searches for an existing match, and falls
' back to My.Settings.sFolder. Option Compare Text makes the = comparisons against settings
' strings case-insensitive.
Option Compare Text

Imports System.IO

Module FileOperations
    Public Function CopyPath(ByVal strSourcePath As String, ByVal strDestPath As String) As Boolean
        Try
            ' An existing destination file is left as is and still gives True; the recursive call
            ' takes the directory branch below, so it only needs the source folder to exist.
            If File.Exists(strSourcePath) = True Then
                If File.Exists(strDestPath) = False Then
                    Dim strSourceDir As String
                    Dim strDestDir As String
                    strSourceDir = Path.GetDirectoryName(strSourcePath)
                    strDestDir = Path.GetDirectoryName(strDestPath)
                    If CopyPath(strSourceDir, strDestDir) = True Then
                        File.Copy(strSourcePath, strDestPath)
                    Else
                        Return False
                    End If
                End If
            ElseIf Directory.Exists(strSourcePath) = True Then
                ' CreateDirectory also builds missing parent folders, so one level of recursion
                ' from a file is enough.
                If Directory.Exists(strDestPath) = False Then
                    Dim di As DirectoryInfo
                    di = Directory.CreateDirectory(strDestPath)
                End If
            Else
                ' A source that is neither file nor folder fails, as does any exception caught
                ' below.
                Return False
            End If

            Return True
        Catch
            Return False
        End Try
    End Function

    Public Function ResolveDestinationPath(ByVal strPath As String, ByVal strCurrentPath As String) As String
        Dim strFolder As String
        ' strCurrentPath may name a folder or a file; for a file its folder is used, and a missing
        ' folder returns My.Settings.sFolder.
        If Directory.Exists(strCurrentPath) Then
            strFolder = strCurrentPath
        Else
            strFolder = Path.GetDirectoryName(strCurrentPath)
            If Directory.Exists(strFolder) = False Then
                Return My.Settings.sFolder
            End If
        End If

        If strPath = My.Settings.sDot Then
            Return strFolder
        Else
            Dim intLevels As Integer = 0
            Dim blnDotSlash As Boolean = False
            If Left(strPath, 2) = My.Settings.sDotSlash Then
                blnDotSlash = True
                intLevels = 1
            Else
                Dim intPos As Integer = 0
                Try
                    ' Counts sDotDotSlash tokens three characters at a time, up to the first
                    ' other text.
                    While Mid(strPath, intPos + 1, 3) = My.Settings.sDotDotSlash
                        intLevels = intLevels + 1
                        intPos = intPos + 3
                    End While
                Catch
                    intLevels = 0
                End Try
            End If

            If intLevels > 0 Then
                Dim strRest As String
                If blnDotSlash Then
                    strRest = strPath.Substring(intLevels)
                Else
                    ' Each token climbs one parent; climbing past the root leaves strFolder
                    ' Nothing, which the check below turns into My.Settings.sFolder.
                    For i As Integer = 1 To intLevels
                        strFolder = Path.GetDirectoryName(strFolder)
                    Next
                    ' With two tokens the cut is at index 5, so the last character of the second
                    ' token starts strRest.
                    strRest = strPath.Substring(intLevels * 3 - 1)
                End If
                If strFolder Is Nothing Then
                    Return My.Settings.sFolder
                Else
                    If strFolder.EndsWith(My.Settings.sDisksShare) Then
                        strFolder = strFolder.Substring(0, strFolder.Length - 1)
                    End If
                    Return strFolder & strRest
                End If
            Else
                If strFolder.EndsWith(My.Settings.sDisksShare) Then
                    strFolder = strFolder.Substring(0, strFolder.Length - 1)
                End If
                ' Tries ancestors of strPath from its parent upward, grafting the part below each
                ' onto strFolder: the first pass adds the last segment, each later pass one more,
                ' and the first candidate that exists wins.
                Dim strParent As String = strPath
                Try
                    Dim strCandidate As String
                    Do
                        strParent = Path.GetDirectoryName(strParent)
                        If strParent = My.Settings.sFolder Then
                            Exit Do
                        End If
                        strCandidate = strFolder & strPath.Substring(strParent.Length - If(strParent.EndsWith(My.Settings.sDisksShare), 1, 0))
                        If File.Exists(strCandidate) Then
                            Return strCandidate
                        End If
                        If Directory.Exists(strCandidate) Then
                            Return strCandidate
                        End If
                    Loop
                Catch ex As Exception
                End Try

                ' Without a match, strPath is kept only if it exists as a file.
                If File.Exists(strPath) Then
                    Return strPath
                Else
                    Return My.Settings.sFolder
                End If
            End If
        End If
    End Function
End Module
