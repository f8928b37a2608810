''' <summary>
''' Modal dialog that shows one reading of the list (date, time, test type, value) and edits its
''' note. The row's Tag holds the reading's AutoNo; Save stores the note and closes with OK.
''' </summary>
Public Class BGResultEditForm
    Inherits Form
    ''' <summary>
    ''' The reading's AutoNo, taken from the row's Tag; Save passes it to UpdateMResult to pick the
    ''' row to change.
    ''' </summary>
    Private ReadOnly sAutoNo As String
    Friend WithEvents tb_Note As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Vertical, .Location = New Point(110, 132), .Size = New Size(260, 80)}
    Friend WithEvents bt_Save As New Button With {.Location = New Point(214, 224), .Size = New Size(75, 25)}
    Friend WithEvents bt_Cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(295, 224), .Size = New Size(75, 25)}

    Public Sub New(row As DataGridViewRow)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False : MinimizeBox = False : ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(384, 261)
        Text = MainForm.APP_Title
        ' The row's Tag must not be Nothing, or ToString throws before the dialog is built.
        sAutoNo = row.Tag.ToString
        Dim v As String = row.Cells("MR_Value1").FormattedValue.ToString.Trim
        ' A second value is added only when its cell is not blank, for example "120" and "80" show
        ' as "120 / 80".
        If row.Cells("MR_Value2").FormattedValue.ToString.Trim <> "" Then v &= " / " & row.Cells("MR_Value2").FormattedValue.ToString.Trim
        ' Pairs of a resource key and the value to show; Note has no value, since its text goes
        ' into tb_Note.
        Dim items = {"Date", row.Cells("MR_Date").FormattedValue, "Time", row.Cells("MR_Time").FormattedValue,
                     "Parameter_Type", row.Cells("MR_ParameterType").FormattedValue, "DownLoad_DataGridView_Value", v, "Note", Nothing}
        For i As Integer = 0 To items.Length - 1 Step 2
            ' Since i steps by 2, the rows are 30 pixels apart: i = 0 gives y 12 and i = 8 gives y
            ' 132, so the Note label lines up with tb_Note.
            Controls.Add(New Label With {.Text = MainForm.rm.GetString(items(i).ToString), .Location = New Point(12, 12 + i * 15), .AutoSize = True})
            If items(i + 1) IsNot Nothing Then Controls.Add(New Label With {.Text = items(i + 1).ToString, .Location = New Point(110, 12 + i * 15), .AutoSize = True})
        Next
        tb_Note.Text = row.Cells("MR_Note").FormattedValue.ToString
        bt_Save.Text = MainForm.rm.GetString("Save")
        Controls.AddRange({tb_Note, bt_Save, bt_Cancel})
        CancelButton = bt_Cancel
    End Sub

    Private Sub bt_Save_Click(sender As Object, e As EventArgs) Handles bt_Save.Click
        ' The dialog closes with OK only when the update changed a row; on failure it shows a
        ' message and stays open.
        If PublicFunction.UpdateMResult(sAutoNo, tb_Note.Text) Then
            DialogResult = DialogResult.OK
        Else
            MessageBox.Show(MainForm.rm.GetString("SoftwareSet_SaveFail"), MainForm.APP_Title)
        End If
    End Sub
End Class
