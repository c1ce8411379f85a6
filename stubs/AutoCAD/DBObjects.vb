' Stand-in for the CAD system's database objects (Autodesk.AutoCAD.DatabaseServices): handles, ids,
' xrefs and blocks, images, underlays, data links and layers. One object is one line of the drawing
' file (format in Database.vb).

Imports System.IO

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Structure Handle
        Friend ReadOnly Value As Long

        Friend Sub New(value As Long)
            Me.Value = value
        End Sub

        ''' <summary>The handle in hexadecimal, as in the drawing file.</summary>
        Public Overrides Function ToString() As String
            Return Value.ToString("X")
        End Function
    End Structure

    Public Structure ObjectId
        Friend ReadOnly Database As Database
        Friend ReadOnly Handle As Long

        Friend Sub New(db As Database, handle As Long)
            Database = db
            Me.Handle = handle
        End Sub

        Friend Function GetObject() As DBObject
            Return If(Database Is Nothing, Nothing, Database.Find(Handle))
        End Function

        Public Overrides Function ToString() As String
            ' The real AutoCAD ObjectId.ToString gives a decimal number in parentheses. This stub
            ' gives the handle in hexadecimal instead, the same text that Handle.ToString returns.
            Return Handle.ToString("X")
        End Function
    End Structure

    Public Class ObjectIdCollection
        Inherits ObjectModel.Collection(Of ObjectId)
    End Class

    ''' <summary>An object of a drawing. The Friend fields hold what its file line holds.</summary>
    Public Class DBObject
        ''' <summary>The first word of the file line (XREF, INSERT, IMAGE, ...).</summary>
        Friend Kind As String
        Friend HandleValue As Long
        ''' <summary>The handle this object points at (INSERT, REF, TABLE), else 0.</summary>
        Friend Target As Long
        ''' <summary>Name, path and load state of an image or underlay definition.</summary>
        Friend Key As String
        Friend FileName As String
        Friend DefLoaded As Boolean
        Private mDatabase As Database
        Private mErased As Boolean

        Friend Sub New()
        End Sub

        Public ReadOnly Property Database As Database
            Get
                Return mDatabase
            End Get
        End Property

        Public ReadOnly Property Handle As Handle
            Get
                Return New Handle(HandleValue)
            End Get
        End Property

        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return New ObjectId(mDatabase, HandleValue)
            End Get
        End Property

        Public ReadOnly Property Id As ObjectId
            Get
                Return ObjectId
            End Get
        End Property

        Public ReadOnly Property IsErased As Boolean
            Get
                Return mErased
            End Get
        End Property

        ''' <summary>An erased object stays readable but is not written by SaveAs.</summary>
        Public Sub [Erase]()
            ' The real AutoCAD Erase needs the object opened for write, usually within a
            ' transaction, and throws otherwise. This stub sets the flag with no such check.
            mErased = True
        End Sub

        Friend Overridable Function Fields() As String()
            Return {Kind, HandleValue.ToString("X"), Target.ToString("X")}
        End Function

        Friend Function DefinitionFields() As String()
            Return {Kind, HandleValue.ToString("X"), Key, FileName, Bit(DefLoaded)}
        End Function

        ''' <summary>Loads an image or underlay file; throws when the path names no file.</summary>
        Friend Sub LoadFile()
            If mDatabase.FindFile(FileName) Is Nothing Then
                Throw New FileNotFoundException("File not found: " & FileName, FileName)
            End If
            DefLoaded = True
        End Sub

        Friend Shared Function Bit(value As Boolean) As String
            Return If(value, "1", "0")
        End Function

        ''' <summary>Makes the object of one file line split at its tabs.</summary>
        Friend Shared Function Parse(db As Database, f As String()) As DBObject
            Dim o As DBObject
            Try
                Dim kind As String = f(0).Trim().ToUpperInvariant()
                Select Case kind
                    Case "XREF"
                        o = New BlockTableRecord With {.IsXref = True, .Name = f(2), .PathName = f(3),
                            .IsFromOverlayReference = f(4) = "1", .IsUnloaded = f(5) = "1"}
                    Case "BLOCK"
                        o = New BlockTableRecord With {.Name = f(2)}
                    Case "INSERT"
                        o = New BlockReference
                    Case "REF", "TABLE"
                        o = New DBObject
                    Case "IMAGE"
                        o = New RasterImageDef
                    Case "PDF"
                        o = New PdfDefinition
                    Case "DWF"
                        o = New DwfDefinition
                    Case "DGN"
                        o = New DgnDefinition
                    Case "DATALINK"
                        o = New DataLink With {.Name = f(2), .ConnectionString = f(3), .AdapterId = f(4), .Updated = f(5) = "1"}
                    Case "LAYER"
                        o = New LayerTableRecord With {.Name = f(2)}
                    Case Else
                        Throw New InvalidDataException()
                End Select
                If kind = "INSERT" OrElse kind = "REF" OrElse kind = "TABLE" Then o.Target = Convert.ToInt64(f(2), 16)
                If TypeOf o Is RasterImageDef OrElse TypeOf o Is UnderlayDefinition Then
                    o.Key = f(2)
                    o.FileName = f(3)
                    o.DefLoaded = f(4) = "1"
                End If
                o.Kind = kind
                o.HandleValue = Convert.ToInt64(f(1), 16)
                o.mDatabase = db
            Catch ex As Exception
                Throw New InvalidDataException("Bad drawing line: " & String.Join(" ", f))
            End Try
            Return o
        End Function
    End Class

    ''' <summary>An xref, or a plain block once bound.</summary>
    Public Class BlockTableRecord
        Inherits DBObject

        Friend IsXref As Boolean
        ''' <summary>Set by ResolveXrefs and ReloadXrefs.</summary>
        Friend State As DatabaseServices.XrefStatus = DatabaseServices.XrefStatus.Unresolved

        Public Property Name As String
        Public Property PathName As String = ""
        Public Property IsFromOverlayReference As Boolean
        Public Property IsUnloaded As Boolean

        Public ReadOnly Property IsResolved As Boolean
            Get
                Return IsXref AndAlso Not IsUnloaded AndAlso State = DatabaseServices.XrefStatus.Resolved
            End Get
        End Property

        ''' <summary>Unreferenced when no block reference inserts it, else unloaded or the resolve state.</summary>
        Public ReadOnly Property XrefStatus As XrefStatus
            Get
                If Not IsXref Then Return DatabaseServices.XrefStatus.NotAnXref
                If GetBlockReferenceIds(True, False).Count = 0 Then Return DatabaseServices.XrefStatus.Unreferenced
                If IsUnloaded Then Return DatabaseServices.XrefStatus.Unloaded
                Return State
            End Get
        End Property

        ''' <summary>The block references inserting this record (the format has no nesting).</summary>
        Public Function GetBlockReferenceIds(directOnly As Boolean, includeErased As Boolean) As ObjectIdCollection
            ' The directOnly argument is ignored in this stub. In AutoCAD, passing false also
            ' collects nested references.
            Dim ids As New ObjectIdCollection
            For Each r As BlockReference In Database.Objects.OfType(Of BlockReference)()
                If r.Target = HandleValue AndAlso (includeErased OrElse Not r.IsErased) Then ids.Add(r.ObjectId)
            Next
            Return ids
        End Function

        Friend Sub Resolve()
            State = If(Database.FindFile(PathName) Is Nothing, DatabaseServices.XrefStatus.FileNotFound, DatabaseServices.XrefStatus.Resolved)
        End Sub

        Friend Sub MakeBlock()
            IsXref = False
            Kind = "BLOCK"
            PathName = ""
            IsFromOverlayReference = False
            IsUnloaded = False
        End Sub

        Friend Overrides Function Fields() As String()
            If Not IsXref Then Return {Kind, HandleValue.ToString("X"), Name}
            Return {Kind, HandleValue.ToString("X"), Name, PathName, Bit(IsFromOverlayReference), Bit(IsUnloaded)}
        End Function
    End Class

    Public Class BlockReference
        Inherits DBObject
    End Class

    Public Class RasterImageDef
        Inherits DBObject

        Public Property SourceFileName As String
            Get
                Return FileName
            End Get
            Set(value As String)
                FileName = value
            End Set
        End Property

        Public ReadOnly Property IsLoaded As Boolean
            Get
                Return DefLoaded
            End Get
        End Property

        Public Sub Load()
            LoadFile()
        End Sub

        Public Sub Unload(modifyDatabase As Boolean)
            ' The modifyDatabase argument is ignored in this stub. In AutoCAD it decides whether
            ' unloading marks the drawing as changed.
            DefLoaded = False
        End Sub

        ''' <summary>Nothing is displayed here, so opening only needs a loaded image.</summary>
        Public Sub OpenImage()
            If Not DefLoaded Then Throw New InvalidOperationException("Image not loaded: " & FileName)
        End Sub

        Friend Overrides Function Fields() As String()
            Return DefinitionFields()
        End Function
    End Class

    Public MustInherit Class UnderlayDefinition
        Inherits DBObject

        Public Property SourceFileName As String
            Get
                Return FileName
            End Get
            Set(value As String)
                FileName = value
            End Set
        End Property

        Public ReadOnly Property Loaded As Boolean
            Get
                Return DefLoaded
            End Get
        End Property

        ''' <summary>The password changes nothing here.</summary>
        Public Sub Load(password As String)
            LoadFile()
        End Sub

        Public Sub Unload()
            DefLoaded = False
        End Sub

        Friend Overrides Function Fields() As String()
            Return DefinitionFields()
        End Function
    End Class

    Public Class PdfDefinition
        Inherits UnderlayDefinition
    End Class

    Public Class DwfDefinition
        Inherits UnderlayDefinition
    End Class

    Public Class DgnDefinition
        Inherits UnderlayDefinition
    End Class

    Public Class DataLink
        Inherits DBObject

        Friend AdapterId As String
        ''' <summary>Set by DataLinkManager.Update.</summary>
        Friend Updated As Boolean

        Public Property Name As String
        Public Property ConnectionString As String

        Public ReadOnly Property DataAdapterId As String
            Get
                Return AdapterId
            End Get
        End Property

        Friend Overrides Function Fields() As String()
            Return {Kind, HandleValue.ToString("X"), Name, ConnectionString, AdapterId, Bit(Updated)}
        End Function
    End Class

    ''' <summary>The ids of the layers of a drawing when it was asked for.</summary>
    Public Class LayerTable
        Implements IEnumerable(Of ObjectId)

        Private ReadOnly mIds As List(Of ObjectId)

        Friend Sub New(ids As List(Of ObjectId))
            mIds = ids
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return mIds.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class LayerTableRecord
        Inherits DBObject

        Public Property Name As String

        Friend Overrides Function Fields() As String()
            Return {Kind, HandleValue.ToString("X"), Name}
        End Function
    End Class

End Namespace
