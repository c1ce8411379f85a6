' Holds one external link of a drawing (data link, xref, raster image, underlay, or data
' extraction file or folder) as read by a ReferenceManager, together with the target path, the
' target name and the requested actions. The constructor resolves the stored path against the
' folder of the host drawing to produce FullPath. The caller edits FullPath, ReferenceName and the
' Should flags, then calls the ApplyTo method that matches the database object. Each ApplyTo
' method except ApplyToDxFile first asks NeedsUpdate whether anything differs, then writes the
' changes and reports the outcome in StatusMessage.
Option Compare Text

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports App.Text

Friend Class ExternalReference

    ''' <summary>
    ''' This is the path as read from the drawing. NeedsUpdate compares FullPath with it, ignoring
    ''' case, to detect a path change.
    ''' </summary>
    Public OriginalPath As String
    ''' <summary>
    ''' This is the target path written by the ApplyTo methods. If it equals the LoadText8 text when
    ''' NeedsUpdate runs, it is reset to OriginalPath.
    ''' </summary>
    Public FullPath As String
    Public ReferenceName As String
    ''' <summary>
    ''' ApplyToRasterImage and ApplyToUnderlay read this again from the object after a rename.
    ''' </summary>
    Public HandleText As String
    ''' <summary>
    ''' Its _filePath gives the folder that relative paths are resolved against.
    ''' </summary>
    Public ReadOnly Host As ReferenceManager
    ''' <summary>Returns any comments that are made while FixRefs resolves an Xref or Image.</summary>
    Public StatusMessage As String
    Public IsMissing As Boolean
    ''' <summary>
    ''' This format is used only when the original path was relative, to rewrite the resolved path
    ''' back into relative form.
    ''' </summary>
    Public PathFormat As FilePathTool.RelativePathFormat
    Public OriginalName As String
    Public IsNameLocked As Boolean
    ''' <summary>
    ''' When set, the constructor copies OriginalPath unchanged and ApplyToDataLink leaves the
    ''' connection string alone.
    ''' </summary>
    Public UseRawPath As Boolean
    Friend ActiveTransaction As Transaction

    Public ReadOnly Property IsUnused As Boolean
    ''' <summary>
    ''' For xrefs, attached means not an overlay. ApplyToBlock refreshes this from the record's
    ''' IsFromOverlayReference after it writes.
    ''' </summary>
    Public Property IsAttached As Boolean
    Public Property IsUnloaded As Boolean
    Public ReadOnly Property GetMode As ReferenceMode
    ''' <summary>
    ''' The caller sets these requested actions before an ApplyTo call. In every ApplyTo method that
    ''' reads it, ShouldErase wins over all other flags.
    ''' </summary>
    Public Property ShouldErase As Boolean
    Public Property ShouldUnload As Boolean
    Public Property ShouldReload As Boolean
    Public Property ShouldBind As Boolean
    Public Property ShouldBindInsert As Boolean
    Public Property ShouldAttach As Boolean

    ''' <summary>
    ''' GetMode holds one of these kinds, and it decides which flags NeedsUpdate counts.
    ''' </summary>
    Public Enum ReferenceMode
        [Default]
        DataLink
        Xref
        RasterImage
        PdfUnderlay
        DgnUnderlay
        DwfUnderlay
        ExtractionFolder
        ExtractionFile
        OtherUnderlay
    End Enum

    ''' <summary>
    ''' Default and OtherUnderlay both fall to Case Else, so they share the LoadText8 text.
    ''' </summary>
    Public Function GetModeLabel() As String
        Select Case GetMode
            Case ReferenceMode.DataLink : Return TextResources.LoadText0()
            Case ReferenceMode.Xref : Return TextResources.LoadText1()
            Case ReferenceMode.PdfUnderlay : Return TextResources.LoadText2()
            Case ReferenceMode.DgnUnderlay : Return TextResources.LoadText3()
            Case ReferenceMode.RasterImage : Return TextResources.LoadText4()
            Case ReferenceMode.DwfUnderlay : Return TextResources.LoadText5()
            Case ReferenceMode.ExtractionFile : Return TextResources.LoadText6()
            Case ReferenceMode.ExtractionFolder : Return TextResources.LoadText7()
            Case Else : Return TextResources.LoadText8()
        End Select
    End Function

    ''' <summary>
    ''' Data links, raster images, extraction folders and unknown kinds have no action text. Xrefs
    ''' and extraction files share the same text.
    ''' </summary>
    Public Function GetModeAction() As String
        Select Case GetMode
            Case ReferenceMode.DataLink : Return Nothing
            Case ReferenceMode.Xref : Return TextResources.LoadText9()
            ' PDF, DGN and DWF underlays reuse the same text as their labels in GetModeLabel.
            Case ReferenceMode.PdfUnderlay : Return TextResources.LoadText2()
            Case ReferenceMode.DgnUnderlay : Return TextResources.LoadText3()
            Case ReferenceMode.RasterImage : Return Nothing
            Case ReferenceMode.DwfUnderlay : Return TextResources.LoadText5()
            Case ReferenceMode.ExtractionFile : Return TextResources.LoadText9()
            Case ReferenceMode.ExtractionFolder : Return Nothing
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' This is the folder of the host drawing. Relative reference paths are resolved against it.
    ''' </summary>
    Public ReadOnly Property GetBaseDirectory() As String
        Get
            Return System.IO.Path.GetDirectoryName(Host._filePath)
        End Get
    End Property

    Public Sub New(originalFileName As String, originalRefName As String, nameLocked As Boolean, unused As Boolean, _
                   rhandle As String, kind As ReferenceMode, _
                   manager As ReferenceManager, _
                   Optional format As FilePathTool.RelativePathFormat = FilePathTool.RelativePathFormat.Dot, _
                   Optional rawPath As Boolean = False, _
                   Optional attached As Boolean = False, _
                   Optional unloaded As Boolean = False _
                   )

        PathFormat = format
        Host = manager
        HandleText = rhandle
        OriginalPath = originalFileName
        OriginalName = originalRefName
        IsNameLocked = nameLocked
        IsUnused = unused
        ReferenceName = originalRefName
        UseRawPath = rawPath
        IsAttached = attached
        ' The target attach state starts equal to the current one, so NeedsUpdate sees no
        ' change here until a caller sets ShouldAttach.
        ShouldAttach = IsAttached
        IsUnloaded = unloaded
        GetMode = kind
        ' A raw path skips splitting and resolution, so FullPath equals OriginalPath exactly.
        If UseRawPath Then 'Do not apply this treatment if you need use absolute path
            FullPath = OriginalPath
            Exit Sub
        End If

        Dim folderOfActual As String = GetBaseDirectory

        Dim theFilePath As String = OriginalPath
        ' Everything from the first LoadText10 marker onward is cut off, resolved separately from
        ' nothing, and appended again at the end. For example, a path written as a\b.dwg followed
        ' by the marker and x keeps a\b.dwg for resolution and adds the marker and x back
        ' afterwards.
        Dim pathTail As String = TextResources.LoadText8()
        Dim tailStart As Integer = theFilePath.IndexOf(TextResources.LoadText10())
        If tailStart >= 0 Then 'Get file path without any other attached portions of a complex path.
            pathTail = theFilePath.Substring(tailStart)
            theFilePath = theFilePath.Substring(0, tailStart)
        End If
        ' Relativity is tested on the path with the tail removed.
        Dim wasRelative As Boolean = FilePathTool.PathIsRelative(theFilePath)

        ' A relative path is first made absolute against the host folder and then written relative
        ' to that same folder in the PathFormat style. This normalises how the path is written
        ' without changing where it points.
        FullPath = FilePathTool.FixPath2Abs(theFilePath, folderOfActual)

        If wasRelative Then
            FullPath = FilePathTool.FixPath2Relative(FullPath, folderOfActual, PathFormat)
        End If
        FullPath = FullPath & pathTail 'Append extra path informations back to this path

    End Sub

    ''' <summary>
    ''' This tests OriginalPath, not FullPath, so it reports how the path was stored in the drawing.
    ''' </summary>
    Public ReadOnly Property IsPathRelative() As Boolean
        Get
            Return FilePathTool.PathIsRelative(OriginalPath)
        End Get
    End Property

    ''' <summary>
    ''' Erase always counts as a change. The load, unload and bind flags only count for kinds
    ''' other than DataLink, ExtractionFile, ExtractionFolder and Default. Unload only counts
    ''' when the link is not already unloaded.
    ''' </summary>
    Public Function NeedsUpdate() As Boolean
        If ShouldErase Then Return True
        If GetMode <> ReferenceMode.DataLink AndAlso GetMode <> ReferenceMode.ExtractionFile AndAlso GetMode <> ReferenceMode.ExtractionFolder AndAlso GetMode <> ReferenceMode.[Default] Then
            If GetMode = ReferenceMode.Xref Then
                If ShouldBind = True Then Return True
                If ShouldBindInsert = True Then Return True
                ' An attach change only counts for xrefs.
                If IsAttached <> ShouldAttach Then Return True
                If ShouldReload = True Then Return True
                If IsUnloaded = False AndAlso ShouldUnload = True Then Return True
            Else
                If ShouldReload = True Then Return True
                If IsUnloaded = False AndAlso ShouldUnload = True Then Return True
            End If
        End If

        ' This has a side effect: a FullPath or ReferenceName equal to the LoadText8 text is
        ' replaced by the original value, so later ApplyTo steps write the original back.
        If FullPath = TextResources.LoadText8() Then FullPath = OriginalPath
        If ReferenceName = TextResources.LoadText8() Then ReferenceName = OriginalName

        ' The path is compared upper-cased, and under Option Compare Text the name comparison also
        ' ignores case. For example, renaming Site to SITE with an unchanged path returns False.
        If OriginalPath.ToUpper = FullPath.ToUpper AndAlso OriginalName = ReferenceName Then Return False

        Return True
    End Function

    ''' <summary>Fixes a DataLink and returns true if everything goes well.</summary>
    Public Function ApplyToDataLink(ByVal aRef As DataLink) As Boolean

        ' On this early exit StatusMessage is left untouched.
        If NeedsUpdate() = False Then
            Return False
        End If

        Try
            If ShouldErase Then
                aRef.Erase()
                StatusMessage = TextResources.LoadText11()
            Else
                If UseRawPath = False Then aRef.ConnectionString = FullPath
                If ReferenceName <> TextResources.LoadText8() Then aRef.Name = ReferenceName
                StatusMessage = TextResources.LoadText12()
            End If
            Return True
        Catch ex As Exception
            StatusMessage = ex.Message
        End Try
        Return False

    End Function

    ''' <summary>
    ''' The property assignment is wrapped so the caller can catch and ignore a failure to set it.
    ''' </summary>
    Private Sub SetIsFromOverlayReference(ByVal bTR As BlockTableRecord, swap As Boolean)
        bTR.IsFromOverlayReference = swap
    End Sub

    ''' <summary>Fixes a block table record and returns true if everything goes well.</summary>
    Public Function ApplyToBlock(ByVal bTR As BlockTableRecord) As Boolean
        If NeedsUpdate() = False Then
            Return False
        End If

        Try
            Dim t As Transaction
            If ShouldErase Then

                ' The erase runs in its own transaction. The block references, including already
                ' erased ones, are opened for write and the live ones are erased before the record
                ' itself. Nothing is kept unless Commit is reached.
                t = JTBW_AutoCAD.Commons1.NewTrans(bTR.Database)
                Using t
                    For Each oID As ObjectId In bTR.GetBlockReferenceIds(True, True)
                        Dim bR As BlockReference = t.GetObject(oID, OpenMode.ForWrite, True)
                        If bR.IsErased Then
                            'Skip this one. (waste of time reporting something that could not be done)
                        Else
                            bR.Erase()
                        End If
                    Next
                    bTR.Erase()
                    StatusMessage = TextResources.LoadText11()
                    t.Commit()
                End Using

            Else
                ' StatusMessage is reset here so the Catch block can tell whether any step had
                ' already reported before an exception.
                StatusMessage = TextResources.LoadText8()

                ' The overlay flag is the inverse of ShouldAttach, so ShouldAttach True wants
                ' IsFromOverlayReference False. A failed set is swallowed, and the result is
                ' checked by reading the flag again.
                If bTR.IsFromOverlayReference <> Not (ShouldAttach) Then
                    Try
                        SetIsFromOverlayReference(bTR, Not (ShouldAttach))
                    Catch : End Try
                    If bTR.IsFromOverlayReference = Not (ShouldAttach) Then
                        StatusMessage &= TextResources.LoadText13()
                    Else
                        StatusMessage &= TextResources.LoadText14()
                    End If
                End If

                ' The host database is kept here for the ReloadXrefs, layer rename and BindXrefs
                ' steps below.
                Dim hostDatabase As Database = bTR.Database

                ' An unloaded or unresolved xref is forced through a reload before binding.
                If (ShouldBind Or ShouldBindInsert) AndAlso (bTR.IsUnloaded Or bTR.IsResolved = False) Then
                    ShouldReload = True
                End If

                ' Unload takes precedence over reload. A plain reload marks the record unloaded
                ' and then loaded again. When binding, ReloadXrefs is called instead, and its
                ' errors are swallowed.
                If ShouldUnload Then
                    bTR.IsUnloaded = True
                    StatusMessage &= TextResources.LoadText15()
                ElseIf ShouldReload Then
                    bTR.IsUnloaded = True
                    If (ShouldBind Or ShouldBindInsert) Then
                        Try
                            Dim bTRcs As New ObjectIdCollection
                            bTRcs.Add(bTR.Id)
                            hostDatabase.ReloadXrefs(bTRcs)
                        Catch ex As Exception
                        End Try
                    Else
                        bTR.IsUnloaded = False
                    End If
                    StatusMessage &= TextResources.LoadText16()
                End If

                IsAttached = Not (bTR.IsFromOverlayReference)

                ' After this point IsAttached and IsUnloaded hold the record's real state,
                ' not the requested one.
                IsUnloaded = bTR.IsUnloaded 'Change input to current status.
                ' Case is ignored here, so a path that differs only in case is not rewritten.
                If bTR.PathName.ToLower <> FullPath.ToLower Then
                    bTR.PathName = FullPath
                    StatusMessage &= TextResources.LoadText17()
                End If
                If ReferenceName <> TextResources.LoadText8() AndAlso bTR.Name <> ReferenceName Then

                    ' The old name is kept so the dependent layer names can be rewritten below.
                    Dim origName As String
                    origName = bTR.Name
                    bTR.Name = ReferenceName
                    StatusMessage &= TextResources.LoadText18()
                    ' update the corresponding layers in the host database, which holds the
                    ' xref-dependent layers
                    If hostDatabase IsNot Nothing Then
                        With New JTBW_AutoCAD.AcadDrawing(hostDatabase, JTBW_AutoCAD.Commons1.NewTrans(hostDatabase))
                            Using .Transaction
                                Try
                                    Dim myLayer As LayerTable = .Layers(OpenMode.ForRead)
                                    For Each layerTableRecordID As ObjectId In myLayer
                                        Dim layerTableRecord As LayerTableRecord = .Transaction.GetObject(layerTableRecordID, OpenMode.ForWrite)
                                        ' String.Contains and Replace are ordinal and
                                        ' case-sensitive, unlike the = comparisons under Option
                                        ' Compare Text. A layer whose name has the old name in a
                                        ' different case is left as is.
                                        If layerTableRecord.Name.Contains(origName & TextResources.LoadText19()) Then
                                            layerTableRecord.Name = layerTableRecord.Name.Replace(origName & TextResources.LoadText19(), ReferenceName & TextResources.LoadText19())
                                        End If
                                    Next
                                Catch ex As Exception
                                End Try
                                ' Errors in the loop are swallowed and the commit still runs, so
                                ' any layers already renamed stay renamed.
                                .Transaction.Commit()
                            End Using
                        End With
                    End If
                End If

                ' This runs after the path and name changes, so the bind uses the updated record.
                If ShouldBind Or ShouldBindInsert Then
                    Dim bTRcs As New ObjectIdCollection
                    bTRcs.Add(bTR.Id)
                    ' The second argument chooses insert-style binding when ShouldBindInsert is
                    ' set. ShouldBind gives a normal bind.
                    hostDatabase.BindXrefs(bTRcs, ShouldBindInsert)
                    If ShouldBind Then
                        StatusMessage &= TextResources.LoadText20()
                    Else
                        StatusMessage &= TextResources.LoadText21()
                    End If
                End If

            End If
            Return True
        Catch ex As Exception
            ' If StatusMessage still equals the LoadText8 text, no step had reported and the call
            ' fails. For example, if the path change appended LoadText17 and the bind then throws,
            ' the message holds both texts and the call returns True.
            If StatusMessage = TextResources.LoadText8() Then
                StatusMessage &= ex.Message
                Return False
            Else
                StatusMessage &= ex.Message
                Return True
                'Into this case it looks like the change was done but a second step had an exception.
            End If
        End Try
    End Function

    ''' <summary>Fixes an image or raster and returns true if everything goes well.</summary>
    Public Function ApplyToRasterImage(ByRef aRef As RasterImageDef, riForThisObject As DictionaryEntry) As Boolean
        If NeedsUpdate() = False Then
            Return False
        End If

        Try

            If ShouldErase Then
                ' Removal goes through AllXPaths with the dictionary entry that links this image
                ' to its owner.
                AllXPaths.Detach(aRef, riForThisObject)
                StatusMessage = TextResources.LoadText11()
            Else

                ' Unload takes precedence over reload, as in ApplyToBlock.
                If ShouldUnload Then
                    aRef.Unload(True)
                ElseIf ShouldReload Then
                    aRef.Load()
                    aRef.OpenImage()
                End If

                ' This records the real load state before the path and name are changed.
                IsUnloaded = Not aRef.IsLoaded

                ' A failed path change is only recorded in StatusMessage. The method goes on and
                ' still returns True.
                Try
                    aRef.SourceFileName = FullPath
                Catch ex As Exception
                    StatusMessage = ex.Message
                End Try
                ' A rename happens only when the new name differs from the original ignoring case.
                If ReferenceName <> TextResources.LoadText8() AndAlso ReferenceName.ToUpper <> OriginalName.ToUpper Then
                    AllXPaths.RenameTo(ReferenceName, aRef)
                    HandleText = aRef.Handle.ToString
                End If
                ' IsUnloaded was just set to Not IsLoaded, so this only fires when the image was
                ' loaded before the path change and rename but is not loaded now. It is then
                ' reloaded, and any errors are ignored.
                If Not aRef.IsLoaded AndAlso Not IsUnloaded Then
                    Try
                        aRef.Load()
                        aRef.OpenImage()
                    Catch ex As Exception : End Try
                End If

                ' The success text is used only when no earlier step left a message.
                If StatusMessage = TextResources.LoadText8() Then
                    StatusMessage = TextResources.LoadText12()
                End If

            End If

            Return True
        Catch ex As Exception
            StatusMessage = ex.Message
        End Try
        Return False
    End Function

    ''' <summary>Fixes an underlay and returns true if everything goes well.</summary>
    Public Function ApplyToUnderlay(ByRef aRef As UnderlayDefinition, riForThisObject As DictionaryEntry, oldAcDoc As Document) As Boolean
        If NeedsUpdate() = False Then
            Return False
        End If

        Try

            If ShouldErase Then
                AllXPaths.Detach(aRef, riForThisObject)
                StatusMessage = TextResources.LoadText11()
            Else

                If ShouldUnload Then
                    aRef.Unload()
                ElseIf ShouldReload Then
                    ' With a document, reloading is done by unloading and loading. Without one,
                    ' and only when the name is unchanged, the definition is renamed to
                    ' OriginalName plus LoadText22 and back again. A changed name is handled by
                    ' the rename further down.
                    If oldAcDoc IsNot Nothing Then
                        aRef.Unload() 'Needed on .net interface to read value from method
                        aRef.Load(Nothing)
                    ElseIf ReferenceName = TextResources.LoadText8() OrElse ReferenceName.ToUpper = OriginalName.ToUpper Then
                        AllXPaths.RenameTo(OriginalName & TextResources.LoadText22(), aRef)
                        AllXPaths.RenameTo(OriginalName, aRef)
                        HandleText = aRef.Handle.ToString
                    End If
                End If

                ' This is the real load state after the unload or reload step.
                IsUnloaded = Not aRef.Loaded

                Try
                    aRef.SourceFileName = FullPath
                Catch ex As Exception
                    StatusMessage = ex.Message
                End Try

                If ReferenceName <> TextResources.LoadText8() AndAlso ReferenceName.ToUpper <> OriginalName.ToUpper Then
                    AllXPaths.RenameTo(ReferenceName, aRef)
                    HandleText = aRef.Handle.ToString
                    ' This is a shared flag on ReferenceManager, set after any underlay rename.
                    ReferenceManager.UnderlayRenamed = True
                End If

                If StatusMessage = TextResources.LoadText8() Then
                    StatusMessage = TextResources.LoadText12()
                End If

            End If

            Return True
        Catch ex As Exception
            StatusMessage = ex.Message
        End Try
        Return False
    End Function

    ''' <summary>Fixes a data extraction file reference.</summary>
    Public Function ApplyToDxFile(aRef As Autodesk.AutoCAD.DataExtraction.DxFileReference) As Boolean

        Try
            ' No NeedsUpdate check is made, so the reference is always written. The root of
            ' FullPath goes in the first argument, for example C:\ for C:\Data\out.xlsx.
            aRef.[Set](System.IO.Path.GetPathRoot(Me.FullPath), Me.FullPath)
            StatusMessage = TextResources.LoadText12()
            Return True
        Catch ex As Exception
            StatusMessage = ex.Message
        End Try
        Return False

    End Function

End Class
