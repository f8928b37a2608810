' Builds a printable body-temperature report for the current user from the filter choices on
' ThermoDataCondition1. A click on the OK picture button checks the date range and then calls
' getChart twice. The first call gives the chart image and the second fills the rows for the
' reading table. Both go into a two-table DataSet that feeds ThermoReport. The handler then adds
' the user's profile, target range, four groups of summary statistics from IRTreportValue and
' localized captions as report parameters, and shows the report in a modal ReportViewForm. The
' mouse handlers swap the button picture, and bIsShowMessageBox decides which picture a mouse-up
' restores.
Imports PCLinkMSChart
Imports Teldalor.Report
Public Class ThermoPrintReport
    ''' <summary>
    ''' Set True at the start of PB_OK_Click and read in PB_OK_MouseUp. WinForms raises Click before
    ''' MouseUp, so the flag is already set when the matching mouse-up arrives, and the button
    ''' returns to its plain picture after the report or message box closes.
    ''' </summary>
    Dim bIsShowMessageBox As Boolean
    Public ttByte As Byte()
    Private UserID As String

    ''' <summary>
    ''' Fills the combo boxes of ThermoDataCondition1 first, because getChart and PB_OK_Click read
    ''' their SelectedValue and SelectedIndex. Then it attaches the tooltip.
    ''' </summary>
    Private Sub ThermoPrintReport_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Call ThermoDataCondition1.addComboBoxData()
        Call setToolTip()
    End Sub
    Private Sub setToolTip()
        ' The tooltip text comes from the MainForm.rm resource manager, so it follows the current
        ' UI language like every other caption here.
        TT_ThermoPrintReport.SetToolTip(PB_OK, MainForm.rm.GetString("Button_Query"))
    End Sub

    ''' <summary>
    ''' Two results come back: the query rows through the ByRef findData, and the rendered chart as
    ''' bytes in the return value. old2new picks ascending (True) or descending (False) order by
    ''' MDate and MTime. Any exception shows its message and returns Nothing, and findData then
    ''' keeps whatever it held before.
    ''' </summary>
    Public Function getChart(ByRef findData As DataTable, ByVal old2new As Boolean) As Byte()
        Dim r2cc As New Record2CarolChart
        Dim rByteChart() As Byte = Nothing
        Try


            ' Only the calendar dates are taken here. Time-of-day bounds come separately from
            ' DateTimePicker1 and DateTimePicker2, so the date filter and the time filter can be
            ' set on their own.
            Dim queryStartTime As DateTime = ThermoDataCondition1.DTP_BGFrom.Value.Date
            Dim queryEndTime As DateTime = ThermoDataCondition1.DTP_BGTo.Value.Date
            '1.18
            Dim timeStart As DateTime = ThermoDataCondition1.DateTimePicker1.Value
            Dim timeEnd As DateTime = ThermoDataCondition1.DateTimePicker2.Value
            ' The base filter limits rows to the logged-in user's UserNo and to the thermometer
            ' parameter type. Later clauses are appended to this text with " and ".
            Dim selectStr As String = " where UserNo = " & dr_Now_UserProfile("UserNo").ToString & " and PParasType = " & PublicFunction.DB_PType.Thermo


            '查詢日期
            If CShort(ThermoDataCondition1.CB_DataRange.SelectedValue) <> PublicFunction.DateRange_Item.All_Data Then selectStr = selectStr & " and MDate >= '" & PublicFunction.DateTime2String_Date(queryStartTime) & "' and MDate <= '" & PublicFunction.DateTime2String_Date(queryEndTime) & "'"

            '查詢時段 1.18
            If ThermoDataCondition1.CB_TimeRange.SelectedIndex <> 0 Then selectStr = selectStr & " and MTime >= '" & PublicFunction.DateTime2String_Time(timeStart) & "' and MTime <= '" & PublicFunction.DateTime2String_Time(timeEnd) & "'"

            ' The date clause above is added only when the range is not All Data, and the time
            ' clause only when CB_TimeRange is past its first entry. Both compare MDate and MTime
            ' against text made by DateTime2String_Date and DateTime2String_Time. The MorningBF
            ' slot type is always excluded.
            selectStr = selectStr & " and PMeterSlotType" & " != " & PublicFunction.DB_MeterSlotType.MorningBF
            ' Order decides which row is earliest. With old2new True, row 0 is the oldest record.
            ' With False, row 0 is the newest.
            If old2new = True Then selectStr = selectStr & " Order by MDate Asc,MTime Asc" Else selectStr = selectStr & " Order by MDate Desc,MTime Desc"

            ' The query result is stored straight into the ByRef parameter, so the caller gets the
            ' rows even though the chart is returned separately.
            findData = findData_MResult(selectStr)

            ' With All Data the query has no date bounds, so the chart range is taken from the
            ' rows themselves. If three rows come back newest first (old2new False), the last row
            ' gives the start date and row 0 gives the end date. In ascending order the two swap.
            If CShort(ThermoDataCondition1.CB_DataRange.SelectedValue) = PublicFunction.DateRange_Item.All_Data Then
                If findData.Rows.Count > 0 Then
                    If old2new = True Then
                        queryStartTime = PublicFunction.string2DateTime_Date(findData.Rows(0)("Mdate").ToString)
                        queryEndTime = PublicFunction.string2DateTime_Date(findData.Rows(findData.Rows.Count - 1)("Mdate").ToString)

                    Else
                        queryStartTime = PublicFunction.string2DateTime_Date(findData.Rows(findData.Rows.Count - 1)("Mdate").ToString)
                        queryEndTime = PublicFunction.string2DateTime_Date(findData.Rows(0)("Mdate").ToString)

                    End If
                Else
                    ' An empty result still needs a span for the axis, so the range falls back to
                    ' one month before now up to now.
                    queryStartTime = Date.Now.AddMonths(-1)
                    queryEndTime = Date.Now
                End If
            End If
            '-------------------------------------
            Dim stRecords As stTOchart = r2cc.setSource2IRT(findData)
            ' The unit name is used both in the Y-axis title and as the label passed to ExeQuery.
            Dim showUnit As String = getUserSetting_Unit_Name(PublicFunction.DB_MPType.IRT)
            Dim paraName As String = MainForm.rm.GetString("Thermo")
            Dim fTargetUpper As Single = 0
            Dim fTargetLower As Single = 0
        
            ' Both target values start at 0 before getTarget is called for the IRT type. Whatever
            ' they hold afterwards becomes the target band on each chart kind.
            getTarget(fTargetUpper, fTargetLower, PublicFunction.DB_MPType.IRT)

            ' The chart kind is picked by comparing the selected index with the ParasGroup values.
            ' An index matching none of the three cases leaves rByteChart as Nothing, and that is
            ' returned.
            Select Case ThermoDataCondition1.BpChartGroupComboBox1.ComboBox1.SelectedIndex

                ' Only this case passes queryStartTime and queryEndTime to ExeQuery, so the All
                ' Data range worked out above affects only this chart kind.
                Case ParasGroup.Value_Time_Trend
                    '1.0版
                    Dim ltro_Chart As New LinearTrend(MainForm.sDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color)
                    ltro_Chart.Location = New System.Drawing.Point(3, 3)
                    ltro_Chart.Para1DataList = stRecords.retList
                    '2.0版
                    Dim Series_infoList As List(Of Series_infomation_Linear)
                    Series_infoList = getSeries_infomation_Linear(MainForm.rm.GetString("Thermo"), 0)
                    ltro_Chart.setSeries(Series_infoList)
                    ltro_Chart.Para1MaxRecordCountByDate = stRecords.i1DayMaxCount
                    '----
                    ltro_Chart.setHiLoName({MainForm.rm.GetString("Meter_display_low"), MainForm.rm.GetString("Meter_display_Hi")})
                    ltro_Chart.setAxisTitle(ThermoDataCondition1.BpChartGroupComboBox1.ComboBox1.Text, -2, 5, 0, 0, paraName & " (" & showUnit & ")", 0, 0, 0, 0)
                    ltro_Chart.setShowP1Para = paraName
                    ltro_Chart.setPara1TargetRange(fTargetUpper, fTargetLower, paraName & " " & MainForm.rm.GetString("TargetRange"))
                    ' My.Settings.SThermoUnit selects Celsius or Fahrenheit data. showUnit travels
                    ' with it so the label matches.
                    If My.Settings.SThermoUnit = UnitType.C Then
                        ltro_Chart.ExeQuery(LTParaEnum.IRT, queryStartTime, queryEndTime, MPUnitEnum.IRT_C, showUnit, True)
                    Else
                        ltro_Chart.ExeQuery(LTParaEnum.IRT, queryStartTime, queryEndTime, MPUnitEnum.IRT_F, showUnit, True)

                    End If
                    ltro_Chart.showChart()
                    ' The configured chart is drawn by showChart, and getImage then captures it as
                    ' the byte array returned to the caller.
                    rByteChart = ltro_Chart.getImage()
                ' This case plots every record by time of day (TimeStyle EveryRecord) with an
                ' average series labelled by the RAVG string. Its ExeQuery takes no date range,
                ' only the records already loaded.
                Case ParasGroup.Value_Daily_Special
                    '依時段顯示折線圖 1.11
                    Dim ltroTime_Chart As New LinearTrendByTime(MainForm.sDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color)
                    ltroTime_Chart.Location = New System.Drawing.Point(3, 3)
                    ltroTime_Chart.Para1DataList = stRecords.retList
                    '2.0版
                    Dim Series_infoList As List(Of Series_infomation_Time)
                    Series_infoList = getSeries_infomation_Time(MainForm.rm.GetString("Thermo"), 0)
                    ltroTime_Chart.setSeries(Series_infoList)
                    ltroTime_Chart.setHiLoName({MainForm.rm.GetString("Meter_display_low"), MainForm.rm.GetString("Meter_display_Hi")})
                    ltroTime_Chart.setAxisTitle(ThermoDataCondition1.BpChartGroupComboBox1.ComboBox1.Text, -2, 5, 0, 0, paraName & " (" & showUnit & ")", 0, 0, 0, 0)

                    ltroTime_Chart.setShowP1Para = paraName
                    ltroTime_Chart.TimeStyle = MPTimeTrendEnum.EveryRecord
                    ltroTime_Chart.setShowAverage = MainForm.rm.GetString("RAVG")
                    ltroTime_Chart.setPara1TargetRange(fTargetUpper, fTargetLower, paraName & " " & MainForm.rm.GetString("TargetRange"))
                    If My.Settings.SThermoUnit = UnitType.C Then
                        ltroTime_Chart.ExeQuery(LTParaEnum.IRT, MPUnitEnum.IRT_C, showUnit, True, True)
                    Else
                        ltroTime_Chart.ExeQuery(LTParaEnum.IRT, MPUnitEnum.IRT_F, showUnit, True, True)
                    End If
                    ltroTime_Chart.showChart()
                    rByteChart = ltroTime_Chart.getImage()
                ' The day list is built from WeekDay_2 through WeekDay_7 and then WeekDay_1. That
                ' order is handed to the chart through setWeekList, so changing it changes the
                ' order of the week axis.
                Case ParasGroup.Value_Weighted_Average
                    '================================================
                    Dim weekList As New List(Of String)
                    weekList.Add(MainForm.rm.GetString("WeekDay_2"))
                    weekList.Add(MainForm.rm.GetString("WeekDay_3"))
                    weekList.Add(MainForm.rm.GetString("WeekDay_4"))
                    weekList.Add(MainForm.rm.GetString("WeekDay_5"))
                    weekList.Add(MainForm.rm.GetString("WeekDay_6"))
                    weekList.Add(MainForm.rm.GetString("WeekDay_7"))
                    weekList.Add(MainForm.rm.GetString("WeekDay_1"))
                    Dim ltroWeek_Chart As New LinearTrendByWeek(MainForm.sDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color)
                    ltroWeek_Chart.setWeekList = weekList
                    ltroWeek_Chart.Location = New System.Drawing.Point(3, 3)
                    ltroWeek_Chart.Para1DataList = stRecords.retList
                    '2.0版
                    Dim Series_infoList As List(Of Series_infomation_Week)
                    Series_infoList = getSeries_infomation_Week(MainForm.rm.GetString("Thermo"), 0)
                    ltroWeek_Chart.setSeries(Series_infoList)
                    ltroWeek_Chart.setHiLoName({MainForm.rm.GetString("Meter_display_low"), MainForm.rm.GetString("Meter_display_Hi")})
                    ltroWeek_Chart.setAxisTitle(ThermoDataCondition1.BpChartGroupComboBox1.ComboBox1.Text, -2, 5, 0, 0, paraName & " (" & showUnit & ")", 0, 0, 0, 0)

                    ltroWeek_Chart.setShowP1Para = paraName
                    ltroWeek_Chart.setShowAverage = MainForm.rm.GetString("RAVG")
                    ltroWeek_Chart.setPara1TargetRange(fTargetUpper, fTargetLower, paraName & " " & MainForm.rm.GetString("TargetRange"))
                    If My.Settings.SThermoUnit = UnitType.C Then
                        ltroWeek_Chart.ExeQuery(LTParaEnum.IRT, MPUnitEnum.IRT_C, showUnit, True, True)
                    Else
                        ltroWeek_Chart.ExeQuery(LTParaEnum.IRT, MPUnitEnum.IRT_F, showUnit, True, True)
                    End If
                    ltroWeek_Chart.showChart()
                    rByteChart = ltroWeek_Chart.getImage()
            End Select
            ' Reached only when no exception occurred. It may still be Nothing when no case
            ' matched.
            getChart = rByteChart
        Catch ex As Exception
            ' The error message is shown to the user, and the caller receives Nothing in place of
            ' the image.
            MessageBox.Show(ex.Message)
            getChart = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Flow: validate the range, build the image table, reload rows newest-first, fill the reading
    ''' table, set every report parameter, then show the report modally and dispose it.
    ''' </summary>
    Private Sub PB_OK_Click(sender As System.Object, e As System.EventArgs) Handles PB_OK.Click
        bIsShowMessageBox = True
        Me.Focus()
        ' The range check runs only for bounded ranges. On failure it exits before the wait cursor
        ' is set, so the cursor never needs restoring on that path.
        If CShort(ThermoDataCondition1.CB_DataRange.SelectedValue) <> PublicFunction.DateRange_Item.All_Data Then
            If checkTimeRange(ThermoDataCondition1.DTP_BGFrom.Value.Date, ThermoDataCondition1.DTP_BGTo.Value.Date) = False Then
                '時間長度出問題
                MessageBox.Show(MainForm.rm.GetString("DateRangeWrong"), MainForm.APP_Title)
                Exit Sub
            End If
        End If
        Dim findData As DataTable = Nothing
        ThermoDataCondition1.Label3.Focus()
        Me.Cursor = Cursors.WaitCursor
        ' Tables are added in a fixed order and addressed below by index, Tables(0) for the chart
        ' image and Tables(1) for the readings, so the order of the Add calls must stay as it is.
        Dim dsReportData As New DataSet
        '============================================
        dsReportData.Tables.Add("Images_IRT") '體溫圖表
        '建欄位
        dsReportData.Tables(0).Columns.Add("img", Type.GetType("System.Byte[]"))
        Dim drImage As DataRow = dsReportData.Tables(0).NewRow
        ' The first call uses ascending order, and its chart bytes become the single row of the
        ' image table.
        drImage(0) = getChart(findData, True)
        dsReportData.Tables(0).Rows.Add(drImage)
        '============================================
        findData = Nothing
        ' The second call reloads the rows newest first for the reading table and the statistics.
        ' The chart it renders again is discarded, and only findData is kept.
        getChart(findData, False)
        dsReportData.Tables.Add("IRTDataResult") '體溫資料
        '建欄位
        dsReportData.Tables(1).Columns.Add("MR_Date", Type.GetType("System.String"))
        dsReportData.Tables(1).Columns.Add("MR_Time", Type.GetType("System.String"))
        dsReportData.Tables(1).Columns.Add("MR_Value1", Type.GetType("System.String"))
        dsReportData.Tables(1).Columns.Add("MR_Note", Type.GetType("System.String"))
        '-------------------建欄位
        Dim paraName As String = MainForm.rm.GetString("Thermo")

        ' If getChart failed before the query ran, findData is still Nothing and the reading table
        ' stays empty, though it still has its columns.
        If Not findData Is Nothing Then
            For Each findRow As DataRow In findData.Rows
                ' Rows of the MorningBF slot type are skipped here as well, matching the exclusion
                ' in the query text.
                If CShort(findRow("PMeterSlotType")) <> PublicFunction.DB_MeterSlotType.MorningBF Then

                    Dim resultDate As String = String.Empty
                    Dim resultTime As String = String.Empty
                    Dim resultValue1 As String = String.Empty
                    Dim resultNote As String = String.Empty
                    Dim drResultData As DataRow
                    resultDate = PublicFunction.DateFormat(findRow("MDate").ToString, MainForm.sDateFormat)
                    resultTime = TimeFormat(findRow("MTime").ToString, MainForm.sTimeFormat)
                    ' The value text depends on PMeasuredStatus. Normal readings are converted by
                    ' ThermoValueTransfer with the rounding getMeterRound gives for that meter and
                    ' parameter type. OverMin and OverMax show the localized low or high text. Any
                    ' other status leaves the value empty.
                    If CShort(findRow("PMeasuredStatus")) = PublicFunction.overrange_Status.Normal Then
                        resultValue1 = ThermoValueTransfer(CSng(findRow.Item("PValue1")), getMeterRound(findRow("MeterNo").ToString, CShort(findRow("PParasType").ToString))).ToString
                    ElseIf CShort(findRow("PMeasuredStatus")) = PublicFunction.overrange_Status.OverMin Then
                        resultValue1 = MainForm.rm.GetString("Meter_display_low")
                    ElseIf CShort(findRow("PMeasuredStatus")) = PublicFunction.overrange_Status.OverMax Then
                        resultValue1 = MainForm.rm.GetString("Meter_display_Hi")
                    End If
                    resultNote = findRow("Note").ToString
                    drResultData = dsReportData.Tables(1).NewRow
                    drResultData(0) = resultDate
                    drResultData(1) = resultTime
                    drResultData(2) = resultValue1
                    drResultData(3) = resultNote

                    ''=============================================
                    dsReportData.Tables(1).Rows.Add(drResultData)
                End If
            Next

        End If

        '------------------把資料放入DataTable
        '==============================================================================
        Dim reportD As New ThermoReport
        ' The data source is attached before the parameters are set.
        reportD.SetDataSource(dsReportData)
        '傳入參數
        reportD.SetParameterValue("ReportTitle", paraName & " " & MainForm.rm.GetString("Report")) '"體溫分析報表"
        reportD.SetParameterValue("UserID", dr_Now_UserProfile("UserID").ToString)    '受測者識別號
        reportD.SetParameterValue("UserName", dr_Now_UserProfile("UserName").ToString) '受測者姓名
        reportD.SetParameterValue("Birthday", PublicFunction.DateFormat(dr_Now_UserProfile("Birthday").ToString, MainForm.sDateFormat))    '受測者生日
        ' A Gender of "0" maps to the male caption. Every other value, including an empty one,
        ' maps to the female caption.
        If dr_Now_UserProfile("Gender").ToString = "0" Then
            reportD.SetParameterValue("Sex", MainForm.rm.GetString("Sex_M"))
        Else
            reportD.SetParameterValue("Sex", MainForm.rm.GetString("Sex_F"))
        End If
        'Height
        If My.Settings.SHeightUnit = UnitType.cm Then
            ' Metric height is shown with one decimal, so 170 becomes "170.0" followed by the cm
            ' unit. Otherwise the stored value goes through the feet and inch helpers, and each
            ' part is formatted with one decimal.
            reportD.SetParameterValue("Height", String.Format("{0:F1}", CType(dr_Now_UserProfile("Height"), Single)) & " " & MainForm.rm.GetString("HeightUnit_cm"))
        Else
            reportD.SetParameterValue("Height", _
                                      String.Format("{0:F1}", chFormValue_Height_Feet(CSng(dr_Now_UserProfile("Height")))) & " " & _
                                      MainForm.rm.GetString("UserProfile_feet") & " " & _
                                      String.Format("{0:F1}", chFormValue_Height_Inch(CSng(dr_Now_UserProfile("Height")))) & " " & _
                                      MainForm.rm.GetString("UserProfile_inch"))
        End If
        'Weight
        If My.Settings.SWeightUnit = UnitType.kg Then
            ' Weight follows the same pattern. Kilograms print the stored value directly, and
            ' pounds go through chFormValue_Weight first.
            reportD.SetParameterValue("Weight", String.Format("{0:F1}", CType(dr_Now_UserProfile("Weight"), Single)) & " " & MainForm.rm.GetString("WeightUnit_kg"))
        Else
            reportD.SetParameterValue("Weight", String.Format("{0:F1}", chFormValue_Weight(CSng(dr_Now_UserProfile("Weight")))) & " " & MainForm.rm.GetString("WeightUnit_pound"))
        End If

        ' The numeric copies feed IRTreportValue. The same getter is called again below to pass
        ' its string form as the report parameters.
        Dim utValue As Double = CDbl(getUserProfil_TargerRange(PublicFunction.DB_MPType.IRT, True))
        Dim ltValue As Double = CDbl(getUserProfil_TargerRange(PublicFunction.DB_MPType.IRT, False))
        reportD.SetParameterValue("UTraget", getUserProfil_TargerRange(PublicFunction.DB_MPType.IRT, True))
        reportD.SetParameterValue("LTraget", getUserProfil_TargerRange(PublicFunction.DB_MPType.IRT, False))

        reportD.SetParameterValue("BG_Unit", getUserSetting_Unit_Name(PublicFunction.DB_MPType.IRT))
        Dim showCount As Integer = 0
        '1.11版
        Dim n1 As String
        Dim n2 As String
        Dim n3 As String
        Dim n4 As String
        Dim Avg1 As String
        Dim Avg2 As String
        Dim Avg3 As String
        Dim Avg4 As String
        Dim Max1 As String
        Dim Max2 As String
        Dim Max3 As String
        Dim Max4 As String
        Dim Min1 As String
        Dim Min2 As String
        Dim Min3 As String
        Dim Min4 As String
        Dim SD1 As String
        Dim SD2 As String
        Dim SD3 As String
        Dim SD4 As String

        ' Fills four groups of count, average, maximum, minimum and standard deviation as strings.
        ' They are computed from the newest-first rows and the upper and lower target values.
        IRTreportValue(findData, utValue, ltValue, n1, Avg1, Max1, Min1, SD1, n2, Avg2, Max2, Min2, SD2, n3, Avg3, Max3, Min3, SD3, n4, Avg4, Max4, Min4, SD4)
        Dim allCount As Integer
        ' Group 1's count is the denominator for all four percentages, so P1 is that count against
        ' itself. With n1 = 20 and n2 = 5, P2 comes from PercentValue(20, 5).
        allCount = CInt(n1)
        showCount = CInt(n1)
        ' Every statistic string is parsed with the invariant culture, so IRTreportValue must
        ' produce '.' as the decimal separator. A non-numeric string would throw here, and this
        ' handler has no Try block.
        reportD.SetParameterValue("N1", Single.Parse(n1, Globalization.CultureInfo.InvariantCulture.NumberFormat))
        reportD.SetParameterValue("AVG1", Single.Parse(Avg1, Globalization.CultureInfo.InvariantCulture.NumberFormat))
        reportD.SetParameterValue("Max1", Single.Parse(Max1, Globalization.CultureInfo.InvariantCulture.NumberFormat))
        reportD.SetParameterValue("Min1", Single.Parse(Min1, Globalization.CultureInfo.InvariantCulture.NumberFormat))
        reportD.SetParameterValue("SD1", Single.Parse(SD1, Globalization.CultureInfo.InvariantCulture.NumberFormat))
        reportD.SetParameterValue("P1", PercentValue(allCount, showCount))

        ' The same parse-and-set sequence repeats for group 2, with showCount now taking its
        ' count.
        showCount = CInt(n2)
        reportD.SetParameterValue("N2", Single.Parse(n2, Globalization.CultureInfo.InvariantCulture.NumberFormat))
        reportD.SetParameterValue("AVG2", Single.Parse(Avg2, Globalization.CultureInfo.InvariantCulture.NumberFormat))
        reportD.SetParameterValue("Max2", Single.Parse(Max2, Globalization.CultureInfo.InvariantCulture.NumberFormat))
        reportD.SetParameterValue("Min2", Single.Parse(Min2, Globalization.CultureInfo.InvariantCulture.NumberFormat))
        reportD.SetParameterValue("SD2", Single.Parse(SD2, Globalization.CultureInfo.InvariantCulture.NumberFormat))
        reportD.SetParameterValue("P2", PercentValue(allCount, showCount))

        ' Group 3 is set the same way, sharing allCount as the denominator.
        showCount = CInt(n3)
        reportD.SetParameterValue("N3", Single.Parse(n3, Globalization.CultureInfo.InvariantCulture.NumberFormat))
        reportD.SetParameterValue("AVG3", Single.Parse(Avg3, Globalization.CultureInfo.InvariantCulture.NumberFormat))
        reportD.SetParameterValue("Max3", Single.Parse(Max3, Globalization.CultureInfo.InvariantCulture.NumberFormat))
        reportD.SetParameterValue("Min3", Single.Parse(Min3, Globalization.CultureInfo.InvariantCulture.NumberFormat))
        reportD.SetParameterValue("SD3", Single.Parse(SD3, Globalization.CultureInfo.InvariantCulture.NumberFormat))
        reportD.SetParameterValue("P3", PercentValue(allCount, showCount))

        ' Group 4 is set the same way, sharing allCount as the denominator.
        showCount = CInt(n4)
        reportD.SetParameterValue("N4", Single.Parse(n4, Globalization.CultureInfo.InvariantCulture.NumberFormat))
        reportD.SetParameterValue("AVG4", Single.Parse(Avg4, Globalization.CultureInfo.InvariantCulture.NumberFormat))
        reportD.SetParameterValue("Max4", Single.Parse(Max4, Globalization.CultureInfo.InvariantCulture.NumberFormat))
        reportD.SetParameterValue("Min4", Single.Parse(Min4, Globalization.CultureInfo.InvariantCulture.NumberFormat))
        reportD.SetParameterValue("SD4", Single.Parse(SD4, Globalization.CultureInfo.InvariantCulture.NumberFormat))
        reportD.SetParameterValue("P4", PercentValue(allCount, showCount))

        ' The caption parameters below come from the resource manager, so the report labels follow
        ' the UI language.
        reportD.SetParameterValue("TID", MainForm.rm.GetString("UserProfile_UserID"))  '"受測者"
        reportD.SetParameterValue("TName", MainForm.rm.GetString("UserName"))  '"受測者"
        reportD.SetParameterValue("TBirthday", MainForm.rm.GetString("UserProfile_Birthday"))  '"受測者"
        reportD.SetParameterValue("TSex", MainForm.rm.GetString("UserProfile_Sex"))  '"受測者"
        reportD.SetParameterValue("THeight", MainForm.rm.GetString("UserProfile_Height"))  '"受測者"
        reportD.SetParameterValue("TWeight", MainForm.rm.GetString("UserProfile_Weight"))  '"受測者"
        reportD.SetParameterValue("TTarget", paraName & " " & MainForm.rm.GetString("UserProfile_BG_Target"))  '"體溫目標區: "
        reportD.SetParameterValue("TRange", MainForm.rm.GetString("RRange")) '"日期範圍: "
        reportD.SetParameterValue("TNumber", MainForm.rm.GetString("RNumber")) '"次數"
        reportD.SetParameterValue("TPercent", MainForm.rm.GetString("RPercent")) '"百分比"
        reportD.SetParameterValue("TMax", MainForm.rm.GetString("RMax")) '"最大值"
        reportD.SetParameterValue("TMin", MainForm.rm.GetString("RMin")) '"最小值"
        reportD.SetParameterValue("TAverage", MainForm.rm.GetString("RAVG")) '"平均數"
        reportD.SetParameterValue("TSD", MainForm.rm.GetString("RSD")) '"標準差"
        reportD.SetParameterValue("TAll", MainForm.rm.GetString("RAll")) '"全部"
        reportD.SetParameterValue("TAboveTarget", MainForm.rm.GetString("RAbove"))
        reportD.SetParameterValue("TWithinTarget", MainForm.rm.GetString("RWithin"))
        reportD.SetParameterValue("TBelowTarget", MainForm.rm.GetString("RBelow"))
        '-------------------
        reportD.SetParameterValue("TDate", MainForm.rm.GetString("Date"))
        reportD.SetParameterValue("TTime", MainForm.rm.GetString("Time"))
        ' The value column heading includes the user's chosen temperature unit in parentheses.
        reportD.SetParameterValue("TValue", MainForm.rm.GetString("DownLoad_DataGridView_Value") & "(" & PublicFunction.getUserSetting_Unit_Name(PublicFunction.DB_MPType.IRT) & ")")
        reportD.SetParameterValue("TNote", MainForm.rm.GetString("Note"))
        '==============================================================================
        reportD.SetParameterValue("NowDate", PublicFunction.DateFormat(PublicFunction.DateTime2String_Date(DateTime.Now), MainForm.sDateFormat))
        reportD.SetParameterValue("NowTime", TimeFormat(PublicFunction.DateTime2String_Time(DateTime.Now), MainForm.sTimeFormat))

        ' The cursor is restored before the viewer opens, because ShowDialog blocks until the
        ' viewer is closed.
        Me.Cursor = Cursors.Default
        Dim o1_ReportViewForm As New ReportViewForm(reportD)
        o1_ReportViewForm.ShowDialog()
        ' The viewer is disposed before the report it was given, then focus returns to the button.
        o1_ReportViewForm.Dispose()
        reportD.Dispose()
        PB_OK.Focus()

    End Sub

    Private Sub PB_OK_MouseEnter(sender As Object, e As System.EventArgs) Handles PB_OK.MouseEnter
        ' Hover shows the highlighted picture.
        PB_OK.Image = My.Resources.Button_OK_Select
    End Sub

    Private Sub PB_OK_MouseDown(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles PB_OK.MouseDown
        ' Pressing shows the pressed picture until mouse-up or mouse-leave replaces it.
        PB_OK.Image = My.Resources.Button_OK_Enter
    End Sub

    Private Sub PB_OK_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PB_OK.MouseUp
        ' After a click, the flag is cleared and the plain picture is shown, because a dialog has
        ' just been shown. Without a click, the pointer is still over the button, so the hover
        ' picture returns.
        If bIsShowMessageBox Then
            bIsShowMessageBox = False
            PB_OK.Image = My.Resources.Button_OK
        Else
            PB_OK.Image = My.Resources.Button_OK_Select
        End If
    End Sub

    Private Sub PB_OK_MouseLeave(sender As System.Object, e As System.EventArgs) Handles PB_OK.MouseLeave
        ' Leaving always restores the plain picture, whatever state the flag is in.
        PB_OK.Image = My.Resources.Button_OK
    End Sub
End Class
