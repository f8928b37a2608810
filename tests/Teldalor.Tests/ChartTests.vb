' Checks the chart screens and the conversion behind them against the shared TestDb. The theory
' draws each of the three scatter screens for one week, before and after adding two readings, and
' compares the PNG pictures. The fact reads rows back through findData_MResult and checks what
' Record2CarolChart makes of them. Rows added by one case stay in the database, so each theory
' case uses its own week and the fact uses 2021.
Imports System.Reflection

Public Class ChartTests
    Implements IClassFixture(Of TestDb)

    Public Sub New(db As TestDb)
    End Sub

    Private Shared Sub Add(day As String, time As String, type As Integer, v1 As Integer, Optional v2 As Integer = 0, Optional v3 As Integer = 0, Optional status As Integer = 0)
        ' " where 0" matches no row, so the result is an empty table with the reading columns to
        ' build a new row from.
        Dim r As DataRow = PublicFunction.findData_MResult(" where 0").NewRow
        r("UserNo") = 1 : r("MeterNo") = 1 : r("MDate") = day : r("MTime") = time : r("PParasType") = type
        r("PValue1") = v1 : r("PValue2") = v2 : r("PValue3") = v3 : r("PMeasuredStatus") = status
        Assert.True(New GetDBData().Insert2DB(r))
    End Sub

    ' Query button pressed; the picture of the chart the screen then shows.
    Private Shared Function Draw(s As Control, ok As PictureBox) As Byte()
        ' OnClick is protected and a PictureBox has no PerformClick, so the button's click is
        ' raised through reflection.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ok, {EventArgs.Empty})
        ' The screen must hold exactly one Panel; its first child is the chart, called late-bound
        ' for its picture as PNG bytes.
        Dim chart As Object = s.Controls.OfType(Of Panel).Single.Controls(0)
        Return chart.getImage()
    End Function

    Private Shared Function Colours(png As Byte()) As Integer
        Using bmp As New Drawing.Bitmap(New IO.MemoryStream(png))
            ' Samples every second pixel in each direction, so a 700 by 400 image gives 350 × 200
            ' = 70,000 samples, and counts their distinct colours.
            Return (From x In Enumerable.Range(0, bmp.Width \ 2) From y In Enumerable.Range(0, bmp.Height \ 2) Select bmp.GetPixel(x * 2, y * 2)).Distinct.Count
        End Using
    End Function

    <Theory>
    <InlineData(0, 0)> <InlineData(0, 1)> <InlineData(0, 2)>
    <InlineData(1, 0)> <InlineData(1, 1)> <InlineData(1, 2)>
    <InlineData(2, 0)> <InlineData(2, 1)> <InlineData(2, 2)>
    Public Sub ChartOfARangeIsEmptyWithoutReadingsAndDrawsThem(type As Integer, kind As Integer)
        Dim s As Control, ok As PictureBox, range, kinds As ComboBox, dFrom, dTo As DateTimePicker
        If type = 0 Then
            Dim g As New BGChartScatter
            s = g : ok = g.PB_OK
            With g.BgDataCondition1
                range = .CB_Date_Range : dFrom = .DTP_BGFrom : dTo = .DTP_BGTo : kinds = .ChartGroupComboBox1.ComboBox1
            End With
        Else
            Dim c As BPDataCondition
            If type = 1 Then
                Dim b As New BPChartScatter : s = b : ok = b.PB_OK : c = b.BpDataCondition1
            Else
                Dim t As New ThermoChartScatter : s = t : ok = t.PB_OK : c = t.ThermoDataCondition1
            End If
            range = c.CB_DataRange : dFrom = c.DTP_BGFrom : dTo = c.DTP_BGTo : kinds = c.BpChartGroupComboBox1.ComboBox1
        End If
        Using f As New Form
            f.Controls.Add(s)
            f.Show()
            range.SelectedValue = 100
            ' The month type * 3 + kind + 1 gives each of the nine cases its own week, so readings
            ' added by earlier cases cannot fill the first drawing. For example, type 2 with kind
            ' 1 gives 1 to 7 July 2020.
            dFrom.Value = New Date(2020, type * 3 + kind + 1, 1)
            dTo.Value = dFrom.Value.AddDays(6)
            kinds.SelectedIndex = kind
            Dim empty = Draw(s, ok)
            ' The third day of the week, in the yyyy/MM/dd form the rows store; the escaped
            ' slashes stay slashes whatever the culture's date separator.
            Dim day = dFrom.Value.AddDays(2).ToString("yyyy\/MM\/dd")
            Add(day, "08:10", type, If(type = 2, 372, 130), 85, 70)
            Add(day, "19:40", type, If(type = 2, 365, 160), 95, 80)
            Dim full = Draw(s, ok)
            Assert.NotEqual(empty, full)
            Assert.True(Colours(full) > 10)
        End Using
    End Sub

    <Fact>
    Public Sub ReadingsBecomeChartPointsInTheChartsFormats()
        Add("2021/05/04", "08:05", 0, 100)
        ' Status 2 is a Hi reading, which setSource2MP drops. Of the four glucose rows, three
        ' become points, and 2021/05/04 keeps two of them: the i1DayMaxCount checked below.
        Add("2021/05/04", "12:30", 0, 600, status:=2)
        Add("2021/05/04", "19:00", 0, 180)
        Add("2021/05/06", "07:00", 0, 90)
        Add("2021/05/04", "07:00", 1, 120, 75, 66)
        Add("2021/05/04", "21:15", 2, 368)
        ' The shared format is changed so the conversion is visible, and it is restored in Finally
        ' because other tests expect yyyy/MM/dd.
        MainForm.sDateFormat = "dd/MM/yyyy"
        Try
            Dim r As New Record2CarolChart
            Dim mp = r.setSource2MP(PublicFunction.findData_MResult(" where PParasType = 0 and MDate like '2021/%' Order by MDate, MTime"))
            Assert.Equal({"04/05/2021 08:05 100", "04/05/2021 19:00 180", "06/05/2021 07:00 90"}, mp.retList.Select(Function(d) d.mDate & " " & d.mTime & " " & d.PValue))
            Assert.Equal(2, mp.i1DayMaxCount)
            Dim bp = r.setSource2BP(PublicFunction.findData_MResult(" where PParasType = 1 and MDate like '2021/%'")).retList.Single
            Assert.Equal("04/05/2021 120/75/66", bp.mDate & " " & bp.SysValue & "/" & bp.DiaValue & "/" & bp.HRValue)
            Assert.Equal(36.8, r.setSource2IRT(PublicFunction.findData_MResult(" where PParasType = 2 and MDate like '2021/%'")).retList.Single.PValue, 3)
        Finally
            MainForm.sDateFormat = "yyyy/MM/dd"
        End Try
    End Sub
End Class
