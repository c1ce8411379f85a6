' Stand-in for the CAD host's part: the example program that loads a plug-in and runs its commands.
' Usage: Host.exe <plugin.dll> [--open drawing ...] [command ...]
' After the plug-in, an argument with an extension is a drawing (opened as a document, the last one
' active) and one without is a command (run by its CommandMethod GlobalName, in the given order).
' Then the forms shown stay alive until the last one closes. Command-line output goes to standard output.

Imports System.IO
Imports System.Reflection
Imports Autodesk.AutoCAD.Runtime

Module Program

    <STAThread>
    Function Main(args As String()) As Integer
        If args.Length = 0 Then
            Console.WriteLine("Usage: Host.exe <plugin.dll> [--open drawing ...] [command ...]")
            Return 2
        End If

        Dim commands As New List(Of String)
        For Each arg As String In args.Skip(1)
            If arg = "--open" Then Continue For
            If Path.HasExtension(arg) Then
                Try
                    Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Open(arg, False)
                Catch ex As Exception
                    Console.WriteLine("Cannot open " & arg & ": " & ex.Message)
                End Try
            Else
                commands.Add(arg)
            End If
        Next

        Dim plugin As Assembly = Assembly.LoadFrom(args(0))
        Dim types As Type()
        Try
            types = plugin.GetTypes()
        Catch ex As ReflectionTypeLoadException
            types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
        End Try

        Dim apps As New List(Of IExtensionApplication)
        For Each t As Type In types
            If GetType(IExtensionApplication).IsAssignableFrom(t) AndAlso t.IsClass AndAlso Not t.IsAbstract Then
                Dim app As IExtensionApplication = CType(Activator.CreateInstance(t, True), IExtensionApplication)
                app.Initialize()
                apps.Add(app)
            End If
        Next

        For Each name As String In commands
            Dim command As MethodInfo = (
                From t In types
                From m In t.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
                Let a = m.GetCustomAttribute(Of CommandMethodAttribute)()
                Where a IsNot Nothing AndAlso String.Equals(a.GlobalName, name, StringComparison.OrdinalIgnoreCase)
                Select m).FirstOrDefault()
            If command Is Nothing Then
                Console.WriteLine("Unknown command: " & name)
                Continue For
            End If
            Try
                command.Invoke(Nothing, Nothing)
            Catch ex As TargetInvocationException
                Console.WriteLine("Command " & name & " failed: " & ex.InnerException.ToString())
            End Try
        Next

        Do While Windows.Forms.Application.OpenForms.Count > 0
            Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop

        For Each app As IExtensionApplication In apps
            app.Terminate()
        Next
        Return 0
    End Function

End Module
