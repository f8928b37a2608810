''' <summary>
''' Meal-slot chooser. ComboBox1 holds DataRowView items with "name" and "value" (a MeterSlotType),
''' "All" (99) last, as getSeries_infomation_* expect.
''' </summary>
Public Class SlotComboBox
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents ComboBox1 As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Fill}

    Public Sub New()
        Controls.Add(ComboBox1)
    End Sub

    ''' <summary>QC (3) is not offered: every query leaves slot 3 out. All is selected.</summary>
    Friend Sub addComboBoxData()
        Dim dt As New DataTable
        dt.Columns.Add("name", GetType(String))
        dt.Columns.Add("value", GetType(Integer))
        For Each i As MeterSlotType In {MeterSlotType.Gen, MeterSlotType.AC, MeterSlotType.PC, MeterSlotType.Exercise, MeterSlotType.BedTime, MeterSlotType.All}
            dt.Rows.Add(MeterSlotType2Lang(i), CInt(i))
        Next
        ComboBox1.DisplayMember = "name"
        ComboBox1.ValueMember = "value"
        ComboBox1.DataSource = dt
        ComboBox1.SelectedIndex = dt.Rows.Count - 1
    End Sub
End Class
