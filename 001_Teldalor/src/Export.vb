''' <summary>
''' Dialog that names the export file (.txt or .csv) in tb_Path, typed or chosen with the browse
''' button; OK closes with DialogResult.OK.
''' </summary>
Public Class Export
    Inherits Form
    ''' <summary>
    ''' Friend so the caller can read the chosen path after the dialog closes with OK.
    ''' </summary>
    Friend WithEvents tb_Path As New TextBox With {.Location = New Point(12, 14), .Size = New Size(330, 22)}
    Friend WithEvents bt_Browse As New Button With {.Text = "...", .Location = New Point(348, 12), .Size = New Size(32, 25)}
    ''' <summary>
    ''' Its DialogResult closes the form at once, with no check of the path, so an empty path can
    ''' come back with OK.
    ''' </summary>
    Friend WithEvents bt_OK As New Button With {.DialogResult = DialogResult.OK, .Location = New Point(224, 48), .Size = New Size(75, 25)}
    Friend WithEvents bt_Cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(305, 48), .Size = New Size(75, 25)}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False : MinimizeBox = False : ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(392, 85)
        Text = MainForm.rm.GetString("Button_Export")
        ' The OK button takes the same localized text as the window title.
        bt_OK.Text = Text
        Controls.AddRange({tb_Path, bt_Browse, bt_OK, bt_Cancel})
        AcceptButton = bt_OK
        CancelButton = bt_Cancel
    End Sub

    Private Sub bt_Browse_Click(sender As Object, e As EventArgs) Handles bt_Browse.Click
        ' The dialog opens on the path already typed; cancelling leaves tb_Path as it was.
        Using d As New SaveFileDialog With {.Filter = "Text (*.txt)|*.txt|CSV (*.csv)|*.csv", .FileName = tb_Path.Text}
            If d.ShowDialog(Me) = DialogResult.OK Then tb_Path.Text = d.FileName
        End Using
    End Sub
End Class
