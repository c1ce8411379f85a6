' Resolves assemblies the runtime cannot find by searching a fixed series of folders for a file
' named after the requested assembly. RegisterResolver must run first: it records the main
' assembly and attaches OnAssemblyResolve to the domain's AssemblyResolve event once. On each
' request the simple name is looked up in the assembly's own folder, then in folders listed in a
' text file beside it, then under common data and Program Files, then in the parent and a
' subfolder of the assembly's folder, and last in LoadSharedDlls.ExtraFolders. The first existing
' file is loaded, and if none exists Nothing is returned.
Option Compare Text

Imports System.IO
Imports System.Reflection
Imports App.Text

Module AssemblyResolver
    ''' <summary>
    ''' Replaced on every RegisterResolver call, so the latest assembly passed in is kept even
    ''' though the handler is attached only once.
    ''' </summary>
    Private _mainAssembly As Assembly
    Private _registered As Boolean

    ' Adds the AssemblyResolve handler once
    Public Sub RegisterResolver(Optional ByVal domain As AppDomain = Nothing, Optional ByVal exeAssembly As Assembly = Nothing)
        If domain Is Nothing Then
            domain = AppDomain.CurrentDomain
        End If
        If exeAssembly Is Nothing Then
            exeAssembly = Assembly.GetExecutingAssembly()
        End If
        _mainAssembly = exeAssembly
        ' Keeps the handler from being attached twice; a later call with a different domain only
        ' updates _mainAssembly and attaches nothing to that domain.
        If Not _registered Then
            _registered = True
            AddHandler domain.AssemblyResolve, AddressOf OnAssemblyResolve
        End If
    End Sub

    Private Function GetProgramFilesFolder() As String
        Dim folder As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
        ' Option Compare Text makes this Like match case-insensitive; on a match the trailing text
        ' is cut off by the length of LoadText236.
        If folder Like TextResources.LoadText235() Then
            folder = folder.Substring(0, folder.Length - TextResources.LoadText236().Length)
        End If
        Return folder
    End Function

    Private Function OnAssemblyResolve(ByVal sender As Object, ByVal args As ResolveEventArgs) As Assembly
        Dim foundAssembly As Assembly
        _mainAssembly.GetReferencedAssemblies()
        ' The simple name is what stands before the LoadText237 separator, or the whole name
        ' when it has none.
        Dim name As String = Split(args.Name, TextResources.LoadText237())(0)
        ' Names with either of these two endings are never searched for, so this handler supplies
        ' no assembly for them.
        If name.EndsWith(TextResources.LoadText238()) Then
            foundAssembly = Nothing
        ElseIf name.EndsWith(TextResources.LoadText239()) Then
            foundAssembly = Nothing
        Else
            Dim appFolder As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)
            Dim commonData As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            Dim userData As String
            Dim programFiles As String = GetProgramFilesFolder()
            userData = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            Dim dllPath As String = Path.Combine(appFolder, name + TextResources.LoadText240())
            If Not File.Exists(dllPath) Then
                ' Folders listed in a text file beside the assembly
                Dim listFile As String = Path.Combine(appFolder, TextResources.LoadText241())
                If File.Exists(listFile) Then
                    ' A failure opening or reading the list file is swallowed, and the fallback
                    ' folders below are still tried.
                    Try
                        Using stream As New FileStream(listFile, FileMode.Open, FileAccess.Read)
                            Using reader As New StreamReader(stream)
                                Do
                                    If reader.EndOfStream Then
                                        Exit Do
                                    End If
                                    ' Each line is trimmed and lower-cased before the three
                                    ' placeholders are replaced with the common data, Program
                                    ' Files and user data folders.
                                    Dim line As String = reader.ReadLine().Trim()
                                    line = line.ToLower()
                                    line = line.Replace(TextResources.LoadText242(), commonData)
                                    line = line.Replace(TextResources.LoadText243(), programFiles)
                                    line = line.Replace(TextResources.LoadText244(), userData)
                                    ' An error on one line skips only that line; the loop stops at
                                    ' the first listed folder holding the file, otherwise dllPath
                                    ' keeps the last missing candidate.
                                    Try
                                        If Directory.Exists(line) Then
                                            dllPath = Path.Combine(line, name + TextResources.LoadText240())
                                            If File.Exists(dllPath) Then
                                                Exit Do
                                            End If
                                        End If
                                    Catch ex As Exception
                                    End Try
                                Loop
                            End Using
                        End Using
                    Catch ex As Exception
                    End Try
                End If
            End If
            ' Each fallback runs only while the previous candidate does not exist, so the earliest
            ' existing path in this order wins.
            If Not File.Exists(dllPath) Then
                dllPath = Path.Combine(commonData, TextResources.LoadText245(), TextResources.LoadText246(), name + TextResources.LoadText240())
            End If
            If Not File.Exists(dllPath) Then
                dllPath = Path.Combine(GetProgramFilesFolder(), TextResources.LoadText245(), TextResources.LoadText246(), name + TextResources.LoadText240())
            End If
            If Not File.Exists(dllPath) Then
                dllPath = Path.Combine(Path.GetDirectoryName(appFolder), TextResources.LoadText246(), name + TextResources.LoadText240())
            End If
            If Not File.Exists(dllPath) Then
                dllPath = Path.Combine(appFolder, TextResources.LoadText246(), name + TextResources.LoadText240())
            End If
            If Not File.Exists(dllPath) Then
                ' With an empty ExtraFolders list, dllPath keeps the last missing path and the
                ' lookup ends with Nothing.
                For Each folder As String In LoadSharedDlls.ExtraFolders
                    dllPath = Path.Combine(folder, name + TextResources.LoadText240())
                    If File.Exists(dllPath) Then
                        Exit For
                    End If
                Next
            End If
            If File.Exists(dllPath) Then
                foundAssembly = Assembly.LoadFrom(dllPath)
            Else
                foundAssembly = Nothing
            End If
        End If
        Return foundAssembly
    End Function
End Module
