''' <summary>
''' Shows a set of copy choices: each of five selection buttons stores itself in ClickedButton and
''' closes the form, while Cancel only closes it. The getters hand out the two option check boxes
''' and the five buttons, so after the dialog returns a caller can read the options and match
''' ClickedButton against a particular button.
''' </summary>
Friend Class CopyOptionsForm

    Public ClickedButton As System.Windows.Forms.Button

    Private Sub SettingsForm_Load(ByVal objSender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
    End Sub

    Private Sub cmdCancel_Click(ByVal objSender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmd_Click(ByVal objSender As System.Object, ByVal e As System.EventArgs) Handles cmdSelectFolder.Click, _
                      cmdSelectSubFolders.Click, cmdSelectDrawings.Click, cmdSelectAllOpen.Click, cmdSelectDXEs.Click
        ' Callers read ClickedButton after the dialog closes to tell which choice was made; Cancel
        ' never sets it.
        ClickedButton = CType(objSender, System.Windows.Forms.Button)
        Me.Close()

    End Sub

    Public Function GetXrefsCheckBox() As System.Windows.Forms.CheckBox
        Return chXrefs
    End Function

    Public Function GetKeepDateCheckBox() As System.Windows.Forms.CheckBox
        Return chKeepDate
    End Function

    ''' <summary>
    ''' Returning the control itself lets a caller test ClickedButton Is GetSelectFolderButton() by
    ''' reference, and the other button getters work the same way.
    ''' </summary>
    Public Function GetSelectFolderButton() As System.Windows.Forms.Button
        Return cmdSelectFolder
    End Function

    Public Function GetSelectSubFoldersButton() As System.Windows.Forms.Button
        Return cmdSelectSubFolders
    End Function

    Public Function GetSelectDrawingsButton() As System.Windows.Forms.Button
        Return cmdSelectDrawings
    End Function

    Public Function GetSelectAllOpenButton() As System.Windows.Forms.Button
        Return cmdSelectAllOpen
    End Function

    Public Function GetSelectDxesButton() As System.Windows.Forms.Button
        Return cmdSelectDXEs
    End Function
End Class
