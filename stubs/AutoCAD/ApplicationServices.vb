' Stand-in for the CAD system's application, documents and command line (ApplicationServices,
' ApplicationServices.Core and EditorInput namespaces).

Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Namespace Autodesk.AutoCAD.ApplicationServices.Core

    Public NotInheritable Class Application

        ''' <summary>System variables read by GetSystemVariable; a test may put other values here.</summary>
        Public Shared ReadOnly SystemVariables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"ACADVER", "24.1s (stand-in)"}}

        Public Shared ReadOnly Property DocumentManager As New DocumentCollection

        ''' <summary>The value of the variable, or Nothing for an unknown name.</summary>
        Public Shared Function GetSystemVariable(name As String) As Object
            Dim value As Object = Nothing
            SystemVariables.TryGetValue(name, value)
            Return value
        End Function

    End Class

End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices

    Public NotInheritable Class Application

        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                Return Core.Application.DocumentManager
            End Get
        End Property

        ''' <summary>The COM automation object; this stand-in has none.</summary>
        Public Shared ReadOnly Property AcadApplication As Object
            Get
                Return Nothing
            End Get
        End Property

        Public Shared Function GetSystemVariable(name As String) As Object
            Return Core.Application.GetSystemVariable(name)
        End Function

        Public Shared Function ShowModalDialog(form As Form) As DialogResult
            Return form.ShowDialog()
        End Function

        Public Shared Sub ShowModelessDialog(form As Form)
            form.Show()
        End Sub

    End Class

    ''' <summary>A drawing open in the host.</summary>
    Public Class Document

        Public ReadOnly Property Database As Database
        Public ReadOnly Property IsReadOnly As Boolean
        Public ReadOnly Property Editor As New Editor

        Friend Sub New(db As Database, isReadOnly As Boolean)
            Database = db
            Me.IsReadOnly = isReadOnly
        End Sub

        ''' <summary>The full path of the drawing file.</summary>
        Public ReadOnly Property Name As String
            Get
                Return Database.FilePath
            End Get
        End Property

        ''' <summary>Nothing runs beside the plug-in here, so the lock only has to be released.</summary>
        Public Function LockDocument() As DocumentLock
            Return New DocumentLock
        End Function

    End Class

    Public Class DocumentLock
        Implements IDisposable

        Friend Sub New()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>The open documents, in the order they were opened.</summary>
    Public Class DocumentCollection
        Implements IEnumerable(Of Document)

        Private ReadOnly mDocuments As New List(Of Document)
        Private mActive As Document

        Friend Sub New()
        End Sub

        ''' <summary>Setting it also makes its database the working database.</summary>
        Public Property MdiActiveDocument As Document
            Get
                Return mActive
            End Get
            Set(value As Document)
                mActive = value
                HostApplicationServices.WorkingDatabase = If(value Is Nothing, Nothing, value.Database)
            End Set
        End Property

        ''' <summary>Reads the drawing file, resolves its xrefs and makes it the active document.</summary>
        Public Function Open(fileName As String, forReadOnly As Boolean) As Document
            Dim db As New Database(False, False)
            db.ReadDwgFile(fileName, IO.FileShare.ReadWrite)
            db.ResolveXrefs(False, False)
            Dim doc As New Document(db, forReadOnly)
            mDocuments.Add(doc)
            MdiActiveDocument = doc
            Return doc
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Document) Implements IEnumerable(Of Document).GetEnumerator
            Return mDocuments.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

    End Class

End Namespace

Namespace Autodesk.AutoCAD.EditorInput

    ''' <summary>The command line of a document: here standard output.</summary>
    Public Class Editor

        Friend Sub New()
        End Sub

        Public Sub WriteMessage(message As String)
            Console.Write(message)
        End Sub

        ''' <summary>Redraws the drawing; nothing is shown here, so there is nothing to redraw.</summary>
        Public Sub Regen()
        End Sub

    End Class

End Namespace
