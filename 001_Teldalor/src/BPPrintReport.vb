' Builds a printable blood pressure report for the current user. The user picks a date range, a
' time range and a chart style in BpDataCondition1. Clicking OK calls getChart twice. The first
' call sorts oldest first and renders the chart image into the "ImageBP" table. The second call
' sorts newest first; its image is discarded and only its rows are kept and formatted into
' "DataResultBP". Those same rows go through PublicFunction.BPreportValue once each for systolic,
' diastolic and pulse to fill the summary parameters. The report is then shown in a modal
' ReportViewForm. The mouse handlers swap the OK button image and share bIsShowMessageBox with the
' click handler.
Imports PCLinkMSChart

Public Class BPPrintReport
    ''' <summary>
    ''' Set to True by the click handler and cleared by the next MouseUp, so that MouseUp shows the
    ''' plain image instead of the hover image.
    ''' </summary>
    Private bIsShowMessageBox As Boolean
    Private R2CC As New Record2CarolChart
    Private UserName As String = ""
    Public Sub New()
        InitializeComponent()
        ' Read once from the current profile row when the form is built. The click handler reads
        ' "UserName" from the profile again instead of using this field.
        UserName = PublicFunction.dr_Now_UserProfile("UserName").ToString
    End Sub
    ''' <summary>
    ''' Fills the condition combo boxes on load, before the user can press OK. getChart and the
    ''' click handler read SelectedValue and SelectedIndex from those boxes.
    ''' </summary>
    Private Sub BPPrintReport_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BpDataCondition1.addComboBoxData()
        Call setToolTip()
    End Sub
    Private Sub setToolTip()
        ' The tooltip text comes from the resource key "Button_Query", so it follows the UI
        ' language loaded in MainForm.
        Me.TT_BPPrintReport.SetToolTip(Me.PB_OK, MainForm.Default.rm.GetString("Button_Query"))
    End Sub

    ''' <summary>
    ''' Builds the query from the condition controls, renders the chosen chart style, and returns it
    ''' as image bytes. findData is passed ByRef and receives the query result, so the caller can
    ''' reuse the rows. An exception anywhere shows its message and returns Nothing. If it happens
    ''' before the query runs, findData keeps whatever the caller passed in.
    ''' </summary>
    Private Function getChart(ByRef findData As DataTable, ByVal old2new As Boolean) As Byte()
        ' A fresh converter for each call; it turns the queried rows into the series structure the
        ' chart controls consume.
        Dim b2cc As New Record2CarolChart
        Dim retByte As Byte() = Nothing
        Try
            ' Only the calendar part of the dates is kept (time set to midnight), because the date
            ' and time filters are applied as separate conditions.
            Dim startDate As Date = BpDataCondition1.DTP_BGFrom.Value.Date
            Dim endDate As Date = BpDataCondition1.DTP_BGTo.Value.Date
            ' The full picker values are kept here, but only their time part is used, through
            ' DateTime2String_Time.
            Dim curStartTime As Date = BpDataCondition1.DateTimePicker1.Value
            Dim curEndTime As Date = BpDataCondition1.DateTimePicker2.Value
            ' The filter text starts with " where" and is handed whole to findData_MResult. It
            ' always limits rows to the current user's UserNo and to PParasType 1.
            Dim strSQL As String = " where UserNo = " & PublicFunction.dr_Now_UserProfile("UserNo").ToString & _
                " and PParasType = 1"
            ' The date filter is added only when the range is not All. Both bounds are inclusive
            ' and compared as text, so they work only if DateTime2String_Date gives strings that
            ' sort in date order.
            If Convert.ToInt16(BpDataCondition1.CB_DataRange.SelectedValue) <> DateRange.All Then
                strSQL &= " and MDate >= '" & PublicFunction.DateTime2String_Date(startDate) & _
                                                            "' and MDate <= '" & PublicFunction.DateTime2String_Date(endDate) & "'"
            End If
            ' Index 0 of the time range box means no time filter. The two bounds are joined with
            ' "and", so a window that crosses midnight, such as 22:00 to 06:00, matches no rows.
            If BpDataCondition1.CB_TimeRange.SelectedIndex <> 0 Then
                strSQL &= " and MTime >= '" & PublicFunction.DateTime2String_Time(curStartTime) & _
                                                        "' and MTime <= '" & PublicFunction.DateTime2String_Time(curEndTime) & "'"
            End If
            'add sql condition for marker
            strSQL &= " and PMeterSlotType != 3"
            ' The chart call asks for ascending order. The list call asks for descending order so
            ' the printed detail table shows the newest reading first.
            If old2new Then
                strSQL &= " Order by MDate Asc,MTime Asc"
            Else
                strSQL &= " Order by MDate Desc,MTime Desc"
            End If
            ' Assigned before any rendering, so the caller gets the rows even if building the
            ' chart fails afterwards.
            findData = PublicFunction.findData_MResult(strSQL)

            ' With range All there are no picker bounds, so the axis span is taken from the rows.
            ' With dates D1 < D2 < D3 in ascending order, startDate is D1 and endDate is D3. In
            ' the descending call the two are swapped. Only the time trend branch uses them.
            If Convert.ToInt16(BpDataCondition1.CB_DataRange.SelectedValue) = DateRange.All Then
                If findData.Rows.Count > 0 Then
                    ' Mdate is turned to text and parsed again with Convert.ToDateTime, which
                    ' follows the current culture.
                    startDate = Convert.ToDateTime(findData.Rows(0).Item("Mdate").ToString)
                    endDate = Convert.ToDateTime(findData.Rows(findData.Rows.Count - 1).Item("Mdate").ToString)
                Else
                    ' With no rows at all, the trend chart still gets a one-month window ending
                    ' now.
                    startDate = Date.Now.AddMonths(-1)
                    endDate = Date.Now
                End If
            End If
            ' These start at 0 and are passed to getTarget with the systolic, diastolic and pulse
            ' types. The three high/low pairs become target bands on whichever chart is built.
            Dim TargetRange_H_BP As Single = 0 'high
            Dim TargetRange_L_BP As Single = 0
            Dim TargetRange_H_D As Single = 0 'high
            Dim TargetRange_L_D As Single = 0
            Dim TargetRange_H_HR As Single = 0 'high
            Dim TargetRange_L_HR As Single = 0

            PublicFunction.getTarget(TargetRange_H_BP, TargetRange_L_BP, PublicFunction.DB_MPType.BP_Sys)
            PublicFunction.getTarget(TargetRange_H_D, TargetRange_L_D, PublicFunction.DB_MPType.BP_Dia)
            PublicFunction.getTarget(TargetRange_H_HR, TargetRange_L_HR, PublicFunction.DB_MPType.BP_HR)

            ' setSource2BP converts the rows into stBPchart. retList feeds every chart style, and
            ' i1DayMaxCount is used only by the trend chart.
            Dim BPchartList As stBPchart = b2cc.setSource2BP(findData)
            ' The case is chosen by the style box's position. If the index matches no ParasGroup
            ' case, retByte stays Nothing and the function returns Nothing without a message.
            Select Case BpDataCondition1.BpChartGroupComboBox1.ComboBox1.SelectedIndex
                ' Trend over dates. This is the only style that receives startDate and endDate.
                Case ParasGroup.Value_Time_Trend 'chart
                    Dim PLT As New PressureLinearTrend(MainForm.sDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color)
                    PLT.Location = New System.Drawing.Point(3, 3)
                    PLT.BPDataList = BPchartList.retList
                    PLT.BPMaxRecordCountByDate = BPchartList.i1DayMaxCount
                    ' The legend labels are the systolic, diastolic and pulse names, the same
                    ' order in which the target ranges are passed below.
                    PLT.setLegends(MainForm.Default.rm.GetString("DataGridView_Sys"), MainForm.Default.rm.GetString("DataGridView_Dia"), MainForm.Default.rm.GetString("Pulse"))

                    PLT.setAxisTitle(MainForm.Default.rm.GetString("Date"), 0, 0, 0, 0, _
                                     MainForm.Default.rm.GetString("BP") & " (" & PublicFunction.getUnitString(My.Settings.SBPUnit) & ")", 0, 0, 0, 0, _
                                     MainForm.Default.rm.GetString("UserProfile_Heartrate") & " (" & MainForm.Default.rm.GetString("BPM") & ")", 0, 0, 0, 0)
                    ' The low value comes before the high value here, while the daily and weekly
                    ' setters below take high first.
                    PLT.setTargetRange(TargetRange_L_BP, TargetRange_H_BP, TargetRange_L_D, TargetRange_H_D, TargetRange_L_HR, TargetRange_H_HR, _
                                       MainForm.Default.rm.GetString("DataGridView_Sys") & " " & MainForm.Default.rm.GetString("TargetRange"), _
                                       MainForm.Default.rm.GetString("DataGridView_Dia") & " " & MainForm.Default.rm.GetString("TargetRange"), _
                                       MainForm.Default.rm.GetString("Pulse") & " " & MainForm.Default.rm.GetString("TargetRange"))
                    ' Any unit setting other than mmHg is drawn as kPa. The pulse axis is always
                    ' labelled with the "BPM" resource.
                    If My.Settings.SBPUnit = PublicFunction.UnitType.mmHg Then
                        PLT.ExeQuery(startDate, endDate, MPUnitEnum.mmHg_BPM, PublicFunction.getUnitString(My.Settings.SBPUnit), MainForm.Default.rm.GetString("BPM"), True)
                    Else
                        PLT.ExeQuery(startDate, endDate, MPUnitEnum.Kpa_BPM, PublicFunction.getUnitString(My.Settings.SBPUnit), MainForm.Default.rm.GetString("BPM"), True)
                    End If
                    ' Every branch follows the same order: configure, ExeQuery, showChart, then
                    ' getImage. The bytes returned are what the chart holds after showChart.
                    PLT.showChart()
                    retByte = PLT.getImage
                ' Groups readings by time of day, using the Day time style. The axis title is the
                ' style name currently shown in the combo box.
                Case ParasGroup.Value_Daily_Special 'time
                    Dim PLTByTime As New PressureLinearTrendByTime(MainForm.sDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color)
                    PLTByTime.Location = New System.Drawing.Point(3, 3)
                    PLTByTime.Para1DataList = BPchartList.retList
                    PLTByTime.setSlotName(New String() {MainForm.Default.rm.GetString("DataGridView_Sys"), MainForm.Default.rm.GetString("DataGridView_Dia"), MainForm.Default.rm.GetString("Pulse")})
                    ' The low label comes before the high label; the weekly branch passes them in
                    ' the same order.
                    PLTByTime.setHiLoName(New String() {MainForm.Default.rm.GetString("Meter_display_low"), MainForm.Default.rm.GetString("Meter_display_Hi")})
                    PLTByTime.setAxisTitle(BpDataCondition1.BpChartGroupComboBox1.ComboBox1.Text, 0, 0, 0, 0, _
                                     MainForm.Default.rm.GetString("BP") & " (" & PublicFunction.getUnitString(My.Settings.SBPUnit) & ")", 0, 0, 0, 0, _
                                     MainForm.Default.rm.GetString("UserProfile_Heartrate") & " (" & MainForm.Default.rm.GetString("BPM") & ")", 0, 0, 0, 0)
                    PLTByTime.TimeStyle = PCLinkMSChart.MPTimeTrendEnum.Day
                    PLTByTime.setShowAverage = MainForm.Default.rm.GetString("RAVG")
                    PLTByTime.setPara1TargetRange_Sys(TargetRange_H_BP, TargetRange_L_BP, MainForm.Default.rm.GetString("DataGridView_Sys") & " " & MainForm.Default.rm.GetString("TargetRange"))
                    PLTByTime.setPara1TargetRange_Dia(TargetRange_H_D, TargetRange_L_D, MainForm.Default.rm.GetString("DataGridView_Dia") & " " & MainForm.Default.rm.GetString("TargetRange"))
                    PLTByTime.setPara1TargetRange_HR(TargetRange_H_HR, TargetRange_L_HR, MainForm.Default.rm.GetString("Pulse") & " " & MainForm.Default.rm.GetString("TargetRange"))
                    If My.Settings.SBPUnit = PublicFunction.UnitType.mmHg Then
                        ' This differs from the weekly ExeQuery only in the fourth and seventh
                        ' flags, which are True here and False there.
                        PLTByTime.ExeQuery(MPUnitEnum.mmHg_BPM, PublicFunction.getUnitString(My.Settings.SBPUnit), True, True, MainForm.Default.rm.GetString("BPM"), True, True)
                    Else
                        PLTByTime.ExeQuery(MPUnitEnum.Kpa_BPM, PublicFunction.getUnitString(My.Settings.SBPUnit), True, True, MainForm.Default.rm.GetString("BPM"), True, True)
                    End If
                    PLTByTime.showChart()
                    retByte = PLTByTime.getImage
                ' Groups readings by weekday.
                Case ParasGroup.Value_Weighted_Average 'weekly
                    ' The day names are added as WeekDay_2 through WeekDay_7 and then WeekDay_1,
                    ' so WeekDay_1 is the last category. The list is handed to the chart before
                    ' the data.
                    Dim weekList As New List(Of String)
                    weekList.Add(MainForm.Default.rm.GetString("WeekDay_2"))
                    weekList.Add(MainForm.Default.rm.GetString("WeekDay_3"))
                    weekList.Add(MainForm.Default.rm.GetString("WeekDay_4"))
                    weekList.Add(MainForm.Default.rm.GetString("WeekDay_5"))
                    weekList.Add(MainForm.Default.rm.GetString("WeekDay_6"))
                    weekList.Add(MainForm.Default.rm.GetString("WeekDay_7"))
                    weekList.Add(MainForm.Default.rm.GetString("WeekDay_1"))
                    Dim PLTWT As New PressureLinearTrendByWeek(MainForm.sDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color)
                    PLTWT.setWeekList = weekList
                    PLTWT.Location = New System.Drawing.Point(3, 3)
                    PLTWT.Para1DataList = BPchartList.retList
                    PLTWT.setSlotName(New String() {MainForm.Default.rm.GetString("DataGridView_Sys"), MainForm.Default.rm.GetString("DataGridView_Dia"), MainForm.Default.rm.GetString("Pulse")})
                    PLTWT.setHiLoName(New String() {MainForm.Default.rm.GetString("Meter_display_low"), MainForm.Default.rm.GetString("Meter_display_Hi")})
                    PLTWT.setAxisTitle(BpDataCondition1.BpChartGroupComboBox1.ComboBox1.Text, 0, 0, 0, 0, _
                                    MainForm.Default.rm.GetString("BP") & " (" & PublicFunction.getUnitString(My.Settings.SBPUnit) & ")", 0, 0, 0, 0, _
                                    MainForm.Default.rm.GetString("UserProfile_Heartrate") & " (" & MainForm.Default.rm.GetString("BPM") & ")", 0, 0, 0, 0)
                    PLTWT.setShowAverage = MainForm.Default.rm.GetString("RAVG")
                    PLTWT.setPara1TargetRange_Sys(TargetRange_H_BP, TargetRange_L_BP, MainForm.Default.rm.GetString("DataGridView_Sys") & " " & MainForm.Default.rm.GetString("TargetRange"))
                    PLTWT.setPara1TargetRange_Dia(TargetRange_H_D, TargetRange_L_D, MainForm.Default.rm.GetString("DataGridView_Dia") & " " & MainForm.Default.rm.GetString("TargetRange"))
                    PLTWT.setPara1TargetRange_HR(TargetRange_H_HR, TargetRange_L_HR, MainForm.Default.rm.GetString("Pulse") & " " & MainForm.Default.rm.GetString("TargetRange"))
                    If My.Settings.SBPUnit = PublicFunction.UnitType.mmHg Then
                        PLTWT.ExeQuery(MPUnitEnum.mmHg_BPM, PublicFunction.getUnitString(My.Settings.SBPUnit), True, False, MainForm.Default.rm.GetString("BPM"), True, False)
                    Else
                        PLTWT.ExeQuery(MPUnitEnum.Kpa_BPM, PublicFunction.getUnitString(My.Settings.SBPUnit), True, False, MainForm.Default.rm.GetString("BPM"), True, False)
                    End If
                    PLTWT.showChart()
                    retByte = PLTWT.getImage
            End Select
            Return retByte
        Catch ex As Exception
            ' Any failure is reported only as its message, and the caller receives Nothing in
            ' place of the image bytes.
            MessageBox.Show(ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds and shows the whole report. The flag is set first so that the MouseUp after this
    ''' click restores the plain button image.
    ''' </summary>
    Private Sub PB_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PB_OK.Click
        bIsShowMessageBox = True
        Me.Focus()
        ' The pickers are checked only when a limited range is chosen. On failure the handler
        ' returns before the cursor or any data changes.
        If Convert.ToInt16(BpDataCondition1.CB_DataRange.SelectedValue) <> DateRange.All Then
            If Not PublicFunction.checkTimeRange(BpDataCondition1.DTP_BGFrom.Value.Date, BpDataCondition1.DTP_BGTo.Value.Date) Then
                MessageBox.Show(MainForm.Default.rm.GetString("DateRangeWrong"), MainForm.APP_Title)
                Exit Sub
            End If
        End If
        Dim resultTable As DataTable = Nothing
        ' Moves focus off the OK button onto a label while the report is built.
        BpDataCondition1.Label4.Focus()
        ' The wait cursor stays on until every report parameter has been set, just before the
        ' viewer opens.
        Me.Cursor = Cursors.WaitCursor
        '----chart----
        Dim dsReport As New DataSet
        ' The report reads the chart from this single-row table, whose one byte-array column holds
        ' the rendered image.
        dsReport.Tables.Add("ImageBP")
        dsReport.Tables(0).Columns.Add("image", System.Type.GetType("System.Byte[]"))
        Dim NewRow As DataRow = dsReport.Tables(0).NewRow
        ' The ascending call produces the chart. The rows it hands back are thrown away on the
        ' next line.
        NewRow(0) = getChart(resultTable, True)
        dsReport.Tables(0).Rows.Add(NewRow)
        '----result-----
        resultTable = Nothing
        ' The descending call is made only for its rows; the image it returns is ignored. If
        ' getChart fails before querying, resultTable stays Nothing and the detail loop is
        ' skipped.
        getChart(resultTable, False)
        ' Every column is a string, so dates, times and values are fully formatted, units
        ' included, before the report sees them.
        dsReport.Tables.Add("DataResultBP")
        dsReport.Tables(1).Columns.Add("M_Date", System.Type.GetType("System.String"))
        dsReport.Tables(1).Columns.Add("M_Time", System.Type.GetType("System.String"))
        dsReport.Tables(1).Columns.Add("M_Value1", System.Type.GetType("System.String"))
        dsReport.Tables(1).Columns.Add("M_Value2", System.Type.GetType("System.String"))
        dsReport.Tables(1).Columns.Add("M_Value3", System.Type.GetType("System.String"))
        dsReport.Tables(1).Columns.Add("M_Note", System.Type.GetType("System.String"))
        Dim DB_title As String = MainForm.Default.rm.GetString("BP")
        If Not resultTable Is Nothing Then
            For Each row As DataRow In resultTable.Rows
                ' Rows whose PMeterSlotType equals the empty slot value get no detail line. The
                ' query has already removed slot type 3.
                If Convert.ToInt16(row("PMeterSlotType")) <> PublicFunction.PMeterSlotType.empty Then
                    Dim DB_DateValue As String = String.Empty
                    Dim DB_TimeValue As String = String.Empty
                    Dim DB_Value1 As String = String.Empty
                    Dim DB_Value2 As String = String.Empty
                    Dim DB_Value3 As String = String.Empty
                    Dim DB_Note As String = String.Empty
                    DB_DateValue = PublicFunction.DateFormat(row("MDate").ToString, MainForm.sDateFormat)
                    DB_TimeValue = PublicFunction.TimeFormat(row("MTime").ToString, MainForm.sTimeFormat)
                    ' Systolic and diastolic go through BPValueTransfer. Its rounding comes from
                    ' getMeterRound for the row's meter and parameter type, and the current
                    ' pressure unit is appended.
                    DB_Value1 = PublicFunction.BPValueTransfer(Convert.ToSingle(row("PValue1")), PublicFunction.getMeterRound(row("MeterNo").ToString, CType(Convert.ToInt16(row("PParasType").ToString), PublicFunction.ParasType))) _
                                 & " " & PublicFunction.getUnitString(My.Settings.SBPUnit)
                    DB_Value2 = PublicFunction.BPValueTransfer(Convert.ToSingle(row("PValue2")), PublicFunction.getMeterRound(row("MeterNo").ToString, CType(Convert.ToInt16(row("PParasType").ToString), PublicFunction.ParasType))) _
                                  & " " & PublicFunction.getUnitString(My.Settings.SBPUnit)
                    ' Pulse is not converted or rounded. The Single is turned to text in the
                    ' current culture and "BPM" is appended.
                    DB_Value3 = Convert.ToSingle(row("PValue3")) & " " & MainForm.Default.rm.GetString("BPM")
                    DB_Note = row("Note").ToString
                    Dim newrow2 As DataRow = dsReport.Tables(1).NewRow
                    newrow2(0) = DB_DateValue
                    newrow2(1) = DB_TimeValue
                    newrow2(2) = DB_Value1
                    newrow2(3) = DB_Value2
                    newrow2(4) = DB_Value3
                    newrow2(5) = DB_Note
                    dsReport.Tables(1).Rows.Add(newrow2)
                End If
            Next
        End If
        ' The profile fields below come from dr_Now_UserProfile, the same row that supplied UserNo
        ' for the query.
        Dim BP_Crystal_Report As New Report.BPReport
        BP_Crystal_Report.SetDataSource(dsReport)
        BP_Crystal_Report.SetParameterValue("ReportTitle", DB_title & " " & MainForm.Default.rm.GetString("Report"))
        BP_Crystal_Report.SetParameterValue("UserID", PublicFunction.dr_Now_UserProfile("UserID").ToString)
        BP_Crystal_Report.SetParameterValue("UserName", PublicFunction.dr_Now_UserProfile("UserName").ToString)
        BP_Crystal_Report.SetParameterValue("Birthday", PublicFunction.DateFormat(PublicFunction.dr_Now_UserProfile("Birthday").ToString, MainForm.sDateFormat))
        ' Only a Gender of "0" gets the male label. Any other value, empty included, gets the
        ' female label.
        If PublicFunction.dr_Now_UserProfile("Gender").ToString = "0" Then
            BP_Crystal_Report.SetParameterValue("Sex", MainForm.Default.rm.GetString("Sex_M"))
        Else
            BP_Crystal_Report.SetParameterValue("Sex", MainForm.Default.rm.GetString("Sex_F"))
        End If
        ' Height is shown with one decimal, so a stored 170 becomes "170.0" plus the cm label.
        ' Otherwise it is split into feet and inches by the two chFormValue helpers, each shown
        ' with one decimal.
        If My.Settings.SHeightUnit = PublicFunction.UnitType.cm Then  'cm
            BP_Crystal_Report.SetParameterValue("Height", _
                String.Format("{0:F1}", Convert.ToSingle(PublicFunction.dr_Now_UserProfile("Height"))) & " " & MainForm.Default.rm.GetString("HeightUnit_cm"))
        Else  'feet
            BP_Crystal_Report.SetParameterValue("Height", _
                String.Format("{0:F1}", PublicFunction.chFormValue_Height_Feet(Convert.ToSingle(PublicFunction.dr_Now_UserProfile("Height")))) & " " & _
                MainForm.Default.rm.GetString("UserProfile_feet") & " " & _
                String.Format("{0:F1}", PublicFunction.chFormValue_Height_Inch(Convert.ToSingle(PublicFunction.dr_Now_UserProfile("Height")))) & " " & _
                MainForm.Default.rm.GetString("UserProfile_inch"))
        End If

        ' Weight follows the same pattern: kilograms are shown as stored with one decimal,
        ' otherwise the value goes through chFormValue_Weight.
        If My.Settings.SWeightUnit = PublicFunction.UnitType.kg Then  'kg
            BP_Crystal_Report.SetParameterValue("Weight", _
               String.Format("{0:F1}", Convert.ToSingle(PublicFunction.dr_Now_UserProfile("Weight"))) & " " & MainForm.Default.rm.GetString("WeightUnit_kg"))
        Else  'pound
            BP_Crystal_Report.SetParameterValue("Weight", _
                String.Format("{0:F1}", PublicFunction.chFormValue_Weight(Convert.ToSingle(PublicFunction.dr_Now_UserProfile("Weight")))) & " " & MainForm.Default.rm.GetString("WeightUnit_pound"))
        End If

        Dim TargetRange_H_BP As Single = 0 'high
        Dim TargetRange_L_BP As Single = 0
        Dim TargetRange_H_D As Single = 0 'high
        Dim TargetRange_L_D As Single = 0
        Dim TargetRange_H_HR As Single = 0 'high
        Dim TargetRange_L_HR As Single = 0

        ' The same three target pairs getChart used are read again here for the report header and
        ' the statistics.
        PublicFunction.getTarget(TargetRange_H_BP, TargetRange_L_BP, PublicFunction.DB_MPType.BP_Sys)
        PublicFunction.getTarget(TargetRange_H_D, TargetRange_L_D, PublicFunction.DB_MPType.BP_Dia)
        PublicFunction.getTarget(TargetRange_H_HR, TargetRange_L_HR, PublicFunction.DB_MPType.BP_HR)
        ' In mmHg the targets are cut toward zero and passed as Integer, so 139.7 becomes 139. In
        ' the other unit they are passed as one-decimal text, such as "18.7". The two branches
        ' pass different parameter types.
        If My.Settings.SBPUnit = PublicFunction.UnitType.mmHg Then
            BP_Crystal_Report.SetParameterValue("Sys_LTraget", CInt(Fix(TargetRange_L_BP)))
            BP_Crystal_Report.SetParameterValue("Sys_UTraget", CInt(Fix(TargetRange_H_BP)))
            BP_Crystal_Report.SetParameterValue("Dia_LTraget", CInt(Fix(TargetRange_L_D)))
            BP_Crystal_Report.SetParameterValue("Dia_UTraget", CInt(Fix(TargetRange_H_D)))
        Else
            BP_Crystal_Report.SetParameterValue("Sys_LTraget", String.Format("{0:F1}", TargetRange_L_BP))
            BP_Crystal_Report.SetParameterValue("Sys_UTraget", String.Format("{0:F1}", TargetRange_H_BP))
            BP_Crystal_Report.SetParameterValue("Dia_LTraget", String.Format("{0:F1}", TargetRange_L_D))
            BP_Crystal_Report.SetParameterValue("Dia_UTraget", String.Format("{0:F1}", TargetRange_H_D))
        End If

        ' Pulse targets are passed as Single whatever the pressure unit.
        BP_Crystal_Report.SetParameterValue("HR_LTraget", TargetRange_L_HR)
        BP_Crystal_Report.SetParameterValue("HR_UTraget", TargetRange_H_HR)

        BP_Crystal_Report.SetParameterValue("BP_Unit", PublicFunction.getUnitString(My.Settings.SBPUnit))
        BP_Crystal_Report.SetParameterValue("HR_Unit", MainForm.Default.rm.GetString("BPM"))
        ' BPreportValue fills these before they are read. Convert.ToInt32 and Single.Parse below
        ' throw if any of them is still empty or not numeric.
        Dim N1 As String = String.Empty
        Dim N2 As String = String.Empty
        Dim N3 As String = String.Empty
        Dim N4 As String = String.Empty
        Dim N1_AVG As String = String.Empty
        Dim N1_Max As String = String.Empty
        Dim N1_Min As String = String.Empty
        Dim N1_SD As String = String.Empty
        Dim N2_AVG As String = String.Empty
        Dim N2_Max As String = String.Empty
        Dim N2_Min As String = String.Empty
        Dim N2_SD As String = String.Empty
        Dim N3_AVG As String = String.Empty
        Dim N3_Max As String = String.Empty
        Dim N3_Min As String = String.Empty
        Dim N3_SD As String = String.Empty
        Dim N4_AVG As String = String.Empty
        Dim N4_Max As String = String.Empty
        Dim N4_Min As String = String.Empty
        Dim N4_SD As String = String.Empty

        ' Type 1 is paired with the systolic targets. N1 through N4 and their statistics are
        ' filled for the four rows of the systolic table.
        Call PublicFunction.BPreportValue(1, resultTable, TargetRange_H_BP, TargetRange_L_BP, _
                                    N1, N1_AVG, N1_Max, N1_Min, N1_SD, N2, N2_AVG, N2_Max, N2_Min, N2_SD, _
                                    N3, N3_AVG, N3_Max, N3_Min, N3_SD, N4, N4_AVG, N4_Max, N4_Min, N4_SD)
        ' N1 is the total for the percentages. With N1 = 20 and N2 = 5, S_P2 is PercentValue(20,
        ' 5), and S_P1 is always PercentValue(N1, N1).
        Dim iTotal As Integer = Convert.ToInt32(N1)
        Dim iGroupCount As Integer = Convert.ToInt32(N1)
        BP_Crystal_Report.SetParameterValue("S_N1", N1)
        ' The statistics are parsed with the invariant culture, so BPreportValue must format
        ' decimals with a period whatever the UI culture is.
        BP_Crystal_Report.SetParameterValue("S_AVG1", Single.Parse(N1_AVG, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("S_Max1", Single.Parse(N1_Max, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("S_Min1", Single.Parse(N1_Min, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("S_SD1", Single.Parse(N1_SD, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("S_P1", PublicFunction.PercentValue(iTotal, iGroupCount))

        iGroupCount = Convert.ToInt32(N2)
        BP_Crystal_Report.SetParameterValue("S_N2", N2)
        BP_Crystal_Report.SetParameterValue("S_AVG2", Single.Parse(N2_AVG, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("S_Max2", Single.Parse(N2_Max, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("S_Min2", Single.Parse(N2_Min, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("S_SD2", Single.Parse(N2_SD, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("S_P2", PublicFunction.PercentValue(iTotal, iGroupCount))

        iGroupCount = Convert.ToInt32(N3)
        BP_Crystal_Report.SetParameterValue("S_N3", N3)
        BP_Crystal_Report.SetParameterValue("S_AVG3", Single.Parse(N3_AVG, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("S_Max3", Single.Parse(N3_Max, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("S_Min3", Single.Parse(N3_Min, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("S_SD3", Single.Parse(N3_SD, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("S_P3", PublicFunction.PercentValue(iTotal, iGroupCount))

        iGroupCount = Convert.ToInt32(N4)
        BP_Crystal_Report.SetParameterValue("S_N4", N4)
        BP_Crystal_Report.SetParameterValue("S_AVG4", Single.Parse(N4_AVG, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("S_Max4", Single.Parse(N4_Max, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("S_Min4", Single.Parse(N4_Min, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("S_SD4", Single.Parse(N4_SD, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("S_P4", PublicFunction.PercentValue(iTotal, iGroupCount))
        '--------D_N1
        Call PublicFunction.BPreportValue(2, resultTable, TargetRange_H_D, TargetRange_L_D, _
                                                   N1, N1_AVG, N1_Max, N1_Min, N1_SD, N2, N2_AVG, N2_Max, N2_Min, N2_SD, _
                                                   N3, N3_AVG, N3_Max, N3_Min, N3_SD, N4, N4_AVG, N4_Max, N4_Min, N4_SD)
        ' Each BPreportValue call overwrites N1 through N4, so the total is taken again from the
        ' diastolic N1 before any percentage is computed.
        iTotal = Convert.ToInt32(N1)
        iGroupCount = Convert.ToInt32(N1)
        BP_Crystal_Report.SetParameterValue("D_N1", N1)
        BP_Crystal_Report.SetParameterValue("D_AVG1", Single.Parse(N1_AVG, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("D_Max1", Single.Parse(N1_Max, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("D_Min1", Single.Parse(N1_Min, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("D_SD1", Single.Parse(N1_SD, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("D_P1", PublicFunction.PercentValue(iTotal, iGroupCount))

        iGroupCount = Convert.ToInt32(N2)
        BP_Crystal_Report.SetParameterValue("D_N2", N2)
        BP_Crystal_Report.SetParameterValue("D_AVG2", Single.Parse(N2_AVG, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("D_Max2", Single.Parse(N2_Max, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("D_Min2", Single.Parse(N2_Min, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("D_SD2", Single.Parse(N2_SD, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("D_P2", PublicFunction.PercentValue(iTotal, iGroupCount))

        iGroupCount = Convert.ToInt32(N3)
        BP_Crystal_Report.SetParameterValue("D_N3", N3)
        BP_Crystal_Report.SetParameterValue("D_AVG3", Single.Parse(N3_AVG, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("D_Max3", Single.Parse(N3_Max, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("D_Min3", Single.Parse(N3_Min, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("D_SD3", Single.Parse(N3_SD, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("D_P3", PublicFunction.PercentValue(iTotal, iGroupCount))

        iGroupCount = Convert.ToInt32(N4)
        BP_Crystal_Report.SetParameterValue("D_N4", N4)
        BP_Crystal_Report.SetParameterValue("D_AVG4", Single.Parse(N4_AVG, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("D_Max4", Single.Parse(N4_Max, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("D_Min4", Single.Parse(N4_Min, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("D_SD4", Single.Parse(N4_SD, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("D_P4", PublicFunction.PercentValue(iTotal, iGroupCount))

        ' Type 3 is paired with the pulse targets and fills the H_ parameters the same way.
        Call PublicFunction.BPreportValue(3, resultTable, TargetRange_H_HR, TargetRange_L_HR, _
                           N1, N1_AVG, N1_Max, N1_Min, N1_SD, N2, N2_AVG, N2_Max, N2_Min, N2_SD, _
                           N3, N3_AVG, N3_Max, N3_Min, N3_SD, N4, N4_AVG, N4_Max, N4_Min, N4_SD)

        ' The pulse total is reset from this call's N1, as for the two tables above.
        iTotal = Convert.ToInt32(N1)
        iGroupCount = Convert.ToInt32(N1)
        BP_Crystal_Report.SetParameterValue("H_N1", N1)
        BP_Crystal_Report.SetParameterValue("H_AVG1", Single.Parse(N1_AVG, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("H_Max1", Single.Parse(N1_Max, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("H_Min1", Single.Parse(N1_Min, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("H_SD1", Single.Parse(N1_SD, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("H_P1", PublicFunction.PercentValue(iTotal, iGroupCount))

        iGroupCount = Convert.ToInt32(N2)
        BP_Crystal_Report.SetParameterValue("H_N2", N2)
        BP_Crystal_Report.SetParameterValue("H_AVG2", Single.Parse(N2_AVG, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("H_Max2", Single.Parse(N2_Max, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("H_Min2", Single.Parse(N2_Min, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("H_SD2", Single.Parse(N2_SD, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("H_P2", PublicFunction.PercentValue(iTotal, iGroupCount))

        iGroupCount = Convert.ToInt32(N3)
        BP_Crystal_Report.SetParameterValue("H_N3", N3)
        BP_Crystal_Report.SetParameterValue("H_AVG3", Single.Parse(N3_AVG, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("H_Max3", Single.Parse(N3_Max, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("H_Min3", Single.Parse(N3_Min, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("H_SD3", Single.Parse(N3_SD, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("H_P3", PublicFunction.PercentValue(iTotal, iGroupCount))

        iGroupCount = Convert.ToInt32(N4)
        BP_Crystal_Report.SetParameterValue("H_N4", N4)
        BP_Crystal_Report.SetParameterValue("H_AVG4", Single.Parse(N4_AVG, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("H_Max4", Single.Parse(N4_Max, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("H_Min4", Single.Parse(N4_Min, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("H_SD4", Single.Parse(N4_SD, System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
        BP_Crystal_Report.SetParameterValue("H_P4", PublicFunction.PercentValue(iTotal, iGroupCount))
        '-----------Title----------
        BP_Crystal_Report.SetParameterValue("TID", MainForm.Default.rm.GetString("UserProfile_UserID"))
        ' The report's static captions are all set from the resource manager, so the printed
        ' layout follows the UI language.
        BP_Crystal_Report.SetParameterValue("TName", MainForm.Default.rm.GetString("UserName"))
        BP_Crystal_Report.SetParameterValue("TBirthday", MainForm.Default.rm.GetString("UserProfile_Birthday"))
        BP_Crystal_Report.SetParameterValue("TSex", MainForm.Default.rm.GetString("UserProfile_Sex"))
        BP_Crystal_Report.SetParameterValue("THeight", MainForm.Default.rm.GetString("UserProfile_Height"))
        BP_Crystal_Report.SetParameterValue("TWeight", MainForm.Default.rm.GetString("UserProfile_Weight"))
        BP_Crystal_Report.SetParameterValue("TSysTarget", MainForm.Default.rm.GetString("DataGridView_Sys") & " " & MainForm.Default.rm.GetString("UserProfile_BG_Target"))
        BP_Crystal_Report.SetParameterValue("TDiaTarget", MainForm.Default.rm.GetString("DataGridView_Dia") & " " & MainForm.Default.rm.GetString("UserProfile_BG_Target"))
        BP_Crystal_Report.SetParameterValue("THRTarget", MainForm.Default.rm.GetString("UserProfile_Heartrate") & " " & MainForm.Default.rm.GetString("UserProfile_BG_Target"))
        BP_Crystal_Report.SetParameterValue("TRange", MainForm.Default.rm.GetString("RRange"))
        BP_Crystal_Report.SetParameterValue("TNumber", MainForm.Default.rm.GetString("RNumber"))
        BP_Crystal_Report.SetParameterValue("TPercent", MainForm.Default.rm.GetString("RPercent"))
        BP_Crystal_Report.SetParameterValue("TMax", MainForm.Default.rm.GetString("RMax"))
        BP_Crystal_Report.SetParameterValue("TMin", MainForm.Default.rm.GetString("RMin"))
        BP_Crystal_Report.SetParameterValue("TAverage", MainForm.Default.rm.GetString("RAVG"))
        BP_Crystal_Report.SetParameterValue("TSD", MainForm.Default.rm.GetString("RSD"))
        BP_Crystal_Report.SetParameterValue("TAll", MainForm.Default.rm.GetString("RAll"))
        BP_Crystal_Report.SetParameterValue("TAbove", MainForm.Default.rm.GetString("RAbove"))
        BP_Crystal_Report.SetParameterValue("TWithin", MainForm.Default.rm.GetString("RWithin"))
        BP_Crystal_Report.SetParameterValue("TBelow", MainForm.Default.rm.GetString("RBelow"))
        BP_Crystal_Report.SetParameterValue("TDate", MainForm.Default.rm.GetString("Date"))
        BP_Crystal_Report.SetParameterValue("TTime", MainForm.Default.rm.GetString("Time"))
        BP_Crystal_Report.SetParameterValue("TSys", MainForm.Default.rm.GetString("DataGridView_Sys"))
        BP_Crystal_Report.SetParameterValue("TDia", MainForm.Default.rm.GetString("DataGridView_Dia"))
        BP_Crystal_Report.SetParameterValue("TPulse", MainForm.Default.rm.GetString("Pulse"))
        BP_Crystal_Report.SetParameterValue("TNote", MainForm.Default.rm.GetString("Note"))
        ' The print date goes through DateTime2String_Date and then DateFormat, the same path used
        ' for each detail row's date.
        BP_Crystal_Report.SetParameterValue("NowDate", PublicFunction.DateFormat(PublicFunction.DateTime2String_Date(Date.Now), MainForm.sDateFormat))
        BP_Crystal_Report.SetParameterValue("NowTime", PublicFunction.TimeFormat(PublicFunction.DateTime2String_Time(Date.Now), MainForm.sTimeFormat))
        ' The cursor is restored before the modal viewer opens. Otherwise the wait cursor would
        ' stay for as long as the viewer is open.
        Me.Cursor = Cursors.Default

        ' ShowDialog blocks until the viewer closes. The viewer is disposed first and the report
        ' object after it, so the report outlives the form that displays it.
        Dim ReportView As New ReportViewForm(BP_Crystal_Report)
        ReportView.ShowDialog()
        ReportView.Dispose()
        BP_Crystal_Report.Dispose()
        ' Focus goes back to the OK button after the viewer closes.
        Me.PB_OK.Focus()
    End Sub

    Private Sub PB_OK_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PB_OK.MouseEnter
        ' Hover image while the pointer is over the button.
        Me.PB_OK.Image = My.Resources.Button_OK_Select
    End Sub

    Private Sub PB_OK_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_OK.MouseDown
        ' Pressed image while a mouse button is held down.
        Me.PB_OK.Image = My.Resources.Button_OK_Enter
    End Sub

    ''' <summary>
    ''' The flag is consumed once. The MouseUp that ends a click shows the plain image and clears
    ''' the flag, and later MouseUps fall back to the hover image.
    ''' </summary>
    Private Sub PB_OK_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_OK.MouseUp
        If bIsShowMessageBox Then
            bIsShowMessageBox = False
            Me.PB_OK.Image = My.Resources.Button_OK
        Else
            Me.PB_OK.Image = My.Resources.Button_OK_Select
        End If
    End Sub

    Private Sub PB_OK_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PB_OK.MouseLeave
        ' Leaving the button always restores the plain image, whatever the flag holds.
        Me.PB_OK.Image = My.Resources.Button_OK
    End Sub

End Class
