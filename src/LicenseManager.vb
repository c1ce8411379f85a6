''' <summary>
''' Sets up licensing at startup: RunStartup first runs InitializeLicense, which activates three
''' components and stores a new license in the shared License field from options built from the
''' executing assembly and the running AutoCAD application. It then writes product name, version and
''' company to the editor only when ThisDocument returns a document.
''' </summary>
Friend Class LicenseManager

    Friend Shared License As FENROTOR_World.License

    Public Shared Sub RunStartup()
        InitializeLicense()
        If JTBW_AutoCAD.Commons1.ThisDocument() IsNot Nothing Then
            ShowLicenseMessage()
        End If
    End Sub

    Public Shared Sub DoNothing()
    End Sub

    Friend Shared Sub ShowLicenseMessage()
        JTBW_AutoCAD.Commons1.ThisEditor().WriteMessage("" & GetAssemblyInfo().ProductName & "" & GetAssemblyInfo().Version.ToString() & "" & GetAssemblyInfo().CompanyName & "")
    End Sub

    Friend Shared Sub InitializeLicense()
        JTBW_AutoCAD.Commons1.Activate("YOUR_ACTIVATION_KEY")
        Toolbox.Commons1.Activate("YOUR_ACTIVATION_KEY")
        Toolbox.Commons2.Activate("YOUR_ACTIVATION_KEY")
        Dim options As New FENROTOR_World.LicenseOptions
        options.AppPath = My.Application.Info.DirectoryPath
        options.iCode = "YOUR_ICODE"
        options.ProductName = GetAssemblyInfo().ProductName
        options.ProductVersion = GetAssemblyInfo().Version
        options.AcadAppCOM = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        options.SpecialKey = "YOUR_SPECIAL_KEY"
        options.TrialMode = FENROTOR_World.License.TrialMode.Days
        ' SkipPrompts makes a purchased trial; otherwise the trial is limited to 15 days.
        If md_Commands.SkipPrompts Then
            options.IsPurchasedTrial = True
        Else
            options.TrialLimit = 15
        End If
        License = FENROTOR_World.License.NewLicense(options, "YOUR_ACTIVATION_KEY")
    End Sub

    ''' <summary>
    ''' Builds a new AssemblyInfo on each call.
    ''' </summary>
    Friend Shared Function GetAssemblyInfo() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
    End Function

End Class
