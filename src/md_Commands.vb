Option Compare Text

Imports Autodesk.AutoCAD.Runtime
Imports System.IO
Imports FENROTOR_World
Imports JTBW_AutoCAD
Imports System.Collections.ObjectModel
Imports Autodesk.AutoCAD.ApplicationServices
Imports Toolbox
Imports Ookii.Dialogs
Imports App.Text

''' <summary>
''' Entry point for the reference-repair command: selection, repair with nested references, then the
''' result form.
''' </summary>
Public Class md_Commands

    Friend Enabled As Boolean

#Region "    Globals"

    Friend Shared SkipPrompts As Boolean = False

    Private Shared lasttargetfolder As String
    Private Shared dwgfiles As ReadOnlyCollection(Of String)

    ' Holder for the fix results
    Private Shared dwgfixinfo As List(Of ReferenceManager)
    ' Result form
    Private Shared resultsForm As DrawingPathsForm
    ''' <summary>
    ''' Expected license answer; both the command gate and IsLicensed compare against it.
    ''' </summary>
    Private Shared licstr As String = TextResources.LoadText222()

#End Region

#Region "Pick Folder"
    ''' <summary>
    ''' Fills dwgfiles with the drawings under a chosen folder; recursive=False searches only that
    ''' folder.
    ''' </summary>
    Private Shared Sub AskForFolder(Optional ByVal recursive As Boolean = True)

        ' Select folder
        Dim selectfolder As New VistaFolderBrowserDialog()

        Dim dr As DialogResult

        Dim targetfolder As String = TextResources.LoadText8()

        selectfolder.Description = TextResources.LoadText223()
        selectfolder.UseDescriptionForTitle = True
        selectfolder.ShowNewFolderButton = False

        Try
            If lasttargetfolder <> TextResources.LoadText8() Then
                targetfolder = lasttargetfolder
            End If

            ' Folder does not exist
            If Not FileIO.FileSystem.DirectoryExists(targetfolder) Then
                ' A remembered folder that no longer exists falls back to the folder of
                ' ThisFileName(Nothing), and that becomes the new default.
                targetfolder = Path.GetDirectoryName(ThisFileName(Nothing))
                lasttargetfolder = targetfolder
            End If

            selectfolder.SelectedPath = targetfolder

            dr = selectfolder.ShowDialog()

        Catch ex As System.Exception
            ThisEditor.WriteMessage(TextResources.LoadText224() + targetfolder)
            ' Retry once with no preset path; if that also fails, dwgfiles stays Nothing and the
            ' command ends silently.
            selectfolder.SelectedPath = TextResources.LoadText8()
            Try
                dr = selectfolder.ShowDialog()
            Catch exx As System.Exception
                MessageBox.Show(TextResources.LoadText225() + exx.Message, My.Application.Info.ProductName)
                Exit Sub
            End Try

        End Try

        If dr = DialogResult.OK Then

            ' Only an OK choice is remembered and searched; cancelling leaves dwgfiles Nothing.
            lasttargetfolder = selectfolder.SelectedPath

            ' Find all dwg files in the selected folder including subfolders
            ' Search the file system for files matching the pattern
            ' The sought after files
            Try
                MessageBoxX.StartProgressionBarX(TextResources.LoadText226(),
                                                 TextResources.LoadText8(),
                                                 100, -1, -1, Nothing)
                Dim target As FileSearchClass
                target = New FileSearchClass
                target.Search(lasttargetfolder,
                              TextResources.LoadText227(),
                              Nothing,
                              recursive)

                Dim filenames As New List(Of String)

                For Each fileinfo As FileInfo In target.Files
                    filenames.Add(fileinfo.FullName)
                Next

                ' A search with no hits gives an empty collection, which the command reports
                ' instead of exiting silently.
                dwgfiles = New ReadOnlyCollection(Of String)(filenames)

                MessageBoxX.CloseProgressBar()
            Catch ex As System.Exception
                ' The progress bar must be closed on the error path too, or it stays on screen.
                MessageBoxX.CloseProgressBar()
                MessageBox.Show(TextResources.LoadText228() + ex.Message,
                                My.Application.Info.ProductName)
            End Try
        End If
    End Sub
#End Region

#Region "Pick Files"


    ' Let the user pick 1 or more dwg files.
    Private Shared Sub AskForfiles()
        ' OpenFileDialog

        Dim ofd As New OpenFileDialog

        ofd.Multiselect = True
        ofd.Filter = TextResources.LoadText229()
        Dim dr As DialogResult = ofd.ShowDialog()

        ' Only proceed with the selected file(s).
        If dr = DialogResult.OK Then
            dwgfiles = New ReadOnlyCollection(Of String)(ofd.FileNames)
        End If

    End Sub

    ' Let the user pick 1 or more reference files.
    Private Shared Sub AskForDxFiles()

        Dim ofd As New OpenFileDialog

        ofd.Multiselect = True
        ofd.Filter = TextResources.LoadText230()
        Dim dr As DialogResult = ofd.ShowDialog()

        ' Only proceed with the selected file(s).
        If dr = DialogResult.OK Then
            dwgfiles = New ReadOnlyCollection(Of String)(ofd.FileNames)
        End If

    End Sub
#End Region

    ''' <summary>
    ''' The arguments differ from the trial check in BatchFixRefs; only an exact match with licstr
    ''' counts as licensed.
    ''' </summary>
    Friend Shared ReadOnly Property IsLicensed As Boolean
        Get
            Return LicenseManager.License.Licensed(False, False, True) = licstr
        End Get
    End Property

    ''' <summary>
    ''' Select the drawings to processs
    ''' </summary>
    Private Shared Function SelectFiles() As String

        ' Initialize components
        Dim batchpickoptions As New CopyOptionsForm

        ' Make sure form defaults reflect current settings
        batchpickoptions.GetXrefsCheckBox().Checked = My.Settings.OpenDrawingIncludingXrefs
        ' The form opens with the saved settings, and they are saved back before any picking
        ' dialog opens, even if that dialog is then cancelled.
        batchpickoptions.GetKeepDateCheckBox().Checked = My.Settings.RetainDate


        ' Initialize
        dwgfiles = Nothing

        ' Get how and what to select
        If Autodesk.AutoCAD.ApplicationServices.
                Application.ShowModalDialog(batchpickoptions) = DialogResult.Cancel Then
            ' Done here, do nothing
            Return Nothing
        End If

        ' Update settings and save
        My.Settings.OpenDrawingIncludingXrefs = batchpickoptions.GetXrefsCheckBox().Checked
        My.Settings.RetainDate = batchpickoptions.GetKeepDateCheckBox().Checked
        My.Settings.Save()

        ' The result is passed through the shared dwgfiles; a button not listed here leaves it
        ' Nothing.
        If batchpickoptions.ClickedButton Is batchpickoptions.GetSelectFolderButton() Then
            AskForFolder(False)
        ElseIf batchpickoptions.ClickedButton Is batchpickoptions.GetSelectSubFoldersButton() Then
            AskForFolder()
        ElseIf batchpickoptions.ClickedButton Is batchpickoptions.GetSelectDrawingsButton() Then
            ' Files to process dwgfiles is defined in sub
            AskForfiles()
        ElseIf batchpickoptions.ClickedButton Is batchpickoptions.GetSelectAllOpenButton() Then
            ' List all drawings open
            Dim filenames As New List(Of String)

            For Each doc As Document In Core.Application.DocumentManager
                filenames.Add(doc.Name)
            Next

            ' The newly populated readonly dwg file names
            dwgfiles = New ReadOnlyCollection(Of String)(filenames)
        ElseIf batchpickoptions.ClickedButton Is batchpickoptions.GetSelectDxesButton() Then
            AskForDxFiles()
        End If

        ' Always Nothing; callers read dwgfiles.
        Return Nothing

    End Function


#Region "Check AutoCAD environment"

    ' Skip commands if too new
    Public Shared Function ValidCadVersion(maxversion As Double) As Boolean

        Dim validversion As Boolean = False
        Dim dval As Object
        Dim version As Double

        dval = Core.Application.GetSystemVariable(TextResources.LoadText231())

        If Not (dval Is Nothing) Then
            ' Only the first four characters are parsed, so the value must have at least four;
            ' e.g. a value beginning "25.0" gives 25.0, which is valid for a limit of 25.1.
            If Double.TryParse(dval.ToString.Substring(0, 4), version) AndAlso
                    version <= maxversion Then
                validversion = True
            End If
        End If

        Return validversion

    End Function

#End Region

#Region "BatchFixRefs Public "
    ''' <summary>
    ''' CommandFlags.Session runs the command in the application context, which it needs to work
    ''' across documents and show modeless forms.
    ''' </summary>
    <CommandMethod("JTBWPLUGIN", "FENROTORFixRefs", CommandFlags.Session)> _
    Public Shared Sub BatchFixRefs()

        ' Check AutoCAD
        If ValidCadVersion(25.1) = False Then
            MessageBox.Show(TextResources.LoadText232(),
                            TextResources.LoadText148(),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
            Exit Sub
        End If
        Dim trial As Boolean = False
        Dim tday As Integer = 0
        ' Check license
        If LicenseManager.License.CheckLicenseOrTrial(trial, tday, False) <> licstr Then
            Exit Sub
        End If

        ' Close the window if it is loaded already
        If resultsForm IsNot Nothing Then
            Try
                ' The previous result form is closed before a new selection, so only one is open
                ' at a time.
                resultsForm.Close()
            Catch e As System.Exception
                ' Not to worry
            End Try
        End If

        ' Get the files
        SelectFiles()

        ' Nothing means the user cancelled; an empty list means nothing matched.
        If dwgfiles Is Nothing Then
            ' No selection
            Exit Sub
        ElseIf dwgfiles.Count = 0 Then
            ' No selection
            ThisEditor.WriteMessage(TextResources.LoadText233())
            Exit Sub
        End If

        ' Found some, report on the command line
        ThisEditor.WriteMessage(TextResources.LoadText55() + dwgfiles.Count.ToString +
                                TextResources.LoadText234())

        ' Prepare
        ' Fix files and collect a list of changed drawings
        FixFiles(dwgfiles)

        ' Show list of fix drawings
        Showdone()

    End Sub
#End Region

#Region "Do the work!"

    ''' <summary>
    ''' Processes the selection, then repeats with newly found referenced files until a pass finds
    ''' none or Cancel is clicked.
    ''' </summary>
    Private Shared Sub FixFiles(ByVal dwgfiles As ReadOnlyCollection(Of String))
        ' We shall collect the info in the list dwgfixinfo
        dwgfixinfo = New List(Of ReferenceManager)

        ' Progressing
        Dim prog As New ProgressionBarX(Nothing)
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(prog.DisplayForm)
        ' seen holds the upper-cased names of every file seen or queued in any pass, so a file
        ' is never queued twice.
        Dim seen As New List(Of String)()  ' for storing uppercase filenames for the comparison
        Dim found As New List(Of String)()
        Do
            found.Clear()
            Dim ix As Integer = 0
            For Each file As String In dwgfiles

                Dim isdrawing As Boolean =
                    (Path.GetExtension(file).ToLower = TextResources.LoadText178())
                ' Recorded before processing, so a file whose repair throws is not queued again
                ' either.
                seen.Add(file.ToUpper())

                Try
                    ix += 1
                    If isdrawing Then
                        ' Percentage of this pass, e.g. file 3 of 12 gives (3 / 12) * 100 = 25.
                        prog.Running(TextResources.LoadText158() + file,
                                     CType((ix / (dwgfiles.Count)) * 100, Integer))
                    Else
                        prog.Running(TextResources.LoadText159() + file,
                                     CType((ix / (dwgfiles.Count)) * 100, Integer))
                    End If

                    ' Fix a drawing and get some info on the change
                    Dim fixInfo As ReferenceManager

                    If isdrawing Then
                        fixInfo = New ReferenceManager(file, True)
                    Else
                        fixInfo = New ReferenceManager(file)
                    End If

                    ' A file whose ReferenceManager constructor throws never reaches this list and
                    ' is skipped silently.
                    dwgfixinfo.Add(fixInfo)

                    ' Add new xrefs to run through
                    If isdrawing = False AndAlso My.Settings.OpenDrawingIncludingXrefs Then
                        For Each aRecord As ExternalReference In fixInfo._xrefRefs.Values
                            Dim fullPath As String
                            ' Relative paths are made absolute from the reference's base directory
                            ' before checking that they exist.
                            If aRecord.IsPathRelative() Then
                                fullPath = FilePathTool.FixRelativePath2Abs(aRecord.FullPath,
                                                               aRecord.GetBaseDirectory(),
                                                               aRecord.PathFormat)
                            Else
                                fullPath = aRecord.FullPath
                            End If
                            ' Add missing xref
                            If (IO.File.Exists(fullPath)) AndAlso
                                (seen.Contains(fullPath.ToUpper) = False) Then
                                ' Add missing file to be processed
                                found.Add(fullPath)
                                seen.Add(fullPath.ToUpper)
                            End If
                        Next
                    End If

                    ' Using Cancel?
                    If prog.CancelClicked Then
                        Exit For
                    End If
                Catch ex As System.Exception
                    ' Silent skip dwg file until dwgprops are fixed
                End Try
            Next
            If found.Count <= 0 OrElse prog.CancelClicked Then
                Exit Do ' nothing added, already here, or cancelled
            End If
            ' ReadOnlyCollection only wraps the list, and found is cleared at the start of the
            ' next pass, so the next pass needs its own copy.
            Dim nextFiles As New List(Of String)() ' create a local list
            nextFiles.AddRange(found)              ' fill it with data

            ' This changes only the parameter; the shared dwgfiles keeps the user's original
            ' selection.
            dwgfiles = New ReadOnlyCollection(Of String)(nextFiles) ' expand collection

        Loop
        ' All done
        prog.Close()
    End Sub

    Private Shared Sub Showdone()
        ' A new form each run, kept in the shared field so the next run can close it.
        resultsForm = New DrawingPathsForm
        resultsForm.ShowInTaskbar = True
        resultsForm.LoadDrawings(dwgfixinfo, False)

        ' Make sure the current window does not hide this.
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(resultsForm)

    End Sub

#End Region


End Class
