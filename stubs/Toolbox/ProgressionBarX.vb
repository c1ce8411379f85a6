' Stand-in for the maker's Toolbox progress window: a small window with a label, a progress bar
' and a Cancel button.

Imports System.Drawing
Imports System.Windows.Forms

Namespace Toolbox

    Public Class ProgressionBarX

        Private ReadOnly _form As New Form
        Private ReadOnly _label As New Label
        Private ReadOnly _bar As New ProgressBar
        Private ReadOnly _cancel As New Button

        ''' <summary>True once Cancel has been clicked.</summary>
        Public ReadOnly Property CancelClicked As Boolean

        ''' <summary>The window; the caller shows it (modeless).</summary>
        Public ReadOnly Property DisplayForm As Form
            Get
                Return _form
            End Get
        End Property

        Public Sub New(ByVal owner As Form)
            _form.FormBorderStyle = FormBorderStyle.FixedToolWindow
            _form.ControlBox = False
            _form.ShowInTaskbar = False
            _form.StartPosition = FormStartPosition.CenterScreen
            _form.ClientSize = New Size(420, 100)
            _form.Owner = owner
            _label.SetBounds(10, 10, 400, 20)
            _label.AutoEllipsis = True
            _bar.SetBounds(10, 35, 400, 20)
            _cancel.SetBounds(330, 65, 80, 25)
            _cancel.Text = "Cancel"
            AddHandler _cancel.Click, Sub() _CancelClicked = True
            _form.Controls.AddRange({_label, _bar, _cancel})
        End Sub

        ''' <summary>Shows the text and the percentage (clamped to the bar) and lets the window
        ''' handle its events, so Cancel can be clicked.</summary>
        Public Sub Running(ByVal text As String, ByVal percent As Integer)
            _label.Text = text
            _bar.Value = Math.Max(_bar.Minimum, Math.Min(_bar.Maximum, percent))
            Application.DoEvents()
        End Sub

        Public Sub Close()
            _form.Close()
            _form.Dispose()
        End Sub

        ''' <summary>Used by MessageBoxX.StartProgressionBarX; x or y below 0 centres the window.</summary>
        Friend Sub Start(ByVal title As String, ByVal text As String, ByVal max As Integer, ByVal x As Integer, ByVal y As Integer)
            _form.Text = title
            _label.Text = text
            _bar.Maximum = Math.Max(1, max)
            If x >= 0 AndAlso y >= 0 Then
                _form.StartPosition = FormStartPosition.Manual
                _form.Location = New Point(x, y)
            End If
            _form.Show(_form.Owner)
            Application.DoEvents()
        End Sub

    End Class

End Namespace
