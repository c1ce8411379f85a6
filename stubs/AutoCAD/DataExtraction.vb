' Stand-in for the CAD system's data extraction settings (Autodesk.AutoCAD.DataExtraction): the
' drawing list of a .dxe file.
'
' .dxe file format (this stand-in's own; UTF-8 text), one entry a line:
'   FOLDER<TAB>path     a folder whose drawings are extracted
'   FILE<TAB>path       a drawing
' Blank lines are skipped; any other line makes the file unreadable.

Imports System.IO
Imports System.Text

Namespace Autodesk.AutoCAD.DataExtraction

    Public Interface IDxExtractionSettings
        ReadOnly Property DrawingDataExtractor As DxDrawingDataExtractor
    End Interface

    Public Class DxExtractionSettings
        Implements IDxExtractionSettings

        Public ReadOnly Property DrawingDataExtractor As New DxDrawingDataExtractor Implements IDxExtractionSettings.DrawingDataExtractor

        Friend Sub New()
        End Sub

        Public Shared Function FromFile(fileName As String) As IDxExtractionSettings
            Dim settings As New DxExtractionSettings
            Dim list As DxFileList = settings.DrawingDataExtractor.Settings.DrawingList
            For Each line As String In File.ReadAllLines(fileName, Encoding.UTF8)
                If line.Trim() = "" Then Continue For
                Dim f As String() = line.Split(ControlChars.Tab)
                Dim entry As New DxFileReference(If(f.Length = 2, f(1), ""))
                If f.Length = 2 AndAlso f(0) = "FOLDER" Then
                    list.Folders.Add(New DxFolder(entry))
                ElseIf f.Length = 2 AndAlso f(0) = "FILE" Then
                    list.Files.Add(entry)
                Else
                    Throw New InvalidDataException("Bad extraction line: " & line)
                End If
            Next
            Return settings
        End Function

        Public Sub Save(fileName As String)
            Dim list As DxFileList = DrawingDataExtractor.Settings.DrawingList
            Dim lines As New List(Of String)
            For Each fo As IDxFolder In list.Folders
                lines.Add("FOLDER" & ControlChars.Tab & fo.Folder.ToString())
            Next
            For Each fi As DxFileReference In list.Files
                lines.Add("FILE" & ControlChars.Tab & fi.ToString())
            Next
            File.WriteAllLines(fileName, lines)
        End Sub

    End Class

    Public Class DxDrawingDataExtractor
        Public ReadOnly Property Settings As New DxDrawingDataExtractorSettings

        Friend Sub New()
        End Sub
    End Class

    Public Class DxDrawingDataExtractorSettings
        Public ReadOnly Property DrawingList As New DxFileList

        Friend Sub New()
        End Sub
    End Class

    Public Class DxFileList
        Public ReadOnly Property Folders As New List(Of IDxFolder)
        Public ReadOnly Property Files As New List(Of DxFileReference)

        Friend Sub New()
        End Sub
    End Class

    Public Interface IDxFolder
        ReadOnly Property Folder As DxFileReference
    End Interface

    Public Class DxFolder
        Implements IDxFolder

        Public ReadOnly Property Folder As DxFileReference Implements IDxFolder.Folder

        Friend Sub New(folder As DxFileReference)
            Me.Folder = folder
        End Sub
    End Class

    ''' <summary>A path in the drawing list.</summary>
    Public Class DxFileReference
        Private mPath As String

        Friend Sub New(path As String)
            mPath = path
        End Sub

        ''' <summary>Sets the path; the root it belongs to changes nothing here.</summary>
        Public Sub [Set](root As String, path As String)
            mPath = path
        End Sub

        Public Overrides Function ToString() As String
            Return mPath
        End Function
    End Class

End Namespace
