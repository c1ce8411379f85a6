' Stand-in for the CAD system's drawing database (Autodesk.AutoCAD.DatabaseServices): Database,
' transactions, data link manager, working database and the enums of the API.
'
' Drawing file format (this stand-in's own; UTF-8 text). The first line is the DwgVersion name
' (e.g. AC1015). Then one object a line, fields separated by a tab; handles are hexadecimal:
'   XREF      handle  name  path  overlay(0/1)  unloaded(0/1)   an xref (relative paths start at the drawing's folder)
'   BLOCK     handle  name                                      a plain block (what a bound xref becomes)
'   INSERT    handle  block-handle                              a block reference inserting an xref or block
'   IMAGE     handle  name  path  loaded(0/1)                   a raster image definition
'   PDF, DWF or DGN  handle  name  path  loaded(0/1)            an underlay definition of that kind
'   REF       handle  definition-handle                         an image or underlay reference
'   DATALINK  handle  name  connection  adapter-id  updated(0/1)   a data link
'   TABLE     handle  datalink-handle                           a table using a data link
'   LAYER     handle  name                                      a layer; xref-dependent ones read xref|layer
' Blank lines are skipped; any other line makes the file unreadable.

Imports System.IO
Imports System.Text

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
    End Enum

    ''' <summary>File versions, rising with the release; MC0To0 is an unknown old one.</summary>
    Public Enum DwgVersion
        MC0To0 = 0
        AC1001
        AC1002
        AC1003
        AC1004
        AC1005
        AC1006
        AC1007
        AC1008
        AC1009
        AC1010
        AC1011
        AC1012
        AC1013
        AC1014
        AC1015
        AC1800a
        AC1800
        AC2100a
        AC1021
        AC2400a
        AC1024
        AC1027
        AC1032 = 32
    End Enum

    Public Enum XrefStatus
        NotAnXref
        Resolved
        Unloaded
        Unreferenced
        FileNotFound
        Unresolved
    End Enum

    Public Enum UpdateDirection
        SourceToData
        DataToSource
    End Enum

    Public Enum UpdateOption
        None
    End Enum

    ''' <summary>Password and signature settings of a save; the text format has none.</summary>
    Public Class SecurityParameters
    End Class

    Public NotInheritable Class HostApplicationServices
        Public Shared Property WorkingDatabase As Database
    End Class

    Public Class Database
        Implements IDisposable

        Friend ReadOnly Objects As New List(Of DBObject)
        ''' <summary>The full path of the file read or saved last; empty for a new drawing.</summary>
        Friend FilePath As String = ""

        Public ReadOnly Property OriginalFileVersion As DwgVersion = DwgVersion.AC1032
        Public Property RetainOriginalThumbnailBitmap As Boolean
        Public ReadOnly Property SecurityParameters As SecurityParameters
        Public ReadOnly Property TransactionManager As New TransactionManager()
        Public ReadOnly Property DataLinkManager As New DataLinkManager(Me)

        ''' <summary>Starts an empty drawing; both flags change nothing here.</summary>
        Public Sub New(buildDefaultDrawing As Boolean, noDocument As Boolean)
        End Sub

        ''' <summary>Reads a drawing file (format at the top of this file); throws when it can't.</summary>
        Public Sub ReadDwgFile(fileName As String, share As FileShare)
            Dim lines As New List(Of String)
            Using reader As New StreamReader(New FileStream(fileName, FileMode.Open, FileAccess.Read, share), Encoding.UTF8)
                Do While reader.Peek() >= 0
                    lines.Add(reader.ReadLine())
                Loop
            End Using
            Dim version As DwgVersion
            If lines.Count = 0 OrElse Not [Enum].TryParse(lines(0).Trim(), version) Then
                Throw New InvalidDataException("Not a drawing file: " & fileName)
            End If
            Objects.Clear()
            For Each line As String In lines.Skip(1)
                If line.Trim() <> "" Then Objects.Add(DBObject.Parse(Me, line.Split(ControlChars.Tab)))
            Next
            _OriginalFileVersion = version
            FilePath = Path.GetFullPath(fileName)
        End Sub

        ''' <summary>Writes the objects that are not erased in the given version; with bakAndRename an
        ''' existing file is kept beside it with the extension .bak.</summary>
        Public Sub SaveAs(fileName As String, bakAndRename As Boolean, version As DwgVersion, security As SecurityParameters)
            Dim lines As New List(Of String) From {version.ToString()}
            For Each o As DBObject In Objects
                If Not o.IsErased Then lines.Add(String.Join(ControlChars.Tab, o.Fields()))
            Next
            If bakAndRename AndAlso File.Exists(fileName) Then
                File.Copy(fileName, Path.ChangeExtension(fileName, ".bak"), True)
            End If
            File.WriteAllLines(fileName, lines)
            FilePath = Path.GetFullPath(fileName)
        End Sub

        ''' <summary>An xref is resolved when its path, made absolute against the drawing's folder,
        ''' names an existing file. doNewOnly skips the ones already resolved.</summary>
        Public Sub ResolveXrefs(useThreadEngine As Boolean, doNewOnly As Boolean)
            For Each x As BlockTableRecord In Objects.OfType(Of BlockTableRecord)()
                If x.IsXref AndAlso Not x.IsErased AndAlso Not x.IsUnloaded AndAlso
                   Not (doNewOnly AndAlso x.IsResolved) Then
                    x.Resolve()
                End If
            Next
        End Sub

        ''' <summary>Loads the given xrefs again (and resolves them), images and underlays.</summary>
        Public Sub ReloadXrefs(ids As ObjectIdCollection)
            For Each id As ObjectId In ids
                Dim o As DBObject = id.GetObject()
                If TypeOf o Is BlockTableRecord Then
                    Dim x As BlockTableRecord = CType(o, BlockTableRecord)
                    x.IsUnloaded = False
                    x.Resolve()
                ElseIf TypeOf o Is RasterImageDef Then
                    CType(o, RasterImageDef).Load()
                ElseIf TypeOf o Is UnderlayDefinition Then
                    CType(o, UnderlayDefinition).Load(Nothing)
                End If
            Next
        End Sub

        ''' <summary>Makes each loaded xref a plain block, resolving it first by its current path (throws
        ''' when that names no file). Its dependent layers xref|layer become xref$0$layer, or with
        ''' insertBind plain layer (merged into an existing layer of that name).</summary>
        Public Sub BindXrefs(ids As ObjectIdCollection, insertBind As Boolean)
            For Each id As ObjectId In ids
                Dim x As BlockTableRecord = CType(id.GetObject(), BlockTableRecord)
                If x.IsXref AndAlso Not x.IsUnloaded Then x.Resolve()
                If Not x.IsResolved Then Throw New InvalidOperationException("Xref not loaded or not found: " & x.Name)
                Dim prefix As String = x.Name & "|"
                Dim layers As List(Of LayerTableRecord) = Objects.OfType(Of LayerTableRecord)().Where(Function(l) Not l.IsErased).ToList()
                For Each l As LayerTableRecord In layers
                    If l.Name.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) Then
                        Dim rest As String = l.Name.Substring(prefix.Length)
                        If Not insertBind Then
                            l.Name = x.Name & "$0$" & rest
                        ElseIf layers.Any(Function(o) Not o.IsErased AndAlso String.Equals(o.Name, rest, StringComparison.OrdinalIgnoreCase)) Then
                            l.Erase()
                        Else
                            l.Name = rest
                        End If
                    End If
                Next
                x.MakeBlock()
            Next
        End Sub

        ''' <summary>The open file handle is closed after reading, so there is nothing to free.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Friend Function Find(handle As Long) As DBObject
            Return Objects.Find(Function(o) o.HandleValue = handle)
        End Function

        ''' <summary>The full path of an existing file named by a path relative to this drawing's
        ''' folder (or absolute), else Nothing.</summary>
        Friend Function FindFile(fileName As String) As String
            If String.IsNullOrEmpty(fileName) Then Return Nothing
            fileName = fileName.Replace("\"c, Path.DirectorySeparatorChar)
            Dim folder As String = If(FilePath = "", Directory.GetCurrentDirectory(), Path.GetDirectoryName(FilePath))
            Dim full As String = Path.GetFullPath(Path.Combine(folder, fileName))
            Return If(File.Exists(full), full, Nothing)
        End Function

        Friend Function Layers() As LayerTable
            Return New LayerTable(Objects.OfType(Of LayerTableRecord)().Where(Function(l) Not l.IsErased).Select(Function(l) l.ObjectId).ToList())
        End Function

    End Class

    Public Class TransactionManager
        Friend Sub New()
        End Sub

        Public Function StartTransaction() As Transaction
            Return New Transaction()
        End Function
    End Class

    ''' <summary>Hands out the database's objects. Changes take effect at once and stay whether or
    ''' not the transaction is committed: there is no rollback.</summary>
    Public Class Transaction
        Implements IDisposable

        Friend Sub New()
        End Sub

        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            Return GetObject(id, mode, False)
        End Function

        Public Function GetObject(id As ObjectId, mode As OpenMode, openErased As Boolean) As DBObject
            Dim o As DBObject = id.GetObject()
            If o Is Nothing Then Throw New KeyNotFoundException("No object with handle " & id.ToString())
            If o.IsErased AndAlso Not openErased Then Throw New InvalidOperationException("Object was erased: " & id.ToString())
            Return o
        End Function

        Public Sub Commit()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class DataLinkManager
        Private ReadOnly mDatabase As Database

        Friend Sub New(db As Database)
            mDatabase = db
        End Sub

        ''' <summary>Marks every data link as updated (the flag is saved with the drawing).</summary>
        Public Sub Update(direction As UpdateDirection, options As UpdateOption)
            For Each l As DataLink In mDatabase.Objects.OfType(Of DataLink)()
                If Not l.IsErased Then l.Updated = True
            Next
        End Sub
    End Class

End Namespace
