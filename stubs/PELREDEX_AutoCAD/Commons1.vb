' Stand-in for the maker's library PELREDEX_AutoCAD: reads drawings without showing them and lists
' and changes their outside references (xrefs, raster images, underlays, data links).

Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Namespace PELREDEX_AutoCAD

    Public Class Commons1

        ''' <summary>The command line of the active document.</summary>
        Public Shared Function ThisEditor() As Editor
            Return Core.Application.DocumentManager.MdiActiveDocument.Editor
        End Function

        ''' <summary>The database of a drawing: that of its document when it is open (document is
        ''' set), else the file read into a new database (document is Nothing). Throws when the file
        ''' can't be read; a file that another handle holds open still reads.</summary>
        Public Shared Function OpenDwgAsHiddenDatabase(fileName As String, ByRef document As Document) As Database
            Dim full As String = Path.GetFullPath(fileName)
            For Each doc As Document In Core.Application.DocumentManager
                If String.Equals(doc.Name, full, StringComparison.OrdinalIgnoreCase) Then
                    document = doc
                    Return doc.Database
                End If
            Next
            document = Nothing
            Dim db As New Database(False, True)
            db.ReadDwgFile(full, FileShare.ReadWrite)
            Return db
        End Function

        ''' <summary>The outside references of a drawing.</summary>
        Public Class AllXPaths

            ''' <summary>When set, the objects listed are opened through this transaction.</summary>
            Public Shared Property Transaction As Transaction

            Private Shared Function Items(Of T As DBObject)(db As Database) As List(Of T)
                Dim list As New List(Of T)
                For Each o As T In db.Objects.OfType(Of T)()
                    If o.IsErased Then Continue For
                    If Transaction IsNot Nothing Then o = CType(Transaction.GetObject(o.ObjectId, OpenMode.ForRead), T)
                    list.Add(o)
                Next
                Return list
            End Function

            ''' <summary>The xrefs; the drawing format keeps no nested ones, so includeNested changes nothing.</summary>
            Public Shared Function AllXrefs(db As Database, includeNested As Boolean) As List(Of BlockTableRecord)
                Return Items(Of BlockTableRecord)(db).Where(Function(b) b.IsXref).ToList()
            End Function

            ''' <summary>The raster image definitions keyed by their entries (name, ObjectId).</summary>
            Public Shared Function AllRasterImageDefs(db As Database) As Dictionary(Of DictionaryEntry, RasterImageDef)
                Return Items(Of RasterImageDef)(db).ToDictionary(Function(d) New DictionaryEntry(d.Key, d.ObjectId))
            End Function

            ''' <summary>The PDF, DWF and DGN underlay definitions keyed by their entries (name, ObjectId).</summary>
            Public Shared Function AllUnderLays(db As Database) As Dictionary(Of DictionaryEntry, UnderlayDefinition)
                Return Items(Of UnderlayDefinition)(db).ToDictionary(Function(d) New DictionaryEntry(d.Key, d.ObjectId))
            End Function

            Public Shared Function AllDataLinks(db As Database) As List(Of DataLink)
                Return Items(Of DataLink)(db)
            End Function

            ''' <summary>How many objects that are not erased point at it: block references at an
            ''' xref, image and underlay references at a definition, tables at a data link.</summary>
            Public Shared Function ReferenceCount(obj As DBObject) As Integer
                Return obj.Database.Objects.Where(Function(o) Not o.IsErased AndAlso o.Target = obj.HandleValue).Count()
            End Function

            ''' <summary>Erases the definition and every reference to it.</summary>
            Public Shared Sub Detach(def As DBObject, entry As DictionaryEntry)
                For Each o As DBObject In def.Database.Objects
                    If o.Target = def.HandleValue Then o.Erase()
                Next
                def.Erase()
            End Sub

            ''' <summary>Renames an image or underlay definition; throws when another of its kind has that name.</summary>
            Public Shared Sub RenameTo(newName As String, def As DBObject)
                If def.Database.Objects.Any(Function(o) o IsNot def AndAlso Not o.IsErased AndAlso o.Kind = def.Kind AndAlso
                                                String.Equals(o.Key, newName, StringComparison.OrdinalIgnoreCase)) Then
                    Throw New ArgumentException("Name already in use: " & newName)
                End If
                def.Key = newName
            End Sub

        End Class

    End Class

End Namespace
