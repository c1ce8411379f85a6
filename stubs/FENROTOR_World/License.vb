' Stand-in for the maker's licence library (License, LicenseOptions).
' This stand-in ALWAYS refuses: CheckLicenseOrTrial and Licensed return the fixed text NotLicensed
' whatever the options, keys, dates or arguments are. No key or setting can change that.

Namespace FENROTOR_World

    Public Class LicenseOptions
        Public Property AppPath As String
        Public Property iCode As String
        Public Property ProductName As String
        Public Property ProductVersion As Version
        Public Property AcadAppCOM As Object
        Public Property SpecialKey As String
        Public Property TrialMode As License.TrialMode
        Public Property IsPurchasedTrial As Boolean
        Public Property TrialLimit As Integer
    End Class

    Public Class License

        Public Enum TrialMode
            Days
        End Enum

        ''' <summary>The one answer of both checks.</summary>
        Public Const NotLicensed As String = "Not licensed"

        Private Sub New()
        End Sub

        ''' <summary>Neither the options nor the key are read: nothing unlocks this stand-in.</summary>
        Public Shared Function NewLicense(ByVal options As LicenseOptions, ByVal key As String) As License
            Return New License()
        End Function

        ''' <summary>Refuses: no trial, no days left.</summary>
        Public Function CheckLicenseOrTrial(ByRef trial As Boolean, ByRef days As Integer, ByVal flag As Boolean) As String
            trial = False
            days = 0
            Return NotLicensed
        End Function

        ''' <summary>Refuses whatever the arguments.</summary>
        Public Function Licensed(ByVal b1 As Boolean, ByVal b2 As Boolean, ByVal b3 As Boolean) As String
            Return NotLicensed
        End Function

    End Class

End Namespace
