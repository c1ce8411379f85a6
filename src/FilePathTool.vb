Option Compare Text

Imports System.IO

''' <summary>
''' Option Compare Text makes = and Like case-insensitive here. Contains, StartsWith and EndsWith
''' are not affected, hence the ToUpper calls.
''' </summary>
Public Class FilePathTool

    Public Enum RelativePathFormat  'This format is needed to add the correct number of parent folders to the new path
        Dot = 0         '.\Folder
        DotSlash = 1    '.\.\Folder
        DotDotSlash = 2 '.\..\Folder
        None = 3
    End Enum

    Public Shared Function PathIsRelative(ByVal path As String) As Boolean
        ' Paths shorter than two characters are never relative. A match of sDotSlashDotSlash
        ' counts as absolute. Otherwise a path is relative when it matches sDotDotSlash or it
        ' isn't rooted.
        If path.Length > 1 Then
            If path Like My.Settings.sDotSlashDotSlash Then
                Return False
            Else
                Return (path Like My.Settings.sDotSlashDotSlash Or path Like My.Settings.sDotDotSlash Or Not IO.Path.IsPathRooted(path))
            End If
        End If

        Return False
    End Function

    Public Shared Function FixPath2Relative(ByVal path As String, ByVal currentpath As String, _
                                            Optional ByVal format As RelativePathFormat = RelativePathFormat.Dot) As String
        Try
            If FilePathTool.PathIsRelative(path) = True Then
                Return path
            Else
                Dim fullpath As String
                'if currentpath gives the path to a file, removes the filename from the path:
                If Directory.Exists(currentpath) Then
                    fullpath = currentpath
                Else
                    fullpath = IO.Path.GetDirectoryName(currentpath)
                End If
                ' i starts at 1, so a path under the current folder gets the prefix once, and each
                ' folder climbed adds one more. Climbing past the root returns path unchanged.
                Dim i As Integer = 1
                'path is compared with the current path (implemented as the fullpath variable), whole folder names only:
                While WithSeparator(path).ToUpper.Contains(WithSeparator(fullpath).ToUpper) = False
                    'path gets shortened from the right until it is the same than the current path:
                    fullpath = IO.Path.GetDirectoryName(fullpath)
                    i = i + 1 'counter is increased for each time the relative path goes back a folder
                    ' (4th time when it reaches 4th subfolder. ex: 1st is root, 4th subfolder backs till root.)
                    If fullpath Is Nothing Then Return path
                End While
                'removes the part of path that is identical with the current directory (fullpath) from path:
                Dim stringRest As String = path.Substring(fullpath.Length)
                'adds ".\"s at the beginning and the number of "\..\" at the beginning of what is left from path:
                'removes a '\' from the start of the folder path:
                If stringRest.StartsWith(My.Settings.sDisksShare) Then
                    stringRest = stringRest.Substring(1)
                End If
                Dim stringPrefix As String = RelativePathPrefix(format)
                Dim stringNewPath As String = My.Settings.sFolder
                For j As Integer = i To 1 Step -1 ' creates relative path going backwards from current path
                    stringNewPath = stringPrefix & stringNewPath
                Next

                ' The built prefix loses its first character, then two more when it starts with
                ' sDotDot. A result shorter than five characters makes Substring throw and is kept
                ' as built.
                If format = RelativePathFormat.DotDotSlash Then
                    stringNewPath = stringNewPath.Substring(1) 'remove the dot from the relative path for this case
                    'tries to remove the second dot slash to have only second slash in this case
                    Try
                        If stringNewPath.Substring(0, 5) = My.Settings.sDotDot Then
                            stringNewPath = stringNewPath.Substring(2)
                        End If
                    Catch ex As Exception
                        'do nothing. can't do anything about it
                    End Try
                End If

                If stringNewPath.EndsWith(My.Settings.sDisksShare) Then
                    'adds whatever is left from path at the end of the new path:
                    Return stringNewPath & stringRest
                Else
                    'if next character of relative path is not '\' adds whatever is left from path at the end of the new path:
                    Return stringNewPath & My.Settings.sDisksShare & stringRest
                End If
            End If
        Catch
            Return path
        End Try
    End Function

    ''' <summary>The folder ending in sDisksShare, so that it matches whole folder names only.</summary>
    Private Shared Function WithSeparator(ByVal folder As String) As String
        If folder.EndsWith(My.Settings.sDisksShare) Then Return folder
        Return folder & My.Settings.sDisksShare
    End Function

    ''' <summary>
    ''' Any format other than Dot and DotSlash, None included, maps to sDotDotSlash.
    ''' </summary>
    Public Shared Function RelativePathPrefix(ByVal format As RelativePathFormat) As String
        If format = RelativePathFormat.Dot Then Return My.Settings.sDot
        If format = RelativePathFormat.DotSlash Then Return My.Settings.sDotSlash
        Return My.Settings.sDotDotSlash
    End Function

    ''' <summary>
    ''' format is the loop variable below, so the value passed in is ignored and the caller gets
    ''' back the format in use on return. A path without sDisksShare is a bare file name joined to
    ''' sourceFolderPath.
    ''' </summary>
    Public Shared Function FixRelativePath2Abs(ByVal path As String, ByVal sourceFolderPath As String, _
                                               Optional ByRef format As RelativePathFormat = RelativePathFormat.Dot) As String

        If path.Contains(My.Settings.sDisksShare) = False Then ' case for file name only
            If sourceFolderPath.Last = My.Settings.sDisksShare Then
                Return sourceFolderPath & path
            Else
                Return sourceFolderPath & My.Settings.sDisksShare & path
            End If
        End If

        'first fix the path from non-absolute to absolute:
        For Each format In New RelativePathFormat() {RelativePathFormat.DotDotSlash, RelativePathFormat.DotSlash, RelativePathFormat.Dot}
            Dim strNumDots As String = RelativePathPrefix(format)
            Dim numDots As Integer = strNumDots.Length

            If path.StartsWith(strNumDots) Then
                Dim fullpath As String = sourceFolderPath 'initialize string for current path
                Dim stringRest As String = path 'initialize string for rest of relative path
                ' For Dot and DotSlash the first prefix stands for sourceFolderPath itself and
                ' climbs nothing; with DotDotSlash every prefix climbs one folder.
                If format <> RelativePathFormat.DotDotSlash Then
                    stringRest = stringRest.Substring(numDots) 'remove the first dots from the relative path for all cases except .\..\
                End If
                Do While fullpath IsNot Nothing AndAlso stringRest.StartsWith(strNumDots) = True
                    stringRest = stringRest.Substring(numDots)
                    fullpath = IO.Path.GetDirectoryName(fullpath)
                Loop

                ' Climbing past the root, or a tail equal to sFolder, falls through to the next
                ' format. A tail still starting with sDot is resolved again against the folder
                ' reached.
                If fullpath IsNot Nothing Then
                    If stringRest <> My.Settings.sFolder Then
                        If stringRest.Substring(0, 1) = My.Settings.sDot Then
                            Return FixRelativePath2Abs(stringRest, fullpath, format)
                        ElseIf stringRest.Substring(0, 1) = My.Settings.sDisksShare OrElse fullpath.Last = My.Settings.sDisksShare Then
                            Return fullpath & stringRest
                        Else
                            Return fullpath & My.Settings.sDisksShare & stringRest
                        End If
                    End If
                End If
            End If
        Next format

        Return path

    End Function

    ''' <summary>
    ''' Makes path absolute, then moves it into the tree of sourceFolderPath. An existing path
    ''' containing the source folder text is kept. Any exception returns the converted path as it
    ''' stood.
    ''' </summary>
    Public Shared Function FixPath2Abs(ByVal path As String, ByVal sourceFolderPath As String) As String
        Try
            Dim newformat As RelativePathFormat
            path = FilePathTool.FixRelativePath2Abs(path, sourceFolderPath, newformat)
            'Now that the relative path is changed to absolute, fixes the path to make sure the destination folder actually exists
            If FileIO.FileSystem.FileExists(sourceFolderPath) Then
                sourceFolderPath = IO.Path.GetDirectoryName(sourceFolderPath)
            End If
            Dim newFile As String
            'if the file already exists AND it was ALREADY in the right folder, returns the same path
            If FileIO.FileSystem.FileExists(path) = True OrElse FileIO.FileSystem.DirectoryExists(path) = True Then 'file exists
                If WithSeparator(path).ToUpper.Contains(WithSeparator(sourceFolderPath).ToUpper) = True Then 'file is in Source folder
                    Return path
                End If
            End If
            'if not changes the path to a path that exists in the folder tree so that the file may be copied in it
            Do
                ' Tries tails of path, shortest first, under sourceFolderPath and then under each
                ' parent. For C:\P\Q and D:\R\X\Y\f.dwg it checks C:\P\Q\f.dwg, C:\P\Q\Y\f.dwg,
                ' C:\P\Q\X\Y\f.dwg, then the same under C:\P.
                Dim fullpath As String = path
                Do
                    'removes the file name from file path and takes out the last folder name from the folderpath until:
                    'case 1: folderpath = C:\OI or another path that does not have more folder to take out
                    'case 2: folderpath exists in the source folder tree and file actually exists
                    fullpath = IO.Path.GetDirectoryName(fullpath)
                    If fullpath = Nothing Then
                        Exit Do
                    Else
                        If fullpath.EndsWith(My.Settings.sDisksShare) Then
                            fullpath = fullpath.Substring(0, fullpath.Length - 1)
                        End If
                        'creates a string with everything right of lastfolderpath in the file path:
                        Dim restOfPath As String = path.Substring(fullpath.Count)

                        'lastfolderpath gets same right end substring in the source folder tree
                        newFile = sourceFolderPath & restOfPath

                        'if newFile exists, uses this path for the file, exits the function
                        If FileIO.FileSystem.FileExists(newFile) = True OrElse FileIO.FileSystem.DirectoryExists(newFile) Then
                            Return newFile
                        End If
                    End If
                Loop
                'takes out the last folder of the sourceFolderPath and tries again until no more folder can be taken out
                sourceFolderPath = IO.Path.GetDirectoryName(sourceFolderPath)
                If sourceFolderPath = Nothing Then
                    Exit Do
                End If
                If sourceFolderPath.EndsWith(My.Settings.sDisksShare) Then
                    sourceFolderPath = sourceFolderPath.Substring(0, sourceFolderPath.Length - 1)
                End If
            Loop
        Catch

        End Try

        Return path
    End Function

End Class
