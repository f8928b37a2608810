' Draws a chart of the current user's thermo measurements from the condition controls in
' ThermoDataCondition1. The form's load handler and the OK button's click handler both run
' ApplyChart. ApplyChart checks the date range and builds a filter for findData_MResult. It turns
' the rows into a record list through R2CC. Then it replaces whatever is in panel1 with one of
' three chart controls, chosen by the chart-group combo box. The OK button handlers only swap the
' button image to match the mouse state.
Imports PCLinkMSChart
Partial Class ThermoChartScatter

    ''' <summary>
    ''' Turns the DataTable returned by findData_MResult into the record list and the per-day
    ''' maximum count that every chart branch uses.
    ''' </summary>
    Private R2CC As New Record2CarolChart
    Private UserName As String = ""
    Public Sub New()

        InitializeComponent()
        ' The current profile row must already be filled before the form is built, because
        ' UserName is read from it here.
        UserName = dr_Now_UserProfile("UserName").ToString()
    End Sub

    Private Sub ThermoChartScatter_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The combo boxes are filled first because ApplyChart reads their selected values and
        ' indices straight away.
        ThermoDataCondition1.addComboBoxData()
        ApplyChart()
        setToolTip()
    End Sub

    Private Sub ApplyChart()
        ' The date check applies only when a bounded range is chosen. If the check fails, a
        ' message is shown and the method returns before the cursor changes or panel1 is cleared,
        ' so the previous chart stays on screen.
        If Convert.ToInt16(ThermoDataCondition1.CB_DataRange.SelectedValue) <> DateRange.All Then
            If checkTimeRange(ThermoDataCondition1.DTP_BGFrom.Value.Date, ThermoDataCondition1.DTP_BGTo.Value.Date) = False Then
                MessageBox.Show(MainForm.Default.rm.GetString("DateRangeWrong"), MainForm.APP_Title)
                Exit Sub
            End If
        End If

        Me.Cursor = Cursors.WaitCursor
        Dim dayFr As Date = ThermoDataCondition1.DTP_BGFrom.Value.Date
        Dim dayTo As Date = ThermoDataCondition1.DTP_BGTo.Value.Date
        Dim timeFr As Date = ThermoDataCondition1.DateTimePicker1.Value
        Dim timeTo As Date = ThermoDataCondition1.DateTimePicker2.Value

        ' Every query is limited to the current user's UserNo and the thermo parameter type. Later
        ' clauses are appended with " and ".
        Dim sSQL As String = " where UserNo = " & dr_Now_UserProfile("UserNo").ToString() & " and PParasType = " & CInt(DB_PType.Thermo)

        If Convert.ToInt16(ThermoDataCondition1.CB_DataRange.SelectedValue) <> DateRange.All Then
            sSQL = sSQL + " and MDate >= '" + DateTime2String_Date(dayFr) + "' and MDate <= '" + DateTime2String_Date(dayTo) + "'"
        End If
        ' Time-range index 0 means no time filter, so the MTime clause is added only for other
        ' selections.
        If ThermoDataCondition1.CB_TimeRange.SelectedIndex <> 0 Then
            sSQL = sSQL + " and MTime >= '" + DateTime2String_Time(timeFr) + "' and MTime <= '" + DateTime2String_Time(timeTo) + "'"
        End If
        ' Rows whose slot type is empty are dropped. The ascending date and time order is required
        ' by the DateRange.All branch below, which reads the first and last rows as the span.
        sSQL = sSQL & " and PMeterSlotType != " & CInt(PMeterSlotType.empty)
        sSQL = sSQL + " Order by MDate Asc,MTime Asc"
        Dim dt As DataTable = findData_MResult(sSQL)

        ' With DateRange.All the pickers are ignored, and the span runs from the first row's MDate
        ' to the last row's MDate. With no rows the span becomes the month ending now, so a query
        ' run on the 15th covers the 15th of the previous month through today.
        If Convert.ToInt16(ThermoDataCondition1.CB_DataRange.SelectedValue) = DateRange.All Then
            If dt.Rows.Count > 0 Then
                dayFr = Convert.ToDateTime(dt.Rows(0).Item("Mdate").ToString())
                dayTo = Convert.ToDateTime(dt.Rows(dt.Rows.Count - 1).Item("Mdate").ToString())
            Else

                dayFr = Date.Now.AddMonths(-1)
                dayTo = Date.Now
            End If
        End If
        ' With no time filter, the time bounds are reset to cover a whole day, 00:00:00 through
        ' 23:59:59.
        If ThermoDataCondition1.CB_TimeRange.SelectedIndex = 0 Then
            timeFr = Convert.ToDateTime("2017/10/14 00:00:00")
            timeTo = Convert.ToDateTime("2017/10/14 23:59:59")
        End If

        Dim stRecords As stTOchart = R2CC.setSource2IRT(dt)
        Dim sUnit As String = getUserSetting_Unit_Name(DB_MPType.IRT)
        ' Child controls are disposed before Clear, because Clear only detaches them. Each query
        ' therefore fully replaces the previous chart.
        DisposeChildControls(panel1)
        panel1.Controls.Clear()
        Dim sParaName As String = MainForm.Default.rm.GetString("Thermo")
        Dim fTargetUpper, fTargetLower As Single
        ' getTarget fills the upper and lower target values by reference. All three chart types
        ' share this band.
        getTarget(fTargetUpper, fTargetLower, DB_MPType.IRT)
        ' The combo box index is compared with ParasGroup values, so the item order in the combo
        ' box must match the enum. An index that matches no case leaves panel1 empty.
        Select Case ThermoDataCondition1.BpChartGroupComboBox1.ComboBox1.SelectedIndex
            Case ParasGroup.Value_Time_Trend
                Dim myChart As New LinearTrend(MainForm.sDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color)

                myChart.Location = New System.Drawing.Point(3, 3)

                myChart.Para1DataList = stRecords.retList

                Dim seriesList As List(Of Series_infomation_Linear) = getSeries_infomation_Linear(MainForm.Default.rm.GetString("Thermo"), 0)

                myChart.setSeries(seriesList)


                ' Only the time-trend chart gets the per-day maximum record count and the explicit
                ' dayFr/dayTo span in its ExeQuery call.
                myChart.Para1MaxRecordCountByDate = stRecords.i1DayMaxCount
                myChart.setHiLoName({MainForm.Default.rm.GetString("Meter_display_low"), MainForm.Default.rm.GetString("Meter_display_Hi")})


                myChart.setAxisTitle(ThermoDataCondition1.BpChartGroupComboBox1.ComboBox1.Text, -2, 5, 0, 0, sParaName + " (" + sUnit + ")", 0, 0, 0, 0)
                myChart.setShowP1Para = sParaName

                myChart.setPara1TargetRange(fTargetUpper, fTargetLower, sParaName & " " & MainForm.Default.rm.GetString("TargetRange"))
                ' The unit enum passed to ExeQuery follows the SThermoUnit setting, and sUnit
                ' supplies the label shown with it. The other two branches choose the unit the
                ' same way.
                If My.Settings.SThermoUnit = UnitType.C Then
                    myChart.ExeQuery(LTParaEnum.IRT, dayFr, dayTo, MPUnitEnum.IRT_C, sUnit, True)
                Else
                    myChart.ExeQuery(LTParaEnum.IRT, dayFr, dayTo, MPUnitEnum.IRT_F, sUnit, True)
                End If


                panel1.Controls.Add(myChart)
                myChart.showChart()
            Case ParasGroup.Value_Daily_Special
                Dim myChart As New LinearTrendByTime(MainForm.sDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color)

                myChart.Location = New System.Drawing.Point(3, 3)

                myChart.Para1DataList = stRecords.retList

                Dim seriesList As List(Of Series_infomation_Time) = getSeries_infomation_Time(MainForm.Default.rm.GetString("Thermo"), 0)

                myChart.setSeries(seriesList)

                myChart.setHiLoName({MainForm.Default.rm.GetString("Meter_display_low"), MainForm.Default.rm.GetString("Meter_display_Hi")})


                myChart.setAxisTitle(ThermoDataCondition1.BpChartGroupComboBox1.ComboBox1.Text, -2, 5, 0, 0, sParaName + " (" + sUnit + ")", 0, 0, 0, 0)
                myChart.setShowP1Para = sParaName
                ' Only the daily chart sets a time style. Here it is EveryRecord.
                myChart.TimeStyle = MPTimeTrendEnum.EveryRecord
                myChart.setShowAverage = MainForm.Default.rm.GetString("RAVG")
                myChart.setPara1TargetRange(fTargetUpper, fTargetLower, sParaName & " " & MainForm.Default.rm.GetString("TargetRange"))
                If My.Settings.SThermoUnit = UnitType.C Then
                    myChart.ExeQuery(LTParaEnum.IRT, MPUnitEnum.IRT_C, sUnit, True, True)
                Else
                    myChart.ExeQuery(LTParaEnum.IRT, MPUnitEnum.IRT_F, sUnit, True, True)
                End If


                panel1.Controls.Add(myChart)
                myChart.showChart()

            Case ParasGroup.Value_Weighted_Average
                ' The keys are added in the order WeekDay_2 through WeekDay_7, then WeekDay_1.
                ' This list order is the label order handed to setWeekList.
                Dim MyWeekList As New List(Of String)
                MyWeekList.Add(MainForm.Default.rm.GetString("WeekDay_2"))
                MyWeekList.Add(MainForm.Default.rm.GetString("WeekDay_3"))
                MyWeekList.Add(MainForm.Default.rm.GetString("WeekDay_4"))
                MyWeekList.Add(MainForm.Default.rm.GetString("WeekDay_5"))
                MyWeekList.Add(MainForm.Default.rm.GetString("WeekDay_6"))
                MyWeekList.Add(MainForm.Default.rm.GetString("WeekDay_7"))
                MyWeekList.Add(MainForm.Default.rm.GetString("WeekDay_1"))
                Dim myChart As New LinearTrendByWeek(MainForm.sDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color)

                myChart.setWeekList = MyWeekList

                myChart.Location = New System.Drawing.Point(3, 3)

                myChart.Para1DataList = stRecords.retList

                Dim seriesList As List(Of Series_infomation_Week) = getSeries_infomation_Week(MainForm.Default.rm.GetString("Thermo"), 0)

                myChart.setSeries(seriesList)


                myChart.setHiLoName({MainForm.Default.rm.GetString("Meter_display_low"), MainForm.Default.rm.GetString("Meter_display_Hi")})


                myChart.setAxisTitle(ThermoDataCondition1.BpChartGroupComboBox1.ComboBox1.Text, -2, 5, 0, 0, sParaName + " (" + sUnit + ")", 0, 0, 0, 0)
                myChart.setShowP1Para = sParaName
                myChart.setShowAverage = MainForm.Default.rm.GetString("RAVG")
                myChart.setPara1TargetRange(fTargetUpper, fTargetLower, sParaName & " " & MainForm.Default.rm.GetString("TargetRange"))
                If My.Settings.SThermoUnit = UnitType.C Then
                    myChart.ExeQuery(LTParaEnum.IRT, MPUnitEnum.IRT_C, sUnit, True, True)
                Else
                    myChart.ExeQuery(LTParaEnum.IRT, MPUnitEnum.IRT_F, sUnit, True, True)
                End If


                panel1.Controls.Add(myChart)
                myChart.showChart()

        End Select

        ' The cursor is restored only after a query that passed the date check.
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub setToolTip()
        TT_ThermoChartScatter.SetToolTip(PB_OK, MainForm.Default.rm.GetString("Button_Query"))
    End Sub

    Private Sub PB_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Focus moves off the condition inputs before ApplyChart reads them, so any input that
        ' commits its value when it loses focus does so first. Focus then returns to the button.
        ThermoDataCondition1.Label4.Focus()
        ApplyChart()
        PB_OK.Focus()
    End Sub
    ''' <summary>
    ''' These four mouse handlers swap the OK image between normal, hover and pressed states.
    ''' Releasing the button restores the hover image, because the pointer is still over it.
    ''' </summary>
    Private Sub PB_OK_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        PB_OK.Image = Global.Teldalor.My.Resources.Resources.Button_OK_Select
    End Sub

    Private Sub PB_OK_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        PB_OK.Image = Global.Teldalor.My.Resources.Resources.Button_OK_Enter
    End Sub

    Private Sub PB_OK_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        PB_OK.Image = Global.Teldalor.My.Resources.Resources.Button_OK_Select
    End Sub

    Private Sub PB_OK_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        PB_OK.Image = Global.Teldalor.My.Resources.Resources.Button_OK
    End Sub

End Class
