' Stand-in for the maker's Toolbox message box: plain message boxes that can be held back and
' shown together, and one shared progress window.

Imports System.Windows.Forms

Namespace Toolbox

    Public Class MessageBoxX

        ''' <summary>Caption of every box.</summary>
        Public Shared Property Title As String = ""

        Private Shared _locked As Boolean
        Private Shared ReadOnly _held As New List(Of String)

        ''' <summary>The window of StartProgressionBarX, Nothing when none is open.</summary>
        Friend Shared Property ProgressBar As ProgressionBarX

        ''' <summary>Shows the message, or holds it back while locked. The three flags are kept for
        ''' the callers' signature; they change nothing.</summary>
        Public Shared Sub Show(ByVal message As String, ByVal b1 As Boolean, ByVal b2 As Boolean, ByVal b3 As Boolean)
            If _locked Then
                _held.Add(message)
            Else
                MessageBox.Show(message, Title)
            End If
        End Sub

        ''' <summary>From now on messages are held back until Release. keepHeld False drops messages
        ''' still held from before.</summary>
        Public Shared Sub Lock(ByVal keepHeld As Boolean)
            If Not keepHeld Then _held.Clear()
            _locked = True
        End Sub

        ''' <summary>Unlocks and shows the held messages together in one box (none: no box).</summary>
        Public Shared Sub Release(ByVal owner As IWin32Window)
            _locked = False
            If _held.Count = 0 Then Return
            Dim text As String = String.Join(Environment.NewLine, _held)
            _held.Clear()
            MessageBox.Show(owner, text, Title)
        End Sub

        ''' <summary>Opens a modeless progress window (closing one still open); x or y below 0
        ''' centres it.</summary>
        Public Shared Sub StartProgressionBarX(ByVal title As String, ByVal text As String, ByVal max As Integer,
                                               ByVal x As Integer, ByVal y As Integer, ByVal owner As Form)
            CloseProgressBar()
            ProgressBar = New ProgressionBarX(owner)
            ProgressBar.Start(title, text, max, x, y)
        End Sub

        Public Shared Sub CloseProgressBar()
            If ProgressBar Is Nothing Then Return
            ProgressBar.Close()
            ProgressBar = Nothing
        End Sub

    End Class

End Namespace
