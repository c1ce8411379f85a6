' Stand-in for the maker's library JTBW_AutoCAD: helpers for the active document and transactions.

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Namespace JTBW_AutoCAD

    Public Module Commons1

        ''' <summary>The active document, or Nothing when none is open.</summary>
        Public Function ThisDocument() As Document
            Return Core.Application.DocumentManager.MdiActiveDocument
        End Function

        ''' <summary>The command line of the active document.</summary>
        Public Function ThisEditor() As Editor
            Return ThisDocument().Editor
        End Function

        ''' <summary>The full file name of the document, or of the active one when Nothing.</summary>
        Public Function ThisFileName(doc As Document) As String
            If doc Is Nothing Then doc = ThisDocument()
            Return doc.Name
        End Function

        ''' <summary>The library needs no activation here.</summary>
        Public Sub Activate(key As String)
        End Sub

        Public Function NewTrans(db As Database) As Transaction
            Return db.TransactionManager.StartTransaction()
        End Function

    End Module

    ''' <summary>A drawing database with the transaction that opens its objects.</summary>
    Public Class AcadDrawing
        Private ReadOnly mDatabase As Database

        Public ReadOnly Property Transaction As Transaction

        Public Sub New(db As Database, trans As Transaction)
            mDatabase = db
            Transaction = trans
        End Sub

        ''' <summary>The layer table; the mode changes nothing, as objects are always writable here.</summary>
        Public Function Layers(mode As OpenMode) As LayerTable
            Return mDatabase.Layers()
        End Function

    End Class

End Namespace
