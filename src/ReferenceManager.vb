' Collects the external references of one drawing, or of one data-extraction settings file, into
' per-kind dictionaries of ExternalReference objects, and later writes changes to those references
' back to the same file. The drawing constructor opens the file as a hidden database or through an
' already open document. It gathers data links, xrefs, raster image definitions and underlays
' inside one transaction, wraps each one keyed by its handle text, and then lets the database go.
' UpdateReferences reopens the file and gathers again. It finds each object's entry by the same
' handle key and asks the entry to apply its changes. It then reloads, commits and saves,
' reporting the outcome through _saveResult. Failures are recorded as text in _loadError or
' _saveResult instead of being thrown.
Option Compare Text

Imports System.IO
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports App.Text

Imports PELREDEX_AutoCAD.Commons1

Friend Class ReferenceManager

#Region "Properties"

    ''' <summary>
    ''' Path given to the constructor; UpdateReferences and UpdateDx reopen exactly this path, so
    ''' the file must still be there when they run.
    ''' </summary>
    Public ReadOnly _filePath As String
    ''' <summary>
    ''' Keyed by the data link's handle text; UpdateReferences finds each regathered data link by
    ''' the same key, so an object with no entry throws inside its per-item Try and is skipped.
    ''' </summary>
    Public _dataLinkRefs As New Dictionary(Of String, ExternalReference)()
    Public _xrefRefs As New Dictionary(Of String, ExternalReference)()
    Public _rasterRefs As New Dictionary(Of String, ExternalReference)()
    Public _underlayRefs As New Dictionary(Of String, ExternalReference)()
    ''' <summary>
    ''' Keyed by DxFileReference.ToString and filled only by the data-extraction constructor;
    ''' UpdateDx looks entries up with the same ToString key.
    ''' </summary>
    Public _extractionRefs As New Dictionary(Of String, ExternalReference)()
    ''' <summary>
    ''' Counted by TotalReferenceCount and scanned for pending updates in UpdateReferences like the
    ''' other five dictionaries.
    ''' </summary>
    Public _settingsRefs As New Dictionary(Of String, ExternalReference)()

    ''' <summary>
    ''' Holds the message of the first load failure; later per-kind failures are appended after a
    ''' resource prefix text, so one load can report several problems.
    ''' </summary>
    Public _loadError As String
    ''' <summary>
    ''' Set only by UpdateReferences or UpdateDx, either to a resource text describing the outcome
    ''' or to the message of a failed save.
    ''' </summary>
    Public _saveResult As String

    Friend Shared Property UnderlayRenamed As Boolean

    ''' <summary>
    ''' Assigned in the drawing constructor from the database's OriginalFileVersion; the
    ''' data-extraction constructor leaves it unset.
    ''' </summary>
    Public ReadOnly Property OriginalVersion As DwgVersion
    Public Property SaveVersion As DwgVersion
    ''' <summary>
    ''' True only when the two-argument constructor ran, and it makes UpdateReferences hand off to
    ''' UpdateDx.
    ''' </summary>
    Public ReadOnly Property IsDxExtraction As Boolean

    ''' <summary>
    ''' Sum of all six dictionaries; UpdateReferences returns at once when it is zero, so an empty
    ''' or failed load never reopens the file.
    ''' </summary>
    Public Function TotalReferenceCount() As Integer
        TotalReferenceCount = _dataLinkRefs.Count + _
                              _xrefRefs.Count + _
                              _rasterRefs.Count + _
                              _underlayRefs.Count + _
                              _extractionRefs.Count + _
                              _settingsRefs.Count
    End Function

    ''' <summary>
    ''' Open only while a constructor or UpdateReferences runs; both release it and set it to
    ''' Nothing or dispose it before returning, so nothing here holds the file between calls.
    ''' </summary>
    Private mDatabase As Database
    Private mXrefs As List(Of BlockTableRecord)
    ''' <summary>
    ''' The DictionaryEntry key's Key value becomes the reference name via CStr, and the same key is
    ''' passed to ApplyToRasterImage during updates.
    ''' </summary>
    Private mImageDefs As Dictionary(Of DictionaryEntry, RasterImageDef)
    Private mUnderlays As Dictionary(Of DictionaryEntry, UnderlayDefinition)
    Private mDataLinks As List(Of DataLink)

#End Region

#Region "Methods"
    ''' <summary>
    ''' Tries an exclusive read open with FileShare.None, so any other holder of the file makes it
    ''' fail; any exception, including a missing file or denied access, counts as locked.
    ''' </summary>
    Private Shared Function IsFileLocked(nm As String) As Boolean
        Try
            Dim fs As FileStream = File.Open( _
                nm, FileMode.Open, FileAccess.Read, FileShare.None)
            fs.Close()
            fs.Dispose()
            Return False
        Catch
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Maps a DWG format version to a resource text, grouping several enum members onto one text;
    ''' members not listed fall to the numeric test below.
    ''' </summary>
    Public Shared Function GetVersionName(v As DwgVersion) As String
        Select Case v
            Case DwgVersion.AC1001,
                 DwgVersion.AC1002
                Return TextResources.LoadText23()
            Case DwgVersion.AC1003
                Return TextResources.LoadText24()
            Case DwgVersion.AC1004
                Return TextResources.LoadText25()
            Case DwgVersion.AC1005,
                 DwgVersion.AC1006
                Return TextResources.LoadText26()
            Case DwgVersion.AC1007,
                 DwgVersion.AC1008,
                 DwgVersion.AC1009
                Return TextResources.LoadText27()
            Case DwgVersion.AC1010,
                 DwgVersion.AC1011,
                 DwgVersion.AC1012
                Return TextResources.LoadText28()
            Case DwgVersion.AC1013,
                 DwgVersion.AC1014
                Return TextResources.LoadText29()
            Case DwgVersion.AC1015
                Return TextResources.LoadText30()
            Case DwgVersion.AC1800a,
                 DwgVersion.AC1800
                Return TextResources.LoadText31()
            Case DwgVersion.AC2100a,
                 DwgVersion.AC1021
                Return TextResources.LoadText32()
            Case DwgVersion.AC2400a,
                 DwgVersion.AC1024
                Return TextResources.LoadText33()
            Case DwgVersion.AC1027
                Return TextResources.LoadText34()
            Case Else
                ' For an unlisted member, an enum value of 32 or more gives one text and anything
                ' lower gives another.
                If CInt(v) >= 32 Then
                    Return TextResources.LoadText35()
                Else
                    Return TextResources.LoadText36()
                End If
        End Select
    End Function

    ''' <summary>
    ''' Loads the reference list for a drawing; every failure sets _loadError and returns or
    ''' continues, so callers must check _loadError rather than expect an exception.
    ''' </summary>
    Public Sub New(fn As String)

        _filePath = fn
        Dim doc As Document = Nothing
        ' The lock test runs before the database is opened, so the result reflects other holders
        ' of the file rather than this instance's own open.
        Dim filelocked As Boolean = IsFileLocked(fn)

        Try
            ' doc stays Nothing unless the call supplies the document that already has this
            ' drawing open.
            mDatabase = OpenDwgAsHiddenDatabase(fn, doc)
        Catch ex As System.Exception
            _loadError = ex.Message
            Return
        End Try

        ' Refuses files that another process holds while no document is open, and documents that
        ' are read-only. Only a database opened without a document is disposed, matching the
        ' cleanup at the end of the constructor.
        If (doc Is Nothing AndAlso filelocked) _
        OrElse (doc IsNot Nothing _
                AndAlso doc.IsReadOnly) Then
            _loadError = TextResources.LoadText37()
            If doc Is Nothing Then mDatabase.Dispose()
            Return
        End If

        Dim docLock As DocumentLock = Nothing
        If doc IsNot Nothing Then
            ' The open document is locked while its database is read; the lock is released after
            ' the transaction ends.
            docLock = doc.LockDocument
        End If

        Using trans As Transaction = mDatabase. _
                                    TransactionManager. _
                                    StartTransaction

            ' AllXPaths is handed the open transaction while its methods are called, and it is
            ' cleared before the Using block closes.
            AllXPaths.Transaction = trans

            Try
                ' A gather failure is recorded, but the loops below still run over whatever
                ' collections GatherReferences managed to fill.
                GatherReferences()
            Catch ex1 As System.Exception
                _loadError = ex1.Message
            End Try

            OriginalVersion = mDatabase.OriginalFileVersion

            Try
                For Each ln As DataLink In mDataLinks
                    ' A data link counts as unused when AllXPaths reports zero references to it;
                    ' the xref, raster and underlay entries get the same flag by their own tests.
                    Dim unused As Boolean = AllXPaths.ReferenceCount(ln) = 0
                    Dim cs As String = ln.ConnectionString
                    Dim udlfound As Boolean = False

                    ' Under Option Compare Text this Like match ignores case; on a match the
                    ' connection string is replaced by a resource text and the entry is flagged
                    ' through udlfound.
                    If ln.DataAdapterId Like TextResources.LoadText38() Then
                        cs = TextResources.LoadText39()
                        udlfound = True
                    End If

                    ' One Try wraps the whole data-link loop, so a failure such as a duplicate
                    ' handle key stops the remaining data links. Xrefs below are wrapped per item
                    ' instead.
                    Me._dataLinkRefs.Add(ln.Handle.ToString(), _
                                           New ExternalReference(cs, _
                                                        ln.Name, _
                                                        False, _
                                                        unused, _
                                                        ln.Handle.ToString, _
                                                        ExternalReference.ReferenceMode.DataLink, _
                                                        Me, _
                                                        FilePathTool.RelativePathFormat.DotDotSlash, _
                                                        udlfound, _
                                                        False, _
                                                        False))

                Next
            Catch ex1 As System.Exception
                _loadError &= TextResources.LoadText40() + ex1.Message
            End Try

            For Each xr As BlockTableRecord In mXrefs
                Try

                    ' The unused flag comes from XrefStatus.Unreferenced, the next flag is true
                    ' for attached rather than overlaid xrefs, and the last carries the unloaded
                    ' state.
                    _xrefRefs.Add(xr.Handle.ToString, New ExternalReference(xr.PathName,
                                                           xr.Name,
                                                           False,
                                                           xr.XrefStatus = XrefStatus.Unreferenced,
                                                           xr.Handle.ToString,
                                                           ExternalReference.ReferenceMode.Xref,
                                                           Me,
                                                           FilePathTool.RelativePathFormat.DotDotSlash,
                                                           False,
                                                           Not xr.IsFromOverlayReference,
                                                           xr.IsUnloaded))

                Catch ex1 As System.Exception
                    _loadError &= TextResources.LoadText40() + ex1.Message
                End Try
            Next

            Try
                For Each k As DictionaryEntry In mImageDefs.Keys
                    Dim v As RasterImageDef = mImageDefs(key:=k)
                    Dim unused As Boolean = AllXPaths.ReferenceCount(v) = 0
                    Me._rasterRefs.Add(v.Handle.ToString, New ExternalReference(v.SourceFileName,
                                                               CStr(k.Key),
                                                               False,
                                                               unused,
                                                               v.Handle.ToString,
                                                               ExternalReference.ReferenceMode.RasterImage,
                                                               Me,
                                                               FilePathTool.RelativePathFormat.DotDotSlash,
                                                               False,
                                                               False,
                                                               Not v.IsLoaded))
                Next
            Catch ex1 As System.Exception
                _loadError &= TextResources.LoadText40() + ex1.Message
            End Try

            Try

                For Each k As DictionaryEntry In mUnderlays.Keys
                    Dim v As UnderlayDefinition = mUnderlays(key:=k)
                    Dim t As ExternalReference.ReferenceMode
                    ' GetType Is compares exact runtime types, so a subclass of any of these
                    ' definitions falls through to OtherUnderlay.
                    If v.[GetType]() Is GetType(RasterImageDef) Then
                        t = ExternalReference.ReferenceMode.RasterImage
                    Else
                        If v.[GetType]() Is GetType(PdfDefinition) Then
                            t = ExternalReference.ReferenceMode.PdfUnderlay
                        Else
                            If v.[GetType]() Is GetType(DgnDefinition) Then
                                t = ExternalReference.ReferenceMode.DgnUnderlay
                            Else
                                If v.[GetType]() Is GetType(DwfDefinition) Then
                                    t = ExternalReference.ReferenceMode.DwfUnderlay
                                Else
                                    t = ExternalReference.ReferenceMode.OtherUnderlay
                                End If
                            End If
                        End If
                    End If

                    Dim handleStr As String = v.Handle.ToString
                    Dim unused As Boolean = AllXPaths.ReferenceCount(v) = 0
                    Me._underlayRefs.Add(handleStr,
                                    New ExternalReference(v.SourceFileName,
                                                                CStr(k.Key),
                                                                False,
                                                                unused,
                                                                handleStr,
                                                                t,
                                                                Me,
                                                                FilePathTool.RelativePathFormat.DotDotSlash,
                                                                False,
                                                                False,
                                                                Not v.Loaded))
                Next
            Catch ex1 As System.Exception
                _loadError &= TextResources.LoadText41() + ex1.Message
            End Try

            AllXPaths.Transaction = Nothing
        End Using

        ' With a document only the lock is released, because its database stays with the document;
        ' a hidden database is disposed. In both cases mDatabase is then cleared.
        If docLock IsNot Nothing Then
            docLock.Dispose()
        Else
            mDatabase.Dispose()
        End If

        mDatabase = Nothing

    End Sub

    ''' <summary>
    ''' The collections are created empty first, so if a later AllXPaths call throws, the
    ''' collections not yet replaced stay empty rather than Nothing and the callers' loops simply
    ''' skip them.
    ''' </summary>
    Private Sub GatherReferences()

        mDataLinks = New List(Of DataLink)

        mXrefs = New List(Of BlockTableRecord)
        mImageDefs = New Dictionary(Of DictionaryEntry, RasterImageDef)
        mUnderlays = New Dictionary(Of DictionaryEntry, UnderlayDefinition)

        mXrefs = AllXPaths.AllXrefs(mDatabase, False)

        mImageDefs = AllXPaths.AllRasterImageDefs(mDatabase)
        mUnderlays = AllXPaths.AllUnderLays(mDatabase)

        mDataLinks = AllXPaths.AllDataLinks(mDatabase)

    End Sub

    ''' <summary>
    ''' Writes pending reference changes back to the file. It returns early when nothing is loaded
    ''' or no entry reports NeedsUpdate, and data-extraction files go to UpdateDx instead.
    ''' </summary>
    Public Sub UpdateReferences()

        If TotalReferenceCount() = 0 Then
            Return
        End If

        Dim needsWork As Boolean = False
        ' The six dictionaries are scanned only until the first entry needing an update is found;
        ' their order does not affect the result.
        For Each refs As Dictionary(Of String, ExternalReference) In New Dictionary(Of String, ExternalReference)() {_dataLinkRefs, _xrefRefs, _underlayRefs, _rasterRefs, _settingsRefs, _extractionRefs}
            For Each item As ExternalReference In refs.Values
                If item.NeedsUpdate Then
                    needsWork = True
                    Exit For
                End If
            Next
            If needsWork Then
                Exit For
            End If
        Next

        If Not needsWork Then
            Return
        End If

        If IsDxExtraction Then
            UpdateDx()
            Return
        End If

        ' open the drawing as a hidden database
        Dim doc As Document = Nothing

        Try
            mDatabase = OpenDwgAsHiddenDatabase(_filePath, doc)
            ' Keeps the drawing's existing preview image when the database is saved below.
            mDatabase.RetainOriginalThumbnailBitmap = True
        Catch ex As System.Exception
            Me._loadError = ex.Message
            Return
        End Try

        Dim docLock As DocumentLock = Nothing
        If doc IsNot Nothing Then
            docLock = doc.LockDocument
        End If

        Dim trans As Transaction = mDatabase.
                                        TransactionManager.
                                        StartTransaction

        ' The reopened database becomes the working database while references are changed. The
        ' previous one is restored once the transaction ends.
        Dim tempWorkingDb As Database = HostApplicationServices.WorkingDatabase
        HostApplicationServices.WorkingDatabase = mDatabase

        mDatabase.ResolveXrefs(True, True)
        Dim doOverwriteDrawing As Boolean
        Using trans

            AllXPaths.Transaction = trans

            Try
                ' Handles persist in the drawing file, so objects gathered again here carry the
                ' same handle text that keyed the dictionaries at load time.
                GatherReferences()
            Catch ex1 As System.Exception
                _loadError = ex1.Message
            End Try

            Dim xrefsToReload As ObjectIdCollection = New ObjectIdCollection
            Dim underlaysToReload As ObjectIdCollection = New ObjectIdCollection

            Dim dataLinksChanged As Boolean

            For Each d As DataLink In mDataLinks
                Try
                    Dim fr As ExternalReference =
                        Me._dataLinkRefs( _
                            d.Handle.ToString)
                    ' ApplyToDataLink returns True only when it changed the data link, and that
                    ' marks the drawing for commit and save.
                    Dim dd As DataLink = CType(trans.GetObject(d.ObjectId, OpenMode.ForWrite), DataLink)
                    If fr.ApplyToDataLink(dd) Then
                        doOverwriteDrawing = True
                        ' Only data links set this, and it decides whether DoDataLinksUpdate
                        ' runs.
                        dataLinksChanged = True
                    End If
                Catch ex1 As System.Exception
                    ThisEditor.WriteMessage(TextResources.LoadText42() + ex1.Message)
                End Try
            Next

            For Each br As BlockTableRecord In mXrefs
                Try
                    Dim fr As ExternalReference =
                        Me._xrefRefs(
                            br.Handle.ToString)
                    Dim modBr As BlockTableRecord = CType(trans.GetObject(br.ObjectId, OpenMode.ForWrite), BlockTableRecord)

                    If fr.ApplyToBlock(modBr) Then
                        doOverwriteDrawing = True
                        ' Bound, bind-inserted or unloaded xrefs are not reloaded. Erased ones and
                        ' ones that were already unloaded are not reloaded either.
                        If fr.ShouldBind Or
                            fr.ShouldBindInsert Then
                        ElseIf fr.ShouldUnload Then
                        Else
                            ' Reaching this test means the entry is neither bound nor unloaded.
                            If fr.ShouldErase OrElse
                               br.IsUnloaded Then
                            Else
                                xrefsToReload.Add(br.ObjectId)
                            End If
                        End If
                    End If
                Catch ex1 As System.Exception
                    ThisEditor.WriteMessage(TextResources.LoadText43() + ex1.Message)
                End Try
            Next


            Dim imageDef As RasterImageDef
            For Each k As DictionaryEntry In mImageDefs.Keys
                imageDef = mImageDefs(key:=k)
                Try
                    Dim fr As ExternalReference =
                        Me._rasterRefs(
                            imageDef.Handle.ToString)

                    ' The entry is removed and re-added under fr.HandleText once applied, so the
                    ' key follows HandleText as it stands afterward. If the apply throws, the
                    ' catch skips the re-add and the entry stays removed.
                    Me._rasterRefs.Remove(fr.HandleText)
                    Dim ird As RasterImageDef =
                        CType(trans.GetObject(imageDef.ObjectId, OpenMode.ForWrite),
                              RasterImageDef)

                    If fr.ApplyToRasterImage(ird, k) Then
                        doOverwriteDrawing = True
                        ' Only images that are currently loaded are queued; they share the
                        ' underlay reload collection.
                        If ird.IsLoaded Then
                            underlaysToReload.Add(ird.Id)
                        End If
                    End If
                    Me._rasterRefs.Add(fr.HandleText, fr)
                Catch ex1 As System.Exception
                    ThisEditor.WriteMessage(TextResources.LoadText44() + ex1.Message)
                End Try
            Next

            Dim ul As UnderlayDefinition
            Try
                For Each k As DictionaryEntry In mUnderlays.Keys
                    ul = mUnderlays(key:=k)
                    Dim handleStr As String = ul.Handle.ToString
                    Dim fr As ExternalReference =
                        Me._underlayRefs(handleStr)
                    ' Same remove-and-re-add pattern as raster images, but one Try covers the
                    ' whole loop, so a failure stops the remaining underlays and leaves this entry
                    ' removed.
                    Me._underlayRefs.Remove(fr.HandleText)
                    Dim ndx As UnderlayDefinition =
                        CType(trans.GetObject(ul.ObjectId, OpenMode.ForWrite),
                              UnderlayDefinition)
                    If fr.ApplyToUnderlay(ul, k, doc) Then
                        doOverwriteDrawing = True
                        ' Unloaded or erased underlays are not queued for reload.
                        If fr.ShouldUnload OrElse
                            fr.ShouldErase Then
                        Else
                            underlaysToReload.Add(ul.Id)
                        End If
                    End If
                    Me._underlayRefs.Add(fr.HandleText, fr)
                Next
            Catch ex1 As System.Exception
                _loadError &= TextResources.LoadText41() + ex1.Message
            End Try

            ' The transaction is committed only when some apply call reported a change; otherwise
            ' it is discarded and the file is left untouched.
            If doOverwriteDrawing Then

                ' The source-to-data refresh runs only when a data link itself changed; its
                ' failure is reported on the command line and does not stop the commit.
                If dataLinksChanged Then
                    Try
                        DoDataLinksUpdate()
                    Catch
                        ThisEditor.WriteMessage(
                            TextResources.LoadText45())
                    End Try
                End If

                ' Reloading happens only for a drawing open in a document. Reload failures are
                ' swallowed, so the commit still happens.
                If docLock IsNot Nothing Then
                    If xrefsToReload.Count > 0 Then
                        Try
                            mDatabase.ReloadXrefs(xrefsToReload)
                        Catch ex As System.Exception
                        End Try
                    End If
                    If underlaysToReload.Count > 0 Then
                        Try
                            mDatabase.ReloadXrefs(underlaysToReload)
                        Catch ex As System.Exception
                        End Try
                    End If
                End If
                trans.Commit()

            Else
                trans.Dispose()
            End If

            AllXPaths.Transaction = Nothing

        End Using
        ' The original working database is restored only after the Using block has ended the
        ' transaction.
        HostApplicationServices.WorkingDatabase = tempWorkingDb

        ' For an open document the lock is released and the view regenerated; the database belongs
        ' to the document and is not disposed here.
        If docLock IsNot Nothing Then
            docLock.Dispose()
            doc.Editor.Regen()
            If doOverwriteDrawing Then
                _saveResult = TextResources.LoadText46()
            Else
                _saveResult = TextResources.LoadText47()
            End If

        ElseIf doOverwriteDrawing Then
            Try

                Dim fileMod As DateTime
                ' With RetainDate set, the last-write time is read before the save and written
                ' back after, so saving does not change the file's modified date.
                If My.Settings.RetainDate Then
                    fileMod = My.Computer.FileSystem.GetFileInfo(_filePath).LastWriteTime
                End If

                ' Files whose version orders below AC1021 are raised to it, and newer ones keep
                ' their own version. For example, an AC1015 drawing is saved as AC1021, while an
                ' AC1027 drawing stays AC1027.
                Dim targetVersion As DwgVersion = DwgVersion.AC1021

                If targetVersion > mDatabase.OriginalFileVersion Then

                    mDatabase.SaveAs(_filePath, True, targetVersion, mDatabase.SecurityParameters)
                Else
                    ' this preserves the previous saved version
                    mDatabase.SaveAs(_filePath, True, mDatabase.OriginalFileVersion, mDatabase.SecurityParameters)
                End If
                _saveResult = TextResources.LoadText48()
                If My.Settings.RetainDate Then
                    IO.File.SetLastWriteTime(_filePath, fileMod)
                End If
            Catch exc As System.Exception
                _saveResult = exc.Message
            End Try
            ' The hidden database is disposed whether or not the save succeeded, and any disposal
            ' error is ignored.
            Try
                mDatabase.Dispose()
            Catch
            End Try
        Else
            _saveResult = TextResources.LoadText47()
            mDatabase.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Refreshes every data link in the reopened database from its source.
    ''' </summary>
    Private Sub DoDataLinksUpdate()

        mDatabase.DataLinkManager.
            Update(UpdateDirection.SourceToData, _
                   UpdateOption.None)

    End Sub

    ''' <summary>
    ''' Reloads the settings file and applies each entry's changes to its folder and file
    ''' references, saving only when some apply reports a change. A reference with no matching key
    ''' throws KeyNotFoundException, which is not caught here.
    ''' </summary>
    Private Sub UpdateDx()
        Dim dxFile As DataExtraction.IDxExtractionSettings
        Try
            dxFile = DataExtraction.DxExtractionSettings.FromFile(_filePath)
        Catch ex As System.Exception
            _loadError = ex.Message
            Return
        End Try

        Dim dxfl As DataExtraction.DxFileList = _
            CType(dxFile.DrawingDataExtractor.Settings.DrawingList, DataExtraction.DxFileList)
        Dim doOverwriteFile As Boolean
        Dim d As DataExtraction.DxFileReference
        Dim f As ExternalReference

        For Each fo As DataExtraction.IDxFolder In dxfl.Folders
            ' Folder entries are cast to DxFolder to reach the DxFileReference whose ToString is
            ' the lookup key.
            d = CType(CType(fo, DataExtraction.DxFolder).Folder, DataExtraction.DxFileReference)


            f = _extractionRefs(key:=d.ToString())

            If f.ApplyToDxFile(d) Then doOverwriteFile = True
        Next


        For Each d In dxfl.Files
            f = _extractionRefs(key:=d.ToString())
            If f.ApplyToDxFile(d) Then doOverwriteFile = True
        Next

        If doOverwriteFile Then
            Dim dxSettings As DataExtraction.DxExtractionSettings = CType(dxFile, DataExtraction.DxExtractionSettings)

            Try
                dxSettings.Save(_filePath)
                _saveResult = TextResources.LoadText48()
            Catch ex As System.Exception
                _saveResult = ex.Message
            End Try
        Else
            _saveResult = TextResources.LoadText47()
        End If
    End Sub


#End Region

#Region "Constructor for data extraction files"


    ''' <summary>
    ''' Selected whenever a second argument is passed. IsDxExtraction is set before loading, so even
    ''' after a load failure UpdateReferences goes to UpdateDx, which returns early because no
    ''' references were loaded.
    ''' </summary>
    Public Sub New(fn As String, dxFileMode As Boolean)

        IsDxExtraction = True
        _filePath = fn

        Dim dxFile As DataExtraction.IDxExtractionSettings
        Try
            dxFile = DataExtraction.DxExtractionSettings.FromFile(fn)
        Catch ex As System.Exception
            _loadError = ex.Message
            Return
        End Try

        Dim dxfl As DataExtraction.DxFileList = _
            CType(dxFile.DrawingDataExtractor.Settings.DrawingList, DataExtraction.DxFileList)

        Dim xPath As DataExtraction.DxFileReference

        For Each xFolder As DataExtraction.DxFolder In dxfl.Folders
            xPath = CType(xFolder.Folder, DataExtraction.DxFileReference)
            ' Keyed and named by the reference's path text, with the file name part as the display
            ' name. A path listed twice makes Add throw, and this constructor does not catch it.
            _extractionRefs.Add(xPath.ToString, New ExternalReference(xPath.ToString, IO.Path.GetFileName(xPath.ToString), True, False, TextResources.LoadText8(), ExternalReference.ReferenceMode.ExtractionFolder, Me, FilePathTool.RelativePathFormat.DotDotSlash, False, False, False))
        Next

        For Each xPath In dxfl.Files
            _extractionRefs.Add(xPath.ToString, New ExternalReference(xPath.ToString, IO.Path.GetFileName(xPath.ToString), True, False, TextResources.LoadText8(), ExternalReference.ReferenceMode.ExtractionFile, Me, FilePathTool.RelativePathFormat.DotDotSlash, False, False, False))
        Next

    End Sub

#End Region

End Class
