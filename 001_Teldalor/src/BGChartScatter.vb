''' <summary>
''' Draws a chart of the current user's measurement results. The embedded condition control supplies
''' the filters, and ApplyChart turns them into a where clause, fetches the matching rows, converts
''' them into chart data and places one chart control of the chosen kind in panel1. Load fills the
''' condition combo boxes before the first ApplyChart, and each click on the PB_OK picture button
''' runs it again. bIsShowMessageBox carries state from ApplyChart to the MouseUp handler, so that
''' after a date-range error message the button shows its plain image. The other mouse handlers swap
''' the button's images.
''' </summary>
Public Class BGChartScatter
    ''' <summary>
    ''' ApplyChart sets this only when it shows the date-range error message. PB_OK_MouseUp reads it
    ''' once, shows the plain image instead of the hover image, and clears it again.
    ''' </summary>
    Private bIsShowMessageBox As Boolean
    ''' <summary>
    ''' One converter serves every ApplyChart call. Its setSource2MP turns the fetched DataTable
    ''' into the record list and the per-day maximum count that the charts consume.
    ''' </summary>
    Private R2CC As New Record2CarolChart
    Dim UserName As String = ""
    Sub New()
        InitializeComponent()
        ' Read once, right after InitializeComponent, so the current user profile row must already
        ' be loaded when the form is constructed.
        UserName = PublicFunction.dr_Now_UserProfile.Item("UserName").ToString

    End Sub

    ''' <summary>
    ''' addComboBoxData must run before ApplyChart, because ApplyChart converts the combo boxes'
    ''' SelectedValue and SelectedIndex to choose filters and chart kind.
    ''' </summary>
    Private Sub BGChart_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BgDataCondition1.addComboBoxData()
        ApplyChart()
        setToolTip()
    End Sub
    ''' <summary>
    ''' Rebuilds the chart from scratch on each call. It validates the dates, builds the where
    ''' clause, fetches and converts the rows, and derives the axis span, target range and legend.
    ''' It then configures exactly one chart control by the chart group index and adds it to panel1.
    ''' </summary>
    Private Sub ApplyChart()
        Dim TargetRange1 As Single, TargetRange2 As Single
        Dim Legend1 As Single, Legend2 As Single

        Dim MinDate As Date, MaxDate As Date
        Dim iMeterSlotType As Integer
        Dim sWhere As String

        Dim dt_Record As DataTable

        ' Reset first, so a flag left from an earlier call cannot change the next MouseUp image.
        bIsShowMessageBox = False
        Me.Focus()
        ' Child controls are disposed before Clear, because Clear only detaches them from the
        ' panel. This happens before the date check, so a rejected range leaves the panel empty.
        DisposeChildControls(panel1)
        panel1.Controls.Clear()
        ' The range check is skipped for DateRange.All, because the pickers then add no date
        ' condition to the query.
        If Convert.ToInt16(BgDataCondition1.CB_Date_Range.SelectedValue) <> DateRange.All Then
            If Not PublicFunction.checkTimeRange(BgDataCondition1.DTP_BGFrom.Value.Date, BgDataCondition1.DTP_BGTo.Value.Date) Then
                MessageBox.Show(MainForm.Default.rm.GetString("DateRangeWrong"), MainForm.APP_Title)
                bIsShowMessageBox = True
                ' Leaving here happens before the wait cursor is set, so no cursor needs
                ' restoring.
                Exit Sub
            End If
        End If
        Me.Cursor = Cursors.WaitCursor

        ' These picker dates act as the chart span only when a concrete range is selected. For All
        ' they are replaced further down.
        MinDate = BgDataCondition1.DTP_BGFrom.Value.Date
        MaxDate = BgDataCondition1.DTP_BGTo.Value.Date
        iMeterSlotType = Convert.ToInt32(BgDataCondition1.SlotComboBox1.ComboBox1.SelectedValue)

        'Global User Set
        sWhere = " where UserNo = " & PublicFunction.dr_Now_UserProfile.Item("UserNo").ToString
        sWhere &= " and (PParasType = 3 or PParasType = " & CInt(ParasType.BG) & ")"

        ' A combo value of 99 adds no subtype condition. Any other value is passed through
        ' DB_MP_Convert2_DLL to get the stored PParasSubType.
        If Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue) <> 99 Then
            sWhere &= " and PParasSubType = " & PublicFunction.DB_MP_Convert2_DLL(Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue))
        End If
        If Convert.ToInt16(BgDataCondition1.CB_Date_Range.SelectedValue) <> DateRange.All Then
            ' Both bounds are inclusive, so choosing the same day in From and To still returns
            ' that day's rows.
            sWhere &= " and MDate >= '" & PublicFunction.DateTime2String_Date(MinDate) & "'"
            sWhere &= " and MDate <= '" & PublicFunction.DateTime2String_Date(MaxDate) & "'"
        End If
        ' A slot condition is added only when a specific slot is chosen. Rows with the empty slot
        ' type are excluded in every case.
        If Convert.ToInt32(BgDataCondition1.SlotComboBox1.ComboBox1.SelectedValue) <> MeterSlotType.All Then
            sWhere &= " and PMeterSlotType = " & Convert.ToInt32(BgDataCondition1.SlotComboBox1.ComboBox1.SelectedValue)
        End If
        sWhere &= " and PMeterSlotType != " & CInt(PMeterSlotType.empty)
        ' Ascending date then time order is required below, where the first and last rows supply
        ' the span for All.
        sWhere &= " Order by MDate Asc,MTime Asc"
        dt_Record = PublicFunction.findData_MResult(sWhere)

        '====================================== 20151104 Max & Min == 99
        If Convert.ToInt16(BgDataCondition1.CB_Date_Range.SelectedValue) = DateRange.All Then
            If dt_Record.Rows.Count > 0 Then
                MinDate = PublicFunction.string2DateTime_Date(dt_Record.Rows(0).Item("Mdate").ToString)
                MaxDate = PublicFunction.string2DateTime_Date(dt_Record.Rows(dt_Record.Rows.Count - 1).Item("Mdate").ToString)
            Else
                MinDate = Date.Now.AddMonths(-1)
                MaxDate = Date.Now
            End If
        End If
        '======================================
        Dim stRecords As stTOchart
        stRecords = R2CC.setSource2MP(dt_Record)

        ' The unit name, the title and the target range are all keyed by the same measurement type
        ' value.
        Dim ChartUnit As String = PublicFunction.getUserSetting_Unit_Name(Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue))
        panel1.Controls.Clear()

        Dim ChartTitle As String = PublicFunction.getParasTypeName2(0, Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue))
        ' Zeroed before getTarget fills them by reference. If getTarget leaves them unchanged, the
        ' chart receives a target range of 0 to 0.
        TargetRange1 = 0.0 : TargetRange2 = 0.0
        PublicFunction.getTarget(TargetRange1, TargetRange2, Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue))
        Legend1 = 0.0 : Legend2 = 0.0
        ' One series for a single slot. For all slots, the count is the slot combo's item count
        ' minus one, e.g. five items give 4. Legend_Convert then derives the legend values from
        ' this count.
        Dim SSCount As Integer = 1
        If iMeterSlotType = MeterSlotType.All Then
            SSCount = BgDataCondition1.SlotComboBox1.ComboBox1.Items.Count - 1
        End If
        PublicFunction.Legend_Convert(SSCount, Legend1, Legend2)

        ' The selected index of the chart group combo picks one of three chart kinds. Any other
        ' index leaves panel1 empty, though the cursor is still reset at the end.
        Select Case BgDataCondition1.ChartGroupComboBox1.ComboBox1.SelectedIndex
            ' The time trend is the only kind that receives MinDate and MaxDate in ExeQuery, and
            ' it also takes the per-day maximum count. It gets no legend values.
            Case ParasGroup.Value_Time_Trend   'Trend
                '=====Meter
                Dim myChart As New PCLinkMSChart.LinearTrend(MainForm.sDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color)
                myChart.Location = New System.Drawing.Point(3, 3)
                myChart.Para1DataList = stRecords.retList
                Dim Series As List(Of PCLinkMSChart.Series_infomation_Linear)
                Series = PublicFunction.getSeries_infomation_Linear(iMeterSlotType, BgDataCondition1.SlotComboBox1.ComboBox1)
                myChart.setSeries(Series)
                myChart.Para1MaxRecordCountByDate = stRecords.i1DayMaxCount
                myChart.setHiLoName(New String() {MainForm.Default.rm.GetString("Meter_display_low"), MainForm.Default.rm.GetString("Meter_display_Hi")})
                myChart.setAxisTitle(BgDataCondition1.ChartGroupComboBox1.ComboBox1.Text, -2, 5, 0, 0, ChartTitle & " (" & ChartUnit & ")", 0, 0, 0, 0)
                myChart.setShowP1Para = ChartTitle

                myChart.setPara1TargetRange(TargetRange1, TargetRange2, ChartTitle & " " & MainForm.Default.rm.GetString("TargetRange"))
                ' The measurement type picks the parameter and unit. GLU, CHOL and UA follow their
                ' My.Settings unit value, where 1 selects mg_dl and otherwise mmol_l, or umol_l
                ' for UA. The other types use fixed units. A value outside 0 to 6 skips ExeQuery,
                ' but the chart is still added and shown.
                Select Case Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue)
                    Case 0
                        If My.Settings.GlucoseUnit = 1 Then
                            myChart.ExeQuery(PCLinkMSChart.LTParaEnum.GLU, MinDate, MaxDate, PCLinkMSChart.MPUnitEnum.mg_dl, ChartUnit, True)
                        Else
                            myChart.ExeQuery(PCLinkMSChart.LTParaEnum.GLU, MinDate, MaxDate, PCLinkMSChart.MPUnitEnum.mmol_l, ChartUnit, True)
                        End If
                    Case 1
                        myChart.ExeQuery(PCLinkMSChart.LTParaEnum.KET, MinDate, MaxDate, PCLinkMSChart.MPUnitEnum.mmol_l, ChartUnit, True)
                    Case 2
                        If My.Settings.CHOLUnit = 1 Then
                            myChart.ExeQuery(PCLinkMSChart.LTParaEnum.CHOL, MinDate, MaxDate, PCLinkMSChart.MPUnitEnum.mg_dl, ChartUnit, True)
                        Else
                            myChart.ExeQuery(PCLinkMSChart.LTParaEnum.CHOL, MinDate, MaxDate, PCLinkMSChart.MPUnitEnum.mmol_l, ChartUnit, True)
                        End If
                    Case 3
                        If My.Settings.UAUnit = 1 Then
                            myChart.ExeQuery(PCLinkMSChart.LTParaEnum.UA, MinDate, MaxDate, PCLinkMSChart.MPUnitEnum.mg_dl, ChartUnit, True)
                        Else
                            myChart.ExeQuery(PCLinkMSChart.LTParaEnum.UA, MinDate, MaxDate, PCLinkMSChart.MPUnitEnum.umol_l, ChartUnit, True)
                        End If
                    Case 4
                        myChart.ExeQuery(PCLinkMSChart.LTParaEnum.HYBA1C, MinDate, MaxDate, PCLinkMSChart.MPUnitEnum.mmol_l, ChartUnit, True)
                    Case 5
                        myChart.ExeQuery(PCLinkMSChart.LTParaEnum.MAU, MinDate, MaxDate, PCLinkMSChart.MPUnitEnum.mg_l, ChartUnit, True)
                    Case 6
                        myChart.ExeQuery(PCLinkMSChart.LTParaEnum.CREA, MinDate, MaxDate, PCLinkMSChart.MPUnitEnum.CREA_mg_dl, ChartUnit, True)
                End Select

                ' The chart is added to the panel before showChart is called, the same order as in
                ' the other two branches.
                panel1.Controls.Add(myChart)
                myChart.showChart()
            ' The by-time chart gets no date bounds in ExeQuery, so it works only from the
            ' filtered record list. Unlike the trend, it adds an average caption and the legend
            ' values.
            Case ParasGroup.Value_Daily_Special   'TimeTrend
                '=====Meter
                Dim myChart As New PCLinkMSChart.LinearTrendByTime(MainForm.sDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color)
                myChart.Location = New System.Drawing.Point(3, 3)
                myChart.Para1DataList = stRecords.retList

                Dim Series As List(Of PCLinkMSChart.Series_infomation_Time)
                Series = PublicFunction.getSeries_infomation_Time(iMeterSlotType, BgDataCondition1.SlotComboBox1.ComboBox1)
                myChart.setSeries(Series)
                myChart.setHiLoName(New String() {MainForm.Default.rm.GetString("Meter_display_low"), MainForm.Default.rm.GetString("Meter_display_Hi")})
                myChart.setAxisTitle(BgDataCondition1.ChartGroupComboBox1.ComboBox1.Text, -2, 5, 0, 0, ChartTitle & " (" & ChartUnit & ")", 0, 0, 0, 0)
                myChart.setShowP1Para = ChartTitle
                ' This time style is set only for the by-time chart.
                myChart.TimeStyle = PCLinkMSChart.MPTimeTrendEnum.AccuChekStyle
                myChart.setShowAverage = MainForm.Default.rm.GetString("RAVG")
                myChart.setPara1TargetRange(TargetRange1, TargetRange2, ChartTitle & " " & MainForm.Default.rm.GetString("TargetRange"))
                myChart.setLegend(Legend1, Legend2)
                ' Same parameter and unit mapping as the trend branch, but with the by-time
                ' ExeQuery overload.
                Select Case Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue)
                    Case 0
                        If My.Settings.GlucoseUnit = 1 Then
                            myChart.ExeQuery(PCLinkMSChart.LTParaEnum.GLU, PCLinkMSChart.MPUnitEnum.mg_dl, ChartUnit, True, True)
                        Else
                            myChart.ExeQuery(PCLinkMSChart.LTParaEnum.GLU, PCLinkMSChart.MPUnitEnum.mmol_l, ChartUnit, True, True)
                        End If
                    Case 1
                        myChart.ExeQuery(PCLinkMSChart.LTParaEnum.KET, PCLinkMSChart.MPUnitEnum.mmol_l, ChartUnit, True, True)
                    Case 2
                        If My.Settings.CHOLUnit = 1 Then
                            myChart.ExeQuery(PCLinkMSChart.LTParaEnum.CHOL, PCLinkMSChart.MPUnitEnum.mg_dl, ChartUnit, True, True)
                        Else
                            myChart.ExeQuery(PCLinkMSChart.LTParaEnum.CHOL, PCLinkMSChart.MPUnitEnum.mmol_l, ChartUnit, True, True)
                        End If
                    Case 3
                        If My.Settings.UAUnit = 1 Then
                            myChart.ExeQuery(PCLinkMSChart.LTParaEnum.UA, PCLinkMSChart.MPUnitEnum.mg_dl, ChartUnit, True, True)
                        Else
                            myChart.ExeQuery(PCLinkMSChart.LTParaEnum.UA, PCLinkMSChart.MPUnitEnum.umol_l, ChartUnit, True, True)
                        End If
                    Case 4
                        myChart.ExeQuery(PCLinkMSChart.LTParaEnum.HYBA1C, PCLinkMSChart.MPUnitEnum.mmol_l, ChartUnit, True, True)
                    Case 5
                        myChart.ExeQuery(PCLinkMSChart.LTParaEnum.MAU, PCLinkMSChart.MPUnitEnum.mg_l, ChartUnit, True, True)
                    Case 6
                        myChart.ExeQuery(PCLinkMSChart.LTParaEnum.CREA, PCLinkMSChart.MPUnitEnum.CREA_mg_dl, ChartUnit, True, True)
                End Select

                panel1.Controls.Add(myChart)
                myChart.showChart()
            Case ParasGroup.Value_Weighted_Average   'WeekTrend
                ' The weekday names are passed in the order WeekDay_2 to WeekDay_7, then
                ' WeekDay_1, and the week chart receives that order through setWeekList.
                Dim strWeekList As New List(Of String)
                strWeekList.Add(MainForm.Default.rm.GetString("WeekDay_2"))
                strWeekList.Add(MainForm.Default.rm.GetString("WeekDay_3"))
                strWeekList.Add(MainForm.Default.rm.GetString("WeekDay_4"))
                strWeekList.Add(MainForm.Default.rm.GetString("WeekDay_5"))
                strWeekList.Add(MainForm.Default.rm.GetString("WeekDay_6"))
                strWeekList.Add(MainForm.Default.rm.GetString("WeekDay_7"))
                strWeekList.Add(MainForm.Default.rm.GetString("WeekDay_1"))
                '=====
                Dim myChart As New PCLinkMSChart.LinearTrendByWeek(MainForm.sDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color)
                myChart.setWeekList = strWeekList
                myChart.Location = New System.Drawing.Point(3, 3)
                myChart.Para1DataList = stRecords.retList

                Dim Series As List(Of PCLinkMSChart.Series_infomation_Week)
                Series = PublicFunction.getSeries_infomation_Week(iMeterSlotType, BgDataCondition1.SlotComboBox1.ComboBox1)
                myChart.setSeries(Series)
                myChart.setHiLoName(New String() {MainForm.Default.rm.GetString("Meter_display_low"), MainForm.Default.rm.GetString("Meter_display_Hi")})
                myChart.setAxisTitle(BgDataCondition1.ChartGroupComboBox1.ComboBox1.Text, -2, 5, 0, 0, ChartTitle & " (" & ChartUnit & ")", 0, 0, 0, 0)
                myChart.setShowP1Para = ChartTitle
                myChart.setShowAverage = MainForm.Default.rm.GetString("RAVG")
                myChart.setPara1TargetRange(TargetRange1, TargetRange2, ChartTitle & " " & MainForm.Default.rm.GetString("TargetRange"))
                myChart.setLegend(Legend1, Legend2)
                ' Same parameter and unit mapping as the other branches, using the week chart's
                ' ExeQuery overload.
                Select Case Convert.ToInt16(BgDataCondition1.cb_MP_Type.SelectedValue)
                    Case 0
                        If My.Settings.GlucoseUnit = 1 Then
                            myChart.ExeQuery(PCLinkMSChart.LTParaEnum.GLU, PCLinkMSChart.MPUnitEnum.mg_dl, ChartUnit, True, True)
                        Else
                            myChart.ExeQuery(PCLinkMSChart.LTParaEnum.GLU, PCLinkMSChart.MPUnitEnum.mmol_l, ChartUnit, True, True)
                        End If
                    Case 1
                        myChart.ExeQuery(PCLinkMSChart.LTParaEnum.KET, PCLinkMSChart.MPUnitEnum.mmol_l, ChartUnit, True, True)
                    Case 2
                        If My.Settings.CHOLUnit = 1 Then
                            myChart.ExeQuery(PCLinkMSChart.LTParaEnum.CHOL, PCLinkMSChart.MPUnitEnum.mg_dl, ChartUnit, True, True)
                        Else
                            myChart.ExeQuery(PCLinkMSChart.LTParaEnum.CHOL, PCLinkMSChart.MPUnitEnum.mmol_l, ChartUnit, True, True)
                        End If
                    Case 3
                        If My.Settings.UAUnit = 1 Then
                            myChart.ExeQuery(PCLinkMSChart.LTParaEnum.UA, PCLinkMSChart.MPUnitEnum.mg_dl, ChartUnit, True, True)
                        Else
                            myChart.ExeQuery(PCLinkMSChart.LTParaEnum.UA, PCLinkMSChart.MPUnitEnum.umol_l, ChartUnit, True, True)
                        End If
                    Case 4
                        myChart.ExeQuery(PCLinkMSChart.LTParaEnum.HYBA1C, PCLinkMSChart.MPUnitEnum.mmol_l, ChartUnit, True, True)
                    Case 5
                        myChart.ExeQuery(PCLinkMSChart.LTParaEnum.MAU, PCLinkMSChart.MPUnitEnum.mg_l, ChartUnit, True, True)
                    Case 6
                        myChart.ExeQuery(PCLinkMSChart.LTParaEnum.CREA, PCLinkMSChart.MPUnitEnum.CREA_mg_dl, ChartUnit, True, True)
                End Select

                panel1.Controls.Add(myChart)
                myChart.showChart()
        End Select

        ' Restores the cursor set before the query, once the chart has been built or no branch
        ' matched.
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub setToolTip()
        ' The tooltip is attached to the picture button, which acts as the query button.
        TT_BGChartScatter.SetToolTip(Me.PB_OK, MainForm.Default.rm.GetString("Button_Query"))
    End Sub

    Private Sub PB_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PB_OK.Click
        ' Focus moves to a label in the condition control first, so the input controls lose focus
        ' before ApplyChart reads their values.
        BgDataCondition1.Label3.Focus()
        ApplyChart()
        ' Focus returns to the button because ApplyChart moves focus to the form itself.
        PB_OK.Focus()
    End Sub

    Private Sub PB_OK_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PB_OK.MouseEnter
        ' Hover image. MouseDown, MouseUp and MouseLeave replace it as the pointer state changes.
        PB_OK.Image = My.Resources.Resources.Button_OK_Select
    End Sub

    Private Sub PB_OK_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_OK.MouseDown
        PB_OK.Image = My.Resources.Resources.Button_OK_Enter
    End Sub

    Private Sub PB_OK_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_OK.MouseUp
        ' After a date error the plain image is shown and the flag cleared. Otherwise the hover
        ' image returns, since the pointer is still over the button.
        If bIsShowMessageBox = True Then
            PB_OK.Image = My.Resources.Resources.Button_OK
            bIsShowMessageBox = False
        Else
            PB_OK.Image = My.Resources.Resources.Button_OK_Select
        End If
    End Sub

    Private Sub PB_OK_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PB_OK.MouseLeave
        ' Leaving the button always restores the plain image, whatever state MouseDown or MouseUp
        ' left behind.
        PB_OK.Image = My.Resources.Resources.Button_OK
    End Sub
End Class
