''' <summary>
''' Chart kind chooser. The index is the kind (0 trend by date, 1 by time of day, 2 by weekday);
''' the text is the chart's X-axis title.
''' </summary>
Public Class ChartGroupComboBox
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents ComboBox1 As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Fill}

    Public Sub New()
        Controls.Add(ComboBox1)
    End Sub

    Friend Sub addComboBoxData()
        ComboBox1.Items.Clear()
        ComboBox1.Items.AddRange(New Object() {MainForm.rm.GetString("Date"), MainForm.rm.GetString("Time"), MainForm.rm.GetString("WeekDay")})
        ComboBox1.SelectedIndex = 0
    End Sub
End Class
