''' <summary>
''' Draws a blood-pressure chart for the current user inside panel1, using measurement rows filtered
''' by the condition control BpDataCondition1. On load, the condition combo boxes are filled and the
''' chart is drawn once; each click on PB_OK draws it again with the current filter. ApplyChart
''' checks the date range and builds a where clause for findData_MResult. It then turns the rows
''' into chart data through R2CC, reads the systolic, diastolic and pulse targets, and creates one
''' of three chart controls according to the selected grouping. The other PB_OK handlers only swap
''' the button image.
''' </summary>
Public Class BPChartScatter

#Region "Definition"
    ''' <summary>
    ''' Members are compared with ComboBox1.SelectedIndex in ApplyChart, so their order must match
    ''' the combo box items: index 0 picks the day chart, 1 the time chart and 2 the week chart.
    ''' </summary>
    Public Enum ChartTypeEnum As Byte
        Day
        Time
        Week
    End Enum

    ''' <summary>
    ''' One converter is kept for the life of the form and reused on every redraw to turn the result
    ''' table into chart data.
    ''' </summary>
    Private R2CC As New Record2CarolChart
    Private UserName As String = ""


#End Region


#Region "Event"
    ''' <summary>
    ''' dr_Now_UserProfile must already hold the current profile when the form is constructed,
    ''' because its UserName item is read here.
    ''' </summary>
    Public Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後，加入任何初始設定。

        UserName = dr_Now_UserProfile.Item("UserName").ToString

    End Sub

    ''' <summary>
    ''' The combo boxes have to be filled before ApplyChart runs, since ApplyChart reads their
    ''' SelectedValue and SelectedIndex.
    ''' </summary>
    Private Sub BPChartScatter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

        BpDataCondition1.addComboBoxData()

        ApplyChart()
        setToolTip()

    End Sub

    Private Sub ApplyChart()

        ' The range is checked only when a limited range is chosen; on failure the method leaves
        ' before the cursor changes, so the chart already shown stays in panel1.
        If Convert.ToInt16(BpDataCondition1.CB_DataRange.SelectedValue) <> DateRange.All Then
            If checkTimeRange(BpDataCondition1.DTP_BGFrom.Value.Date(), BpDataCondition1.DTP_BGTo.Value.Date()) = False Then
                MessageBox.Show(MainForm.rm.GetString("DateRangeWrong"), MainForm.APP_Title)
                Exit Sub
            End If
        End If

        Me.Cursor = Cursors.WaitCursor

        ' The dates are cut to midnight with Date, while the two time pickers keep their full
        ' value and only their time part is formatted into the clause.
        Dim dateTime_From As Date = BpDataCondition1.DTP_BGFrom.Value.Date()
        Dim dateTime_To As Date = BpDataCondition1.DTP_BGTo.Value.Date()
        Dim TimeTime_From As DateTime = BpDataCondition1.DateTimePicker1.Value
        Dim TimeTime_To As DateTime = BpDataCondition1.DateTimePicker2.Value

        ' Every query is limited to the current user and to the blood-pressure parameter type,
        ' with the values joined into the SQL text.
        Dim sWhere_MResult As String = " where UserNo = " & dr_Now_UserProfile.Item("UserNo").ToString & " and PParasType = " & ParasType.BP
        If Convert.ToInt16(BpDataCondition1.CB_DataRange.SelectedValue) <> DateRange.All Then
            sWhere_MResult &= " and MDate >= '" & DateTime2String_Date(dateTime_From) & "' and MDate <= '" & DateTime2String_Date(dateTime_To) & "'"
        End If
        ' Selecting index 0 in the time range combo adds no time filter, so measurements from all
        ' hours are returned.
        If BpDataCondition1.CB_TimeRange.SelectedIndex <> 0 Then
            sWhere_MResult &= " and MTime >= '" & DateTime2String_Time(TimeTime_From) & "' and MTime <= '" & DateTime2String_Time(TimeTime_To) & "'"
        End If
        sWhere_MResult &= " and PMeterSlotType != " & CInt(PMeterSlotType.empty) '會測到中間狀態未完成的資料
        ' The ascending order matters below: when All is selected, the first row and the last row
        ' are read as the earliest and latest dates.
        sWhere_MResult &= " Order by MDate Asc,MTime Asc"
        Dim dt_BP As DataTable = findData_MResult(sWhere_MResult)

        ' For All, the chart spans the dates actually stored, from the first row's MDate to the
        ' last row's. With no rows, it falls back to the span from one month before now up to now.
        If Convert.ToInt16(BpDataCondition1.CB_DataRange.SelectedValue) = DateRange.All Then
            If dt_BP.Rows.Count > 0 Then
                dateTime_From = string2DateTime_Date(dt_BP.Rows(0).Item("Mdate").ToString())
                dateTime_To = string2DateTime_Date(dt_BP.Rows(dt_BP.Rows.Count - 1).Item("Mdate").ToString())
            Else
                dateTime_From = DateTime.Now.AddMonths(-1)
                dateTime_To = DateTime.Now
            End If
        End If

        ' Each target starts at 0 and is handed to getTarget together with its measurement type,
        ' so if getTarget leaves a bound unset, that bound stays 0.
        Dim TopT_SBP As Single = 0
        Dim BottomT_SBP As Single = 0
        Dim TopT_DBP As Single = 0
        Dim BottomT_DBP As Single = 0
        Dim TopT_HR As Single = 0
        Dim BottomT_HR As Single = 0
        getTarget(TopT_SBP, BottomT_SBP, DB_MPType.BP_Sys)
        getTarget(TopT_DBP, BottomT_DBP, DB_MPType.BP_Dia)
        getTarget(TopT_HR, BottomT_HR, DB_MPType.BP_HR)

        ' The data is converted once, and the same result is used by whichever chart branch is
        ' taken.
        Dim BPdata As stBPchart = R2CC.setSource2BP(dt_BP)

        ' Emptying panel1 before a new chart is added keeps a single chart in it after each
        ' redraw.
        DisposeChildControls(panel1)
        panel1.Controls.Clear()
        ' If the selected index matches none of the three members, for example -1, no chart is
        ' added and panel1 stays empty.
        Select Case BpDataCondition1.BpChartGroupComboBox1.ComboBox1.SelectedIndex
            Case ChartTypeEnum.Day
                Dim bpChart As New PCLinkMSChart.PressureLinearTrend(MainForm.sDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color)
                bpChart.Location = New System.Drawing.Point(3, 3)
                bpChart.BPDataList = BPdata.retList
                ' Only the day chart receives the per-day maximum record count and an explicit
                ' From/To span; the time and week charts get just the data list.
                bpChart.BPMaxRecordCountByDate = BPdata.i1DayMaxCount

                bpChart.setLegends(MainForm.rm.GetString("DataGridView_Sys"), MainForm.rm.GetString("DataGridView_Dia"), MainForm.rm.GetString("Pulse"))

                bpChart.setAxisTitle(MainForm.rm.GetString("Date"), 0, 0, 0, 0,
                                     MainForm.rm.GetString("BP") & " (" & getUnitString(My.Settings.SBPUnit) & ")", 0, 0, 0, 0,
                                     MainForm.rm.GetString("UserProfile_Heartrate") & " (" & MainForm.rm.GetString("BPM") & ")", 0, 0, 0, 0
                                    )

                ' This call takes each bottom target before its top. The setPara1TargetRange calls
                ' below take the top first.
                bpChart.setTargetRange(BottomT_SBP, TopT_SBP, BottomT_DBP, TopT_DBP, BottomT_HR, TopT_HR,
                                       MainForm.rm.GetString("DataGridView_Sys") & " " & MainForm.rm.GetString("TargetRange"),
                                       MainForm.rm.GetString("DataGridView_Dia") & " " & MainForm.rm.GetString("TargetRange"),
                                       MainForm.rm.GetString("Pulse") & " " & MainForm.rm.GetString("TargetRange"))

                ' Only the mmHg setting maps to the chart's mmHg unit; any other setting is drawn
                ' as kPa.
                If My.Settings.SBPUnit = UnitType.mmHg Then
                    bpChart.ExeQuery(dateTime_From, dateTime_To, PCLinkMSChart.MPUnitEnum.mmHg, getUnitString(My.Settings.SBPUnit), MainForm.rm.GetString("BPM"), True)
                Else
                    bpChart.ExeQuery(dateTime_From, dateTime_To, PCLinkMSChart.MPUnitEnum.kPa, getUnitString(My.Settings.SBPUnit), MainForm.rm.GetString("BPM"), True)
                End If
                bpChart.showChart()
                panel1.Controls.Add(bpChart)
            Case ChartTypeEnum.Time
                ' The time chart takes its x-axis title from the text of the selected grouping
                ' item rather than from a resource string.
                Dim bpChart As New PCLinkMSChart.PressureLinearTrendByTime(MainForm.sDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color)
                bpChart.Location = New System.Drawing.Point(3, 3)
                bpChart.Para1DataList = BPdata.retList
                bpChart.setSlotName(MainForm.rm.GetString("DataGridView_Sys"), MainForm.rm.GetString("DataGridView_Dia"), MainForm.rm.GetString("Pulse"))
                bpChart.setHiLoName(MainForm.rm.GetString("Meter_display_low"), MainForm.rm.GetString("Meter_display_Hi"))

                bpChart.setAxisTitle(BpDataCondition1.BpChartGroupComboBox1.ComboBox1.Text, 0, 0, 0, 0,
                                     MainForm.rm.GetString("BP") & " (" & getUnitString(My.Settings.SBPUnit) & ")", 0, 0, 0, 0,
                                     MainForm.rm.GetString("UserProfile_Heartrate") & " (" & MainForm.rm.GetString("BPM") & ")", 0, 0, 0, 0
                                    )

                ' Daily is the only time style set; the week branch sets no TimeStyle.
                bpChart.TimeStyle = PCLinkMSChart.MPTimeTrendEnum.Daily
                bpChart.setShowAverage = MainForm.rm.GetString("RAVG")
                bpChart.setPara1TargetRange_Sys(TopT_SBP, BottomT_SBP, MainForm.rm.GetString("DataGridView_Sys") & " " & MainForm.rm.GetString("TargetRange"))
                bpChart.setPara1TargetRange_Dia(TopT_DBP, BottomT_DBP, MainForm.rm.GetString("DataGridView_Dia") & " " & MainForm.rm.GetString("TargetRange"))
                bpChart.setPara1TargetRange_HR(TopT_HR, BottomT_HR, MainForm.rm.GetString("Pulse") & " " & MainForm.rm.GetString("TargetRange"))

                If My.Settings.SBPUnit = UnitType.mmHg Then
                    ' The two True flags in the fourth and seventh arguments are passed as False
                    ' by the week branch; the remaining arguments are the same in both branches.
                    bpChart.ExeQuery(PCLinkMSChart.MPUnitEnum.mmHg, getUnitString(My.Settings.SBPUnit), True, True, MainForm.rm.GetString("BPM"), True, True)
                Else
                    bpChart.ExeQuery(PCLinkMSChart.MPUnitEnum.kPa, getUnitString(My.Settings.SBPUnit), True, True, MainForm.rm.GetString("BPM"), True, True)
                End If
                bpChart.showChart()
                panel1.Controls.Add(bpChart)
            Case ChartTypeEnum.Week
                ' The list holds seven labels in the order WeekDay_2 through WeekDay_7, with
                ' WeekDay_1 placed last.
                Dim weeklist As New List(Of String)

                weeklist.Add(MainForm.rm.GetString("WeekDay_2"))
                weeklist.Add(MainForm.rm.GetString("WeekDay_3"))
                weeklist.Add(MainForm.rm.GetString("WeekDay_4"))
                weeklist.Add(MainForm.rm.GetString("WeekDay_5"))
                weeklist.Add(MainForm.rm.GetString("WeekDay_6"))
                weeklist.Add(MainForm.rm.GetString("WeekDay_7"))
                weeklist.Add(MainForm.rm.GetString("WeekDay_1"))

                Dim bpChart As New PCLinkMSChart.PressureLinearTrendByWeek(MainForm.sDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color)
                ' The week labels are given to the chart before its data list and its titles are
                ' set.
                bpChart.setWeekList = weeklist
                bpChart.Location = New System.Drawing.Point(3, 3)
                bpChart.Para1DataList = BPdata.retList
                bpChart.setSlotName(MainForm.rm.GetString("DataGridView_Sys"), MainForm.rm.GetString("DataGridView_Dia"), MainForm.rm.GetString("Pulse"))
                bpChart.setHiLoName(MainForm.rm.GetString("Meter_display_low"), MainForm.rm.GetString("Meter_display_Hi"))

                bpChart.setAxisTitle(BpDataCondition1.BpChartGroupComboBox1.ComboBox1.Text, 0, 0, 0, 0,
                                     MainForm.rm.GetString("BP") & " (" & getUnitString(My.Settings.SBPUnit) & ")", 0, 0, 0, 0,
                                     MainForm.rm.GetString("UserProfile_Heartrate") & " (" & MainForm.rm.GetString("BPM") & ")", 0, 0, 0, 0
                                    )

                bpChart.setShowAverage = MainForm.rm.GetString("RAVG")
                bpChart.setPara1TargetRange_Sys(TopT_SBP, BottomT_SBP, MainForm.rm.GetString("DataGridView_Sys") & " " & MainForm.rm.GetString("TargetRange"))
                bpChart.setPara1TargetRange_Dia(TopT_DBP, BottomT_DBP, MainForm.rm.GetString("DataGridView_Dia") & " " & MainForm.rm.GetString("TargetRange"))
                bpChart.setPara1TargetRange_HR(TopT_HR, BottomT_HR, MainForm.rm.GetString("Pulse") & " " & MainForm.rm.GetString("TargetRange"))

                If My.Settings.SBPUnit = UnitType.mmHg Then
                    bpChart.ExeQuery(PCLinkMSChart.MPUnitEnum.mmHg, getUnitString(My.Settings.SBPUnit), True, False, MainForm.rm.GetString("BPM"), True, False)
                Else
                    bpChart.ExeQuery(PCLinkMSChart.MPUnitEnum.kPa, getUnitString(My.Settings.SBPUnit), True, False, MainForm.rm.GetString("BPM"), True, False)
                End If
                bpChart.showChart()
                panel1.Controls.Add(bpChart)


        End Select
        ' The cursor is reset only on paths that get this far; the early exit at the range check
        ' happens before the wait cursor is set.
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub setToolTip()

        ' The button's tooltip text comes from the same resource manager as the chart labels.
        TT_BPChartScatter.SetToolTip(PB_OK, MainForm.rm.GetString("Button_Query"))
    End Sub

    ''' <summary>
    ''' Focus moves to Label4 before the chart is rebuilt and returns to the button once ApplyChart
    ''' ends.
    ''' </summary>
    Private Sub PB_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        BpDataCondition1.Label4.Focus()
        ApplyChart()
        PB_OK.Focus()
    End Sub

    Private Sub PB_OK_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Entering the button and releasing the mouse both show the Select image, so after a click
        ' the button looks the same as when hovered.
        PB_OK.Image = My.Resources.Button_OK_Select
    End Sub

    Private Sub PB_OK_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' While the mouse is held down, the pressed image is shown until MouseUp or MouseLeave
        ' replaces it.
        PB_OK.Image = My.Resources.Button_OK_Enter
    End Sub

    Private Sub PB_OK_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        PB_OK.Image = My.Resources.Button_OK_Select
    End Sub

    Private Sub PB_OK_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Leaving the button restores the plain image, whatever state it was in before.
        PB_OK.Image = My.Resources.Button_OK
    End Sub
#End Region

End Class
