''' <summary>
''' Query conditions of the glucose-type screens: date range, test type, meal slot and, on the
''' chart screens, the chart kind. A SelectedValue of 99 means "all".
''' </summary>
Public Class BGDataCondition
    Inherits System.Windows.Forms.UserControl

    Public Enum DataConditionType
        DataList
        Chart
    End Enum

    Friend WithEvents CB_Date_Range As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents cb_MP_Type As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Friend DTP_BGFrom As New DateTimePicker With {.Format = DateTimePickerFormat.Custom}
    Friend DTP_BGTo As New DateTimePicker With {.Format = DateTimePickerFormat.Custom}
    Friend SlotComboBox1 As New SlotComboBox
    Friend ChartGroupComboBox1 As New ChartGroupComboBox
    Friend Label1, Label2, Label3, Label4, Label5 As New Label
    Private m_ConditionType As DataConditionType
    ''' <summary>
    ''' showDateRange indexes this array by the selected DateRange value, so position k must hold
    ''' the months for the preset whose value is k; a preset of value 3, for example, moves From to
    ''' today minus RangeMonths(3) = 6 months.
    ''' </summary>
    Private Shared ReadOnly RangeMonths() As Integer = {0, 1, 2, 6, 12}

    Public Sub New()
        ' Every control is 23 pixels high (see Place), with rows at y 4, 36 and 68, that is 32
        ' pixels apart; the labels sit 3 pixels lower so they line up with the text of the boxes.
        Place(Me, Label1, 0, 7, 88) : Place(Me, CB_Date_Range, 90, 4, 150)
        Place(Me, DTP_BGFrom, 250, 4, 120) : Place(Me, Label5, 372, 7, 16) : Place(Me, DTP_BGTo, 390, 4, 120)
        Place(Me, Label2, 0, 39, 88) : Place(Me, cb_MP_Type, 90, 36, 150)
        Place(Me, Label3, 250, 39, 88) : Place(Me, SlotComboBox1, 340, 36, 170)
        Place(Me, Label4, 0, 71, 88) : Place(Me, ChartGroupComboBox1, 90, 68, 150)
        Label5.Text = "~"
        ' Runs the setter, so a new control starts with the chart row hidden.
        ConditionType = DataConditionType.DataList
    End Sub

    ''' <summary>
    ''' Shared so that BPDataCondition can lay out its controls the same way; it fixes the height at
    ''' 23 and adds the control to parent.
    ''' </summary>
    Friend Shared Sub Place(parent As Control, c As Control, x As Integer, y As Integer, w As Integer)
        c.SetBounds(x, y, w, 23)
        parent.Controls.Add(c)
    End Sub

    ''' <summary>DataList offers "all" test types and no chart kind; Chart the reverse.</summary>
    Public Property ConditionType As DataConditionType
        Get
            Return m_ConditionType
        End Get
        Set(value As DataConditionType)
            ' Only visibility changes here; whether test types include "all" is decided in
            ' addComboBoxData, so set ConditionType before calling it.
            m_ConditionType = value
            Label4.Visible = (value = DataConditionType.Chart)
            ChartGroupComboBox1.Visible = Label4.Visible
        End Set
    End Property

    ''' <summary>Fills the lists in the current language; all dates, slots and (DataList) test types.</summary>
    Friend Sub addComboBoxData()
        Label1.Text = MainForm.rm.GetString("Date")
        Label2.Text = MainForm.rm.GetString("Parameter_Type")
        Label3.Text = MainForm.rm.GetString("AcPcGen")
        Label4.Text = MainForm.rm.GetString("ChartGroup")
        DTP_BGFrom.CustomFormat = MainForm.sDateFormat
        DTP_BGTo.CustomFormat = MainForm.sDateFormat
        fillDateRange(CB_Date_Range)
        ' In DataList mode an extra row with Value 99 is inserted at position 0 so "all" heads the
        ' list; Chart mode shows only the real test types.
        Dim dt As DataTable = getSoftwareSetting("MPShow")
        If ConditionType = DataConditionType.DataList Then
            Dim dr As DataRow = dt.NewRow
            dr("Display") = MainForm.rm.GetString("RAll")
            dr("Value") = 99
            dt.Rows.InsertAt(dr, 0)
        End If
        cb_MP_Type.DisplayMember = "Display"
        cb_MP_Type.ValueMember = "Value"
        cb_MP_Type.DataSource = dt
        SlotComboBox1.addComboBoxData()
        ChartGroupComboBox1.addComboBoxData()
    End Sub

    ''' <summary>The DateRange items in enum order (value 99 all, 100 user-defined); "all" is selected.</summary>
    Friend Shared Sub fillDateRange(cb As ComboBox)
        Dim dt As New DataTable
        dt.Columns.Add("Display", GetType(String))
        dt.Columns.Add("Value", GetType(Integer))
        ' Enum.GetValues returns the values in ascending order, so the presets come first and 99
        ' (all) and 100 (user-defined) come last.
        For Each i As Integer In [Enum].GetValues(GetType(DateRange))
            dt.Rows.Add(DateRange2Lang(i), i)
        Next
        cb.DisplayMember = "Display"
        cb.ValueMember = "Value"
        cb.DataSource = dt
        ' Selecting All raises SelectedIndexChanged, so for CB_Date_Range the handler disables
        ' both pickers at once.
        cb.SelectedValue = CInt(DateRange.All)
    End Sub

    ''' <summary>A preset moves the pickers to the range ending today; only user-defined lets them be edited.</summary>
    Friend Shared Sub showDateRange(cb As ComboBox, dFrom As DateTimePicker, dTo As DateTimePicker)
        ' Nothing is selected while the data source is being bound, so SelectedValue is not read
        ' then.
        If cb.SelectedIndex < 0 Then Exit Sub
        Dim v As Integer = CInt(cb.SelectedValue)
        ' Only the presets move the pickers; All and Userdefine leave their values as they were.
        If v >= DateRange.Month_1 AndAlso v <= DateRange.year Then
            dTo.Value = Date.Today
            dFrom.Value = Date.Today.AddMonths(-RangeMonths(v))
        End If
        ' The pickers can be edited only for Userdefine; for All they are disabled but keep their
        ' last values.
        dFrom.Enabled = (v = DateRange.Userdefine)
        dTo.Enabled = dFrom.Enabled
    End Sub

    Private Sub CB_Date_Range_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CB_Date_Range.SelectedIndexChanged
        showDateRange(CB_Date_Range, DTP_BGFrom, DTP_BGTo)
    End Sub
End Class
