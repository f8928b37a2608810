' Seeds readings for three meters once per database, then drives each print-report screen on a
' host form: it sets a date range and chart kind and runs the screen's private query handler.
' Query can return only because a timer, ticking inside the modal loops that handler opens, takes
' the report from the viewer, gathers the texts of any message box and closes both. The tests then
' check the report's parameters, chart image and reading rows, and call the counting and percent
' helpers directly.
Imports System.Reflection
Imports CrystalDecisions.CrystalReports.Engine

Public Class ReportTests
    Implements IClassFixture(Of TestDb)

    Public Sub New(db As TestDb)
        ' The fixture's database is shared by every test of the class while this constructor runs
        ' for each test, so seeding only into an empty table keeps the expected counts from
        ' doubling.
        If PublicFunction.findData_MResult("").Rows.Count > 0 Then Return
        Dim t As New DataTable
        For Each c In "UserNo MeterNo MDate MTime PParasType PParasSubType PValue1 PValue2 PValue3 PMeterSlotType PMeasuredStatus".Split(" "c) : t.Columns.Add(c) : Next
        ' UserNo is left out of each string; meter 1 holds glucose, meter 17 blood pressure
        ' triples, and meter 23 temperatures that the assertions read as tenths, e.g. 355 as 35.5.
        For Each r In {"1 2026/12/10 07:30 0 0 65 0 0 1 0", "1 2026/12/11 12:10 0 0 70 0 0 2 0", "1 2026/12/12 18:00 0 0 150 0 0 0 0",
                       "1 2026/12/13 09:00 0 0 20 0 0 0 1", "1 2026/12/14 08:00 0 0 130 0 0 1 0", "1 2026/12/15 21:00 0 0 90 0 0 4 0",
                       "1 2026/12/12 09:00 0 7 36 0 0 0 0", "1 2026/11/01 08:00 0 0 300 0 0 0 0",
                       "17 2026/12/10 08:00 1 0 150 95 100 0 0", "17 2026/12/12 08:00 1 0 120 80 60 0 0", "17 2026/12/14 08:00 1 0 85 55 55 0 0",
                       "23 2026/12/10 08:00 2 0 355 250 0 0 0", "23 2026/12/12 08:00 2 0 385 250 0 0 0", "23 2026/12/13 08:00 2 0 375 250 0 0 0",
                       "23 2026/12/14 08:00 2 0 350 250 0 0 0"}
            ' UserNo 1 is prefixed, so each reading belongs to the first user.
            Assert.True(New GetDBData().Insert2DB(t.Rows.Add(("1 " & r).Split(" "c))))
        Next
    End Sub

    ''' <summary>Shows the screen, sets a user-defined date range and chart kind, clicks the query button;
    ''' returns the report the viewer got and the text of any message box shown.</summary>
    Private Shared Function Query(s As UserControl, dFrom As Date, dTo As Date, kind As Integer, ByRef msg As String) As ReportDocument
        Dim host As New Form, rep As ReportDocument = Nothing, m As String = Nothing
        ' Showing the host creates the screen's handles and runs its load code before its controls
        ' are set.
        host.Controls.Add(s) : host.Show()
        ' Only the glucose screen keeps its condition control private, so reflection reads it.
        Dim c As Control = If(TypeOf s Is BGPrintReport, s.GetType.GetField("BgDataCondition1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(s),
                              If(TypeOf s Is BPPrintReport, CType(s, BPPrintReport).BpDataCondition1, CType(s, ThermoPrintReport).ThermoDataCondition1))
        Dim bg = TryCast(c, BGDataCondition), bp = TryCast(c, BPDataCondition)
        If bg IsNot Nothing Then
            bg.CB_Date_Range.SelectedValue = 100 : bg.DTP_BGFrom.Value = dFrom : bg.DTP_BGTo.Value = dTo : bg.ChartGroupComboBox1.ComboBox1.SelectedIndex = kind
        Else
            bp.CB_DataRange.SelectedValue = 100 : bp.DTP_BGFrom.Value = dFrom : bp.DTP_BGTo.Value = dTo : bp.BpChartGroupComboBox1.ComboBox1.SelectedIndex = kind
        End If
        ' The click handler opens its windows modally, and a Windows Forms timer ticks only while
        ' messages are pumped, here inside those modal loops, so this Tick is what lets the click
        ' return.
        Dim tm As New Timer With {.Interval = 50}
        AddHandler tm.Tick, Sub()
                                ' OpenForms is copied before any form is closed, because closing
                                ' changes the collection being walked.
                                For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                    If TypeOf f Is ReportViewForm Then
                                        ' If no viewer opens, as for a start date after the end,
                                        ' rep stays Nothing.
                                        rep = CType(f, ReportViewForm).CrystalReportViewer1.ReportSource : f.Close()
                                    ElseIf f.Modal Then
                                        ' Any other modal form counts as a message box: all its
                                        ' private string fields are joined with |, so
                                        ' Assert.Contains finds the text whichever field holds it;
                                        ' with no box, m stays Nothing.
                                        m &= String.Join("|", f.GetType.GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) x.GetValue(f)))
                                        f.Close()
                                    End If
                                Next
                            End Sub
        tm.Start()
        s.GetType.GetMethod("PB_OK_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(s, {Nothing, EventArgs.Empty})
        tm.Stop() : host.Dispose()
        msg = m
        Return rep
    End Function

    Private Shared Function P(rep As ReportDocument, name As String) As String
        Return Convert.ToString(rep.DataDefinition.ParameterFields(name).Value, Globalization.CultureInfo.InvariantCulture)
    End Function

    ' Glucose 65 (below), 70 and 130 (the bounds), 90, 150 (above) and a Lo reading in the range; ketone and an older reading outside it.
    <Theory, InlineData(0), InlineData(1), InlineData(2)>
    Public Sub GlucoseReportHoldsStatisticsChartAndReadingsOfTheRange(kind As Integer)
        Dim msg As String = Nothing
        Dim rep = Query(New BGPrintReport, #12/10/2026#, #12/15/2026#, kind, msg)
        Assert.Null(msg)
        ' With a 70 to 130 target, 65, 70, 90, 130 and 150 count and the Lo reading does not: mean
        ' 505 / 5 = 101, one above, three within as the bounds are inclusive, one below, and 3 / 5
        ' gives 60.00.
        Assert.Equal({"5", "101", "150", "65", "1", "3", "1", "60.00"}, {P(rep, "N1"), P(rep, "AVG1"), P(rep, "Max1"), P(rep, "Min1"), P(rep, "N2"), P(rep, "N3"), P(rep, "N4"), P(rep, "P3")})
        Assert.NotEmpty(CType(rep.DataSource.Tables("Images").Rows(0)("img"), Byte()))
        Dim rows = rep.DataSource.Tables("MPDataResult").Rows
        Assert.Equal(6, rows.Count)
        ' Rows run newest first; row 2 is the Lo reading, shown with the low text instead of a
        ' number.
        Assert.Equal({"2026/12/15", "90 mg/dL"}, {rows(0)("MR_Date"), rows(0)("MR_ParaValue")})
        Assert.Equal(MainForm.rm.GetString("Meter_display_low"), rows(2)("MR_ParaValue"))
    End Sub

    <Theory, InlineData(0), InlineData(1), InlineData(2)>
    Public Sub BloodPressureReportHoldsStatisticsChartAndReadingsOfTheRange(kind As Integer)
        Dim msg As String = Nothing
        Dim rep = Query(New BPPrintReport, #12/10/2026#, #12/14/2026#, kind, msg)
        Assert.Null(msg)
        ' Systolic 150, 120 and 85 average 355 / 3 = 118.33; the H_ counts match the third values
        ' 100, 60 and 55 against 60 to 100.
        Assert.Equal({"3", "118.33", "1", "1", "1", "0", "2", "1"},
                     {P(rep, "S_N1"), P(rep, "S_AVG1"), P(rep, "S_N2"), P(rep, "S_N3"), P(rep, "S_N4"), P(rep, "H_N2"), P(rep, "H_N3"), P(rep, "H_N4")})
        Assert.NotEmpty(CType(rep.DataSource.Tables("ImageBP").Rows(0)(0), Byte()))
        Dim rows = rep.DataSource.Tables("DataResultBP").Rows
        Assert.Equal({"3", "2026/12/14", "85 mmHg", "55 bpm"}, {rows.Count.ToString, rows(0)("M_Date"), rows(0)("M_Value1"), rows(0)("M_Value3")})
    End Sub

    <Theory, InlineData(0), InlineData(1), InlineData(2)>
    Public Sub TemperatureReportHoldsStatisticsChartAndReadingsOfTheRange(kind As Integer)
        Dim msg As String = Nothing
        Dim rep = Query(New ThermoPrintReport, #12/10/2026#, #12/14/2026#, kind, msg)
        Assert.Null(msg)
        ' The mean of 35.5, 38.5, 37.5 and 35.0 is 146.5 / 4 = 36.625, shown as 36.63.
        Assert.Equal({"4", "36.63", "38.5", "35", "1", "2", "1"}, {P(rep, "N1"), P(rep, "AVG1"), P(rep, "Max1"), P(rep, "Min1"), P(rep, "N2"), P(rep, "N3"), P(rep, "N4")})
        Assert.NotEmpty(CType(rep.DataSource.Tables("Images_IRT").Rows(0)(0), Byte()))
        Dim rows = rep.DataSource.Tables("IRTDataResult").Rows
        Assert.Equal({"4", "2026/12/14", "35", "2026/12/10"}, {rows.Count.ToString, rows(0)("MR_Date"), rows(0)("MR_Value1"), rows(3)("MR_Date")})
    End Sub

    <Theory, InlineData("BG", "N1", "P2"), InlineData("BP", "S_N1", "H_P2"), InlineData("Thermo", "N1", "P4")>
    Public Sub RangeWithoutReadingsGivesZeroCountsAndStartAfterEndIsRefused(screen As String, count As String, percent As String)
        ' A factory is used because Query disposes each screen it is given and this test queries
        ' twice.
        Dim make As Func(Of UserControl) = Function() If(screen = "BG", New BGPrintReport, If(screen = "BP", CType(New BPPrintReport, UserControl), New ThermoPrintReport))
        Dim msg As String = Nothing
        Dim rep = Query(make(), #1/1/2025#, #12/31/2025#, 0, msg)
        Assert.Null(msg)
        Assert.Equal({"0", "0.00"}, {P(rep, count), P(rep, percent)})
        Assert.Null(Query(make(), #12/15/2026#, #12/10/2026#, 0, msg))
        Assert.Contains(MainForm.rm.GetString("DateRangeWrong"), msg)
    End Sub

    ' Above is over UT, within includes both bounds, below is under LT; MP and IRT skip Lo/Hi readings.
    <Theory, InlineData("MP", 130, 70, "5 1 3 1"), InlineData("BP3", 100, 60, "3 0 2 1"), InlineData("IRT", 37.5, 35.5, "4 1 2 1")>
    Public Sub ReportValuesCountAboveWithinAndBelowTarget(kind As String, ut As Double, lt As Double, counts As String)
        Dim s(19) As String
        ' MP keeps sub type 0 glucose from the range start, dropping the sub type 7 reading and
        ' the older 300.
        Dim where = " where PParasType = " & If(kind = "MP", "0 and PParasSubType = 0 and MDate >= '2026/12/10'", If(kind = "BP3", "1", "2"))
        Dim dt = PublicFunction.findData_MResult(where)
        Select Case kind
            Case "MP" : PublicFunction.MPreportValue(dt, ut, lt, s(0), s(1), s(2), s(3), s(4), s(5), s(6), s(7), s(8), s(9), s(10), s(11), s(12), s(13), s(14), s(15), s(16), s(17), s(18), s(19))
            Case "BP3" : PublicFunction.BPreportValue(3, dt, ut, lt, s(0), s(1), s(2), s(3), s(4), s(5), s(6), s(7), s(8), s(9), s(10), s(11), s(12), s(13), s(14), s(15), s(16), s(17), s(18), s(19))
            Case Else : PublicFunction.IRTreportValue(dt, ut, lt, s(0), s(1), s(2), s(3), s(4), s(5), s(6), s(7), s(8), s(9), s(10), s(11), s(12), s(13), s(14), s(15), s(16), s(17), s(18), s(19))
        End Select
        ' Checked as total, above, within and below; for IRT, 385 read as 38.5 is above 37.5, 375
        ' and 355 are within, and 350 is below.
        Assert.Equal(counts, String.Join(" ", s(0), s(5), s(10), s(15)))
    End Sub

    <Theory, InlineData(0, 0, "0.00"), InlineData(8, 3, "37.50")>
    Public Sub PercentValueOfCountWithZeroReadingsIsZero(n1 As Integer, n2 As Integer, expected As String)
        ' The second count over the first as a percent with two decimals: 3 / 8 gives 37.50, and a
        ' zero total gives 0.00.
        Assert.Equal(expected, PublicFunction.PercentValue(n1, n2))
    End Sub
End Class
