''' <summary>
''' Query conditions of the blood-pressure and temperature screens: date range (99 all), time of
''' day (index 0 the whole day, 1 DateTimePicker1 to DateTimePicker2) and chart kind.
''' </summary>
Public Class BPDataCondition
    Inherits System.Windows.Forms.UserControl

    Public Enum DataConditionType
        DataList
        Chart
    End Enum

    ''' <summary>
    ''' Unlike BGDataCondition, setting this changes nothing on screen; the chart kind row is always
    ''' visible.
    ''' </summary>
    Public Property ConditionType As DataConditionType
    Friend WithEvents CB_DataRange As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents CB_TimeRange As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Friend DTP_BGFrom As New DateTimePicker With {.Format = DateTimePickerFormat.Custom}
    Friend DTP_BGTo As New DateTimePicker With {.Format = DateTimePickerFormat.Custom}
    ''' <summary>
    ''' The time-of-day pickers show only the time; they start at today 00:00 and 23:59, that is 23
    ''' × 60 + 59 = 1439 minutes later.
    ''' </summary>
    Friend DateTimePicker1 As New DateTimePicker With {.Format = DateTimePickerFormat.Custom, .ShowUpDown = True, .Value = Date.Today}
    Friend DateTimePicker2 As New DateTimePicker With {.Format = DateTimePickerFormat.Custom, .ShowUpDown = True, .Value = Date.Today.AddMinutes(23 * 60 + 59)}
    Friend BpChartGroupComboBox1 As New BPChartGroupComboBox
    Friend Label1, Label2, Label3, Label4, Label5 As New Label
    ''' <summary>
    ''' Fills the control; every input is placed inside it, starting 18 pixels lower to leave room
    ''' for the box's frame.
    ''' </summary>
    Private GroupBox1 As New GroupBox With {.Dock = DockStyle.Fill}

    Public Sub New()
        Controls.Add(GroupBox1)
        BGDataCondition.Place(GroupBox1, Label1, 8, 21, 88) : BGDataCondition.Place(GroupBox1, CB_DataRange, 98, 18, 150)
        BGDataCondition.Place(GroupBox1, DTP_BGFrom, 258, 18, 120) : BGDataCondition.Place(GroupBox1, Label4, 380, 21, 16)
        BGDataCondition.Place(GroupBox1, DTP_BGTo, 398, 18, 120)
        BGDataCondition.Place(GroupBox1, Label2, 8, 53, 88) : BGDataCondition.Place(GroupBox1, CB_TimeRange, 98, 50, 150)
        BGDataCondition.Place(GroupBox1, DateTimePicker1, 258, 50, 120) : BGDataCondition.Place(GroupBox1, Label5, 380, 53, 16)
        BGDataCondition.Place(GroupBox1, DateTimePicker2, 398, 50, 120)
        BGDataCondition.Place(GroupBox1, Label3, 8, 85, 88) : BGDataCondition.Place(GroupBox1, BpChartGroupComboBox1, 98, 82, 150)
        Label4.Text = "~" : Label5.Text = "~"
    End Sub

    Friend Sub addComboBoxData()
        Label1.Text = MainForm.rm.GetString("Date")
        Label2.Text = MainForm.rm.GetString("Time")
        Label3.Text = MainForm.rm.GetString("ChartGroup")
        DTP_BGFrom.CustomFormat = MainForm.sDateFormat
        DTP_BGTo.CustomFormat = MainForm.sDateFormat
        DateTimePicker1.CustomFormat = MainForm.sTimeFormat
        DateTimePicker2.CustomFormat = MainForm.sTimeFormat
        ' fillDateRange selects All, and the handler below then disables the date pickers.
        BGDataCondition.fillDateRange(CB_DataRange)
        ' Cleared first so that calling this again after a language change does not add the items
        ' twice.
        CB_TimeRange.Items.Clear()
        CB_TimeRange.Items.AddRange(New Object() {MainForm.rm.GetString("RAll"), MainForm.rm.GetString("UserDefine")})
        ' Index 0 is the whole day; selecting it raises the handler below, which disables both
        ' time pickers.
        CB_TimeRange.SelectedIndex = 0
        BpChartGroupComboBox1.addComboBoxData()
    End Sub

    Private Sub CB_DataRange_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CB_DataRange.SelectedIndexChanged
        BGDataCondition.showDateRange(CB_DataRange, DTP_BGFrom, DTP_BGTo)
    End Sub

    Private Sub CB_TimeRange_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CB_TimeRange.SelectedIndexChanged
        ' Only the user-defined entry at index 1 enables the two time pickers.
        DateTimePicker1.Enabled = (CB_TimeRange.SelectedIndex = 1)
        DateTimePicker2.Enabled = DateTimePicker1.Enabled
    End Sub
End Class
