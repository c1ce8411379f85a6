Imports System.IO
Imports System.Reflection
Imports System.Reflection.Emit
Imports Core = Autodesk.AutoCAD.ApplicationServices.Core

''' <summary>Files in the stand-in's formats, dialog answers and calls into the plug-in's private parts.</summary>
Friend Module Support

    ''' <summary>A new empty folder under the temp folder.</summary>
    Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "dl-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>Writes a drawing: the version line, then one tab-separated object a line ("XREF 1A site ..\x.dwg 0 0").</summary>
    Function Drawing(fileName As String, version As String, ParamArray objects As String()) As String
        Directory.CreateDirectory(Path.GetDirectoryName(fileName))
        File.WriteAllLines(fileName, {version}.Concat(objects.Select(Function(o) o.Replace(" ", vbTab))))
        Return fileName
    End Function

    Function Lines(fileName As String) As String()
        Return File.ReadAllLines(fileName).Select(Function(l) l.Replace(vbTab, " ")).ToArray()
    End Function

    Function OpenDocument(file As String, Optional asReadOnly As Boolean = False) As Autodesk.AutoCAD.ApplicationServices.Document
        Return Core.Application.DocumentManager.Open(file, asReadOnly)
    End Function

    ''' <summary>Runs the action and returns what it wrote to the command line.</summary>
    Function CommandLine(action As Action) As String
        Dim previous As TextWriter = Console.Out
        Dim writer As New StringWriter
        Console.SetOut(writer)
        Try
            action()
        Finally
            Console.SetOut(previous)
        End Try
        Return writer.ToString()
    End Function

    ''' <summary>An empty DLL of that name in that folder.</summary>
    Sub MakeDll(folder As String, name As String)
        Directory.CreateDirectory(folder)
        Dim builder As AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName(name), AssemblyBuilderAccess.Save, folder)
        builder.DefineDynamicModule(name, name & ".dll")
        builder.Save(name & ".dll")
    End Sub

    Function CallShared(type As Type, name As String, ParamArray args As Object()) As Object
        Return type.GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Static).Invoke(Nothing, args)
    End Function

    Function GetShared(type As Type, name As String) As Object
        Return type.GetField(name, BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
    End Function

    Sub SetShared(type As Type, name As String, value As Object)
        type.GetField(name, BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, value)
    End Sub

    Function GetField(target As Object, name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    ''' <summary>Starts the plug-in the way the host does, once, with a drawing open.</summary>
    Sub StartPlugin()
        If LicenseManager.License Is Nothing Then
            OpenDocument(Drawing(Path.Combine(NewFolder(), "start.dwg"), "AC1015"))
            CommandLine(Sub() Call New PluginExtension().Initialize())
        End If
    End Sub

    Function FindControl(Of T As Control)(parent As Control, predicate As Func(Of T, Boolean)) As T
        For Each child As Control In parent.Controls
            Dim found As T = TryCast(child, T)
            If found IsNot Nothing AndAlso predicate(found) Then Return found
            found = FindControl(child, predicate)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Answers the forms that open while it lives: each new visible form is passed to answer once; the
    ''' forms seen are kept in Seen.
    ''' </summary>
    Friend Class Answers
        Implements IDisposable

        Public ReadOnly Seen As New List(Of Form)
        Private ReadOnly _timer As New Timer With {.Interval = 50}

        Public Sub New(answer As Action(Of Form))
            AddHandler _timer.Tick,
                Sub()
                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                        If f.Visible AndAlso Not Seen.Contains(f) Then
                            Seen.Add(f)
                            answer(f)
                        End If
                    Next
                End Sub
            _timer.Start()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _timer.Dispose()
        End Sub
    End Class

    ''' <summary>Clicks the button with that caption on the form.</summary>
    Sub Click(form As Form, caption As String)
        FindControl(Of Button)(form, Function(b) b.Text.Replace("&", "") = caption).PerformClick()
    End Sub

End Module
