' Builds a printable measurement report for the logged-in user. The query button validates the
' date range and then calls getChart twice: the first call sorts oldest-first and renders the
' chart image, and the second sorts newest-first to gather the rows for the detail table. getChart
' turns the filter controls of BgDataCondition1 into a where/order clause and loads rows through
' findData_MResult. It passes them to one of three PCLinkMSChart chart controls, chosen by the
' chart-group combo box, and returns the rendered image as bytes. The click handler packs the
' image and the formatted rows into a two-table DataSet, sets the Crystal Reports parameters and
' shows the report modally, while the mouse handlers share bIsShowMessageBox with it to pick the
' button image.
Imports CrystalDecisions.CrystalReports.Engine
Imports PCLinkMSChart

Public Class BGPrintReport

    ''' <summary>
    '''  記錄是否在檢查查詢條件訊息,顯示中，            ''' 加入方式：當勾選產生當頁報告時，一定要滑鼠下壓自己，不然會被震動到;執行完後才設定此值為false;
    ''' </summary>
    ''' <remarks></remarks>
    Private bIsShowMessageBox As Boolean

    ''' <summary>
    ''' Fills the condition control's combo boxes before anything reads them; getChart and the click
    ''' handler cast their SelectedValue directly, so both depend on this having run when the form
    ''' loaded.
    ''' </summary>
    Private Sub BGPrintReport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BgDataCondition1.addComboBoxData()

        setToolTip()
    End Sub

    Private Sub setToolTip()
        ' The tooltip text comes from MainForm's resource manager, so it follows the current UI
        ' language like every other caption on this form.
        Me.TT_BGPrintReport.SetToolTip(Me.PB_OK, My.Forms.MainForm.rm.GetString("Button_Query"))
    End Sub

    ''' <summary>
    ''' Runs the query described by the condition controls and renders one chart, returning its
    ''' image bytes or Nothing. findData is ByRef so the caller receives the queried rows even when
    ''' it ignores the image. old2new sets only the sort direction, and with the All date range it
    ''' also decides which end of the result holds the earliest date.
    ''' </summary>
    Public Function getChart(ByRef findData As DataTable, ByVal old2new As Boolean) As Byte()
        Dim Record2TelbelorChart As Teldalor.Record2TelbelorChart
        Record2TelbelorChart = New Teldalor.Record2TelbelorChart
        '20100525 add
        getChart = Nothing

        Try
            Dim dateFrom As Date
            Dim dateTo As Date
            Dim iSlotType As Integer

            Dim sFindCommand As String
            Dim usedata As stTOchart

            dateFrom = BgDataCondition1.DTP_BGFrom.Value.Date
            dateTo = BgDataCondition1.DTP_BGTo.Value.Date
            iSlotType = CType(BgDataCondition1.SlotComboBox1.ComboBox1.SelectedValue, Integer)

            ' The base filter keeps only the current user's rows whose PParasType is 3 or the BG
            ' value; every later clause is appended with a leading " and", so this one must come
            ' first.
            sFindCommand = " where UserNo = " & dr_Now_UserProfile("UserNo").ToString & " and (PParasType = 3 or PParasType = " & CType(ParasType.BG, Integer) & ")"

            '增加選擇測試種類
            If CType(BgDataCondition1.cb_MP_Type.SelectedValue, System.Int16) <> 99 Then
                ' A subtype value of 99 skips this clause so all subtypes match; any other value
                ' is translated by DB_MP_Convert2_DLL before it is compared with PParasSubType.
                sFindCommand &= " and PParasSubType = " & DB_MP_Convert2_DLL(CType(BgDataCondition1.cb_MP_Type.SelectedValue, System.Int16))
            End If

            '//第二版：只要指定 選擇，全部的都是選擇 
            If CType(BgDataCondition1.CB_Date_Range.SelectedValue, System.Int16) <> DateRange.All Then
                ' Both bounds are inclusive and built with DateTime2String_Date, so the comparison
                ' runs on the stored MDate text; with the All range no date clause is added and
                ' the chart span is recomputed from the result instead.
                sFindCommand &= " and MDate >= '" & DateTime2String_Date(dateFrom) & "' and MDate <= '" & DateTime2String_Date(dateTo) & "'"
            End If

            If CType(BgDataCondition1.SlotComboBox1.ComboBox1.SelectedValue, Integer) <> MeterSlotType.All Then
                ' Only a specific slot adds a PMeterSlotType filter; choosing All leaves every
                ' slot in the result apart from the empty one excluded next.
                sFindCommand &= " and PMeterSlotType = " & CType(BgDataCondition1.SlotComboBox1.ComboBox1.SelectedValue, Integer)
            End If

            ' Appended after all optional filters but before the ORDER BY, which has to stay at
            ' the end of the clause.
            sFindCommand &= " and PMeterSlotType != " & CType(PMeterSlotType.empty, Integer) '增加不談null的資料
            ' MTime breaks ties within one MDate, so readings from the same day keep their time
            ' order in either direction.
            If old2new = True Then
                sFindCommand &= " Order by MDate Asc,MTime Asc"
            Else
                sFindCommand &= " Order by MDate Desc,MTime Desc"
            End If

            ' findData_MResult receives only the clause, and its result replaces whatever table
            ' the caller passed in through findData.
            findData = findData_MResult(sFindCommand)

            '如果時間為全部
            If CType(BgDataCondition1.CB_Date_Range.SelectedValue, System.Int16) = DateRange.All Then
                ' For the All range the chart span comes from the data itself. With three rows
                ' sorted ascending, dateFrom is taken from row 0 and dateTo from row 2; with
                ' descending order the two ends swap.
                If findData.Rows.Count > 0 Then
                    If old2new = True Then
                        dateFrom = string2DateTime_Date(findData.Rows(0).Item("Mdate").ToString)
                        dateTo = string2DateTime_Date(findData.Rows(findData.Rows.Count - 1).Item("Mdate").ToString)
                    Else
                        dateFrom = string2DateTime_Date(findData.Rows(findData.Rows.Count - 1).Item("Mdate").ToString)
                        dateTo = string2DateTime_Date(findData.Rows(0).Item("Mdate").ToString)
                    End If
                Else
                    ' With no rows the chart still needs a span, so it falls back to the month
                    ' that ends now.
                    dateFrom = DateTime.Now.AddMonths(-1)
                    dateTo = DateTime.Now
                End If
            End If

            ' setSource2MP converts the rows into the point list (retList) and the largest per-day
            ' record count (i1DayMaxCount) that the chart controls below consume.
            usedata = Record2TelbelorChart.setSource2MP(findData)

            Dim tagUnit As String
            Dim tagPara As String
            ' Unit and parameter names both key off the selected subtype and appear together in
            ' the axis title as "name (unit)".
            tagUnit = getUserSetting_Unit_Name(CType(BgDataCondition1.cb_MP_Type.SelectedValue, System.Int16))
            tagPara = getParasTypeName2(ParasType.BG, CType(BgDataCondition1.cb_MP_Type.SelectedValue, System.Int16))

            '取得目標値
            Dim TargetH, TargetL As Single
            TargetH = 0
            TargetL = 0
            ' Both limits start at zero and are passed ByRef so getTarget can fill them for the
            ' selected subtype before every chart branch uses them.
            getTarget(TargetH, TargetL, CType(BgDataCondition1.cb_MP_Type.SelectedValue, System.Int16)) '找出目標值

            Dim LC As Single
            Dim RC As Single
            LC = 0 'Default Legend>Layout>Location>Location Coordinates X:2 Y:90
            RC = 0

            Dim iSlotCount As Integer = 1 '資料欄位的總數
            ' With the All slot filter the series count is the slot combo's item count minus one,
            ' so five entries give four; a single chosen slot keeps one.
            If iSlotType = MeterSlotType.All Then iSlotCount = BgDataCondition1.SlotComboBox1.ComboBox1.Items.Count - 1

            ' Legend_Convert sets LC and RC ByRef from the series count; only the time and week
            ' branches pass them on to setLegend.
            Legend_Convert(iSlotCount, LC, RC)

            ' SelectedIndex is cast straight to ParasGroup, so the combo's item order must match
            ' the enum; any other index matches no case and getChart stays Nothing.
            Select Case CType(BgDataCondition1.ChartGroupComboBox1.ComboBox1.SelectedIndex, ParasGroup)
                Case ParasGroup.Value_Time_Trend '時間趨勢分析
                    ' Each branch builds its chart control in code and never adds it to the form's
                    ' controls; only the image read back through getImage leaves this method.
                    Dim LTC As LinearTrend = New LinearTrend(MainForm.SDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color) '20090714 斜率分析加入y軸label
                    LTC.Location = New System.Drawing.Point(3, 3)
                    LTC.Para1DataList = usedata.retList
                    Dim aryData As List(Of Series_infomation_Linear)
                    ' Series definitions are derived from the slot type and the items of the slot
                    ' combo box.
                    aryData = getSeries_infomation_Linear(iSlotType, BgDataCondition1.SlotComboBox1.ComboBox1)

                    LTC.setSeries(aryData)
                    ' Only the trend chart receives the per-day maximum count, and it is also the
                    ' only branch that does not call setLegend.
                    LTC.Para1MaxRecordCountByDate = usedata.i1DayMaxCount

                    LTC.setHiLoName({My.Forms.MainForm.rm.GetString("Meter_display_low"), My.Forms.MainForm.rm.GetString("Meter_display_Hi")})
                    LTC.setAxisTitle(BgDataCondition1.ChartGroupComboBox1.ComboBox1.Text, -2, 5, 0, 0, tagPara & " (" & tagUnit & ")", 0, 0, 0, 0)

                    LTC.setShowP1Para = tagPara
                    '設定目標值
                    LTC.setPara1TargetRange(TargetH, TargetL, tagPara & " " & My.Forms.MainForm.rm.GetString("TargetRange"))

                    ' GLU, CHOL and UA follow the user's unit setting, while CRE, KET, INR and ALB
                    ' use a fixed unit. A subtype not listed here skips ExeQuery, but showChart
                    ' and getImage still run.
                    Select Case CType(BgDataCondition1.cb_MP_Type.SelectedValue, System.Int16)
                        Case ParasSubType.GLU
                            If My.Settings.GlucoseUnit = HealthCareUnit.GlucoseUnit.mg_dl Then
                                ' This chart is the only one that takes the date span, so the
                                ' recomputed dates for the All range matter here.
                                LTC.ExeQuery(LTParaEnum.BG, dateFrom, dateTo, MPUnitEnum.mg_dL, tagUnit, True)
                            Else
                                LTC.ExeQuery(LTParaEnum.BG, dateFrom, dateTo, MPUnitEnum.mmol_L, tagUnit, True)
                            End If
                        Case ParasSubType.CRE
                            LTC.ExeQuery(LTParaEnum.CRE, dateFrom, dateTo, MPUnitEnum.mmol_L, tagUnit, True)
                        Case ParasSubType.CHOL
                            If My.Settings.CHOLUnit = HealthCareUnit.CHOLUnit.mg_dl Then
                                LTC.ExeQuery(LTParaEnum.CHOL, dateFrom, dateTo, MPUnitEnum.mg_dL, tagUnit, True)
                            Else
                                LTC.ExeQuery(LTParaEnum.CHOL, dateFrom, dateTo, MPUnitEnum.mmol_L, tagUnit, True)
                            End If
                        Case ParasSubType.UA
                            If My.Settings.UAUnit = HealthCareUnit.UAUnit.mg_dl Then
                                LTC.ExeQuery(LTParaEnum.UA, dateFrom, dateTo, MPUnitEnum.mg_dL, tagUnit, True)
                            Else
                                LTC.ExeQuery(LTParaEnum.UA, dateFrom, dateTo, MPUnitEnum.umol_L, tagUnit, True)
                            End If
                        Case ParasSubType.KET
                            LTC.ExeQuery(LTParaEnum.KET, dateFrom, dateTo, MPUnitEnum.mmol_L, tagUnit, True)
                        Case ParasSubType.INR
                            LTC.ExeQuery(LTParaEnum.INR, dateFrom, dateTo, MPUnitEnum.INR, tagUnit, True)
                        Case ParasSubType.ALB
                            LTC.ExeQuery(LTParaEnum.ALB, dateFrom, dateTo, MPUnitEnum.g_dL, tagUnit, True)
                    End Select
                    ' getImage is read only after ExeQuery and showChart, the same order used in
                    ' all three branches.
                    LTC.showChart()

                    getChart = LTC.getImage

                Case ParasGroup.Value_Daily_Special '時間趨勢分析(時間為單位)
                    ' The time-of-day chart takes no date span; the time style and the average
                    ' label are set before its query runs.
                    Dim LTtime As LinearTrendByTime = New LinearTrendByTime(MainForm.SDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color)
                    LTtime.Location = New System.Drawing.Point(3, 3)
                    LTtime.Para1DataList = usedata.retList
                    Dim aryData As List(Of Series_infomation_Time)
                    aryData = getSeries_infomation_Time(iSlotType, BgDataCondition1.SlotComboBox1.ComboBox1)
                    LTtime.setSeries(aryData)

                    LTtime.setHiLoName({My.Forms.MainForm.rm.GetString("Meter_display_low"), My.Forms.MainForm.rm.GetString("Meter_display_Hi")})
                    LTtime.setAxisTitle(BgDataCondition1.ChartGroupComboBox1.ComboBox1.Text, -2, 5, 0, 0, tagPara & " (" & tagUnit & ")", 0, 0, 0, 0)

                    LTtime.setShowP1Para = tagPara

                    LTtime.TimeStyle = MPTimeTrendEnum.ALL
                    LTtime.setShowAverage = My.Forms.MainForm.rm.GetString("RAVG")

                    '設定目標值
                    LTtime.setPara1TargetRange(TargetH, TargetL, tagPara & " " & My.Forms.MainForm.rm.GetString("TargetRange"))

                    '設定每個series的說明
                    LTtime.setLegend(LC, RC)

                    ' Same unit rules as the trend branch, but ExeQuery here takes no dates and
                    ' two trailing True flags.
                    Select Case CType(BgDataCondition1.cb_MP_Type.SelectedValue, System.Int16)
                        Case ParasSubType.GLU
                            If My.Settings.GlucoseUnit = HealthCareUnit.GlucoseUnit.mg_dl Then
                                LTtime.ExeQuery(LTParaEnum.BG, MPUnitEnum.mg_dL, tagUnit, True, True)
                            Else
                                LTtime.ExeQuery(LTParaEnum.BG, MPUnitEnum.mmol_L, tagUnit, True, True)
                            End If
                        Case ParasSubType.CRE
                            LTtime.ExeQuery(LTParaEnum.CRE, MPUnitEnum.mmol_L, tagUnit, True, True)
                        Case ParasSubType.CHOL
                            If My.Settings.CHOLUnit = HealthCareUnit.CHOLUnit.mg_dl Then
                                LTtime.ExeQuery(LTParaEnum.CHOL, MPUnitEnum.mg_dL, tagUnit, True, True)
                            Else
                                LTtime.ExeQuery(LTParaEnum.CHOL, MPUnitEnum.mmol_L, tagUnit, True, True)
                            End If
                        Case ParasSubType.UA
                            If My.Settings.UAUnit = HealthCareUnit.UAUnit.mg_dl Then
                                LTtime.ExeQuery(LTParaEnum.UA, MPUnitEnum.mg_dL, tagUnit, True, True)
                            Else
                                LTtime.ExeQuery(LTParaEnum.UA, MPUnitEnum.umol_L, tagUnit, True, True)
                            End If
                        Case ParasSubType.KET
                            LTtime.ExeQuery(LTParaEnum.KET, MPUnitEnum.mmol_L, tagUnit, True, True)
                        Case ParasSubType.INR
                            LTtime.ExeQuery(LTParaEnum.INR, MPUnitEnum.INR, tagUnit, True, True)
                        Case ParasSubType.ALB
                            LTtime.ExeQuery(LTParaEnum.ALB, MPUnitEnum.g_dL, tagUnit, True, True)
                    End Select
                    LTtime.showChart()

                    getChart = LTtime.getImage

                Case ParasGroup.Value_Weighted_Average
                    ' The weekday labels are loaded from the resources WeekDay_2 through WeekDay_7
                    ' and then WeekDay_1, and setWeekList receives them in exactly that order.
                    Dim StrWeek As List(Of String) = New List(Of String)

                    StrWeek.Add(My.Forms.MainForm.rm.GetString("WeekDay_2"))
                    StrWeek.Add(My.Forms.MainForm.rm.GetString("WeekDay_3"))
                    StrWeek.Add(My.Forms.MainForm.rm.GetString("WeekDay_4"))
                    StrWeek.Add(My.Forms.MainForm.rm.GetString("WeekDay_5"))
                    StrWeek.Add(My.Forms.MainForm.rm.GetString("WeekDay_6"))
                    StrWeek.Add(My.Forms.MainForm.rm.GetString("WeekDay_7"))
                    StrWeek.Add(My.Forms.MainForm.rm.GetString("WeekDay_1"))

                    Dim LTweek As LinearTrendByWeek = New LinearTrendByWeek(MainForm.SDateFormat, MainForm.sTimeFormat, MainForm.MSChart_color)
                    ' The week labels are assigned before the data and series, ahead of every
                    ' other setting on this control.
                    LTweek.setWeekList = StrWeek
                    LTweek.Location = New System.Drawing.Point(3, 3)
                    LTweek.Para1DataList = usedata.retList
                    Dim aryData As List(Of Series_infomation_Week)
                    aryData = getSeries_infomation_Week(iSlotType, BgDataCondition1.SlotComboBox1.ComboBox1)
                    LTweek.setSeries(aryData)

                    LTweek.setHiLoName({My.Forms.MainForm.rm.GetString("Meter_display_low"), My.Forms.MainForm.rm.GetString("Meter_display_Hi")})
                    LTweek.setAxisTitle(BgDataCondition1.ChartGroupComboBox1.ComboBox1.Text, -2, 5, 0, 0, tagPara & " (" & tagUnit & ")", 0, 0, 0, 0)

                    LTweek.setShowP1Para = tagPara
                    LTweek.setShowAverage = My.Forms.MainForm.rm.GetString("RAVG")
                    '設定目標值
                    LTweek.setPara1TargetRange(TargetH, TargetL, tagPara & " " & My.Forms.MainForm.rm.GetString("TargetRange"))

                    '設定每個series的說明
                    LTweek.setLegend(LC, RC)

                    ' Same unit rules and ExeQuery arguments as the time-of-day branch.
                    Select Case CType(BgDataCondition1.cb_MP_Type.SelectedValue, System.Int16)
                        Case ParasSubType.GLU
                            If My.Settings.GlucoseUnit = HealthCareUnit.GlucoseUnit.mg_dl Then
                                LTweek.ExeQuery(LTParaEnum.BG, MPUnitEnum.mg_dL, tagUnit, True, True)
                            Else
                                LTweek.ExeQuery(LTParaEnum.BG, MPUnitEnum.mmol_L, tagUnit, True, True)
                            End If
                        Case ParasSubType.CRE
                            LTweek.ExeQuery(LTParaEnum.CRE, MPUnitEnum.mmol_L, tagUnit, True, True)
                        Case ParasSubType.CHOL
                            If My.Settings.CHOLUnit = HealthCareUnit.CHOLUnit.mg_dl Then
                                LTweek.ExeQuery(LTParaEnum.CHOL, MPUnitEnum.mg_dL, tagUnit, True, True)
                            Else
                                LTweek.ExeQuery(LTParaEnum.CHOL, MPUnitEnum.mmol_L, tagUnit, True, True)
                            End If
                        Case ParasSubType.UA
                            If My.Settings.UAUnit = HealthCareUnit.UAUnit.mg_dl Then
                                LTweek.ExeQuery(LTParaEnum.UA, MPUnitEnum.mg_dL, tagUnit, True, True)
                            Else
                                LTweek.ExeQuery(LTParaEnum.UA, MPUnitEnum.umol_L, tagUnit, True, True)
                            End If
                        Case ParasSubType.KET
                            LTweek.ExeQuery(LTParaEnum.KET, MPUnitEnum.mmol_L, tagUnit, True, True)
                        Case ParasSubType.INR
                            LTweek.ExeQuery(LTParaEnum.INR, MPUnitEnum.INR, tagUnit, True, True)
                        Case ParasSubType.ALB
                            LTweek.ExeQuery(LTParaEnum.ALB, MPUnitEnum.g_dL, tagUnit, True, True)
                    End Select
                    LTweek.showChart()

                    getChart = LTweek.getImage
            End Select

        Catch ex As Exception
            ' Any failure in querying or drawing is shown to the user and turns into a Nothing
            ' result; findData keeps whatever it held when the exception occurred.
            MessageBox.Show(ex.Message)
            getChart = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Builds and shows the report. The flag is set first so the MouseUp that WinForms raises after
    ''' Click can restore the plain button image once this handler returns, including when the date
    ''' check below fails.
    ''' </summary>
    Private Sub PB_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PB_OK.Click
        bIsShowMessageBox = True
        Me.Focus()

        ' The From and To pickers are checked only when a concrete range is selected; on failure
        ' nothing is queried and the wait cursor is never set.
        If CType(BgDataCondition1.CB_Date_Range.SelectedValue, Int16) <> DateRange.All Then
            If Not checkTimeRange(BgDataCondition1.DTP_BGFrom.Value.Date, BgDataCondition1.DTP_BGTo.Value.Date) Then
                MessageBox.Show(My.Forms.MainForm.rm.GetString("DateRangeWrong"), MainForm.APP_Title) '資料區間設定不正確
                Exit Sub
            End If
        End If

        Dim dt As DataTable = Nothing

        BgDataCondition1.Label3.Focus()

        Me.Cursor = Cursors.WaitCursor
        '先印圖
        Dim ds1 As System.Data.DataSet = New System.Data.DataSet
        Dim datarow1 As System.Data.DataRow

        '--------印圖表------
        ds1.Tables.Add("Images")
        ' A single byte-array column holds the chart image, and this table gets exactly one row.
        ds1.Tables(0).Columns.Add("img", System.Type.GetType("System.Byte[]"))

        datarow1 = ds1.Tables(0).NewRow()
        ' The first call sorts oldest first and supplies the image; the rows it leaves in dt are
        ' discarded straight away.
        datarow1.Item(0) = getChart(dt, True)
        ds1.Tables(0).Rows.Add(datarow1) '加入明細

        '--------印圖表備註------
        dt = Nothing
        ' The second call sorts newest first and is kept only for the rows it leaves in dt, so the
        ' detail table starts with the latest reading; its image is thrown away and the query runs
        ' a second time.
        getChart(dt, False)

        '--------印報表內容------
        ds1.Tables.Add("MPDataResult") '儲存檔案:MPDataResult xsd:DataSet1.xsd
        ' Cells are filled by position below, so this column order (date, time, type, value,
        ' second value, slot, note) must match the Item indexes.
        ds1.Tables(1).Columns.Add("MR_Date", System.Type.GetType("System.String"))
        ds1.Tables(1).Columns.Add("MR_Time", System.Type.GetType("System.String"))
        ds1.Tables(1).Columns.Add("MR_ParaType", System.Type.GetType("System.String"))
        ds1.Tables(1).Columns.Add("MR_ParaValue", System.Type.GetType("System.String"))
        ds1.Tables(1).Columns.Add("MR_SecondValue", System.Type.GetType("System.String"))
        ds1.Tables(1).Columns.Add("MR_Slot", System.Type.GetType("System.String"))
        ds1.Tables(1).Columns.Add("MR_Note", System.Type.GetType("System.String"))

        Dim tagPara As String

        Dim datarow As System.Data.DataRow

        ' The subtype's display text is used for both the report title and the target caption.
        tagPara = BgDataCondition1.cb_MP_Type.Text

        ' dt is still Nothing if getChart failed before its query, which leaves the detail table
        ' empty while the report is still shown.
        If Not dt Is Nothing Then
            For Each dr As DataRow In dt.Rows
                ' Rows with the empty slot are skipped again here, the same condition the SQL
                ' clause already applies.
                If CType(dr.Item("PMeterSlotType"), Int16) <> PMeterSlotType.empty Then  '增加不談null的資料
                    Dim sDate As String = String.Empty
                    Dim sTime As String = String.Empty
                    Dim sParas As String = String.Empty
                    Dim sValue As String = String.Empty
                    Dim sSValue As String = String.Empty
                    Dim sSlot As String = String.Empty
                    Dim sNote As String = String.Empty

                    sDate = PublicFunction.DateFormat(dr.Item("MDate").ToString, MainForm.SDateFormat)
                    sTime = TimeFormat(dr.Item("MTime").ToString, MainForm.sTimeFormat)
                    sParas = getParasTypeName(CType(dr.Item("PParasType"), Int16), CType(dr.Item("PParasSubType"), Int16))
                    ' Success shows the value formatted by MP_Value, Low and Hi show localized
                    ' labels, and any other status leaves the cell as an empty string.
                    If CType(dr.Item("PMeasuredStatus"), Int16) = MPMeasuredStatus.Success Then
                        sValue = MP_Value(dr.Item("MeterNo").ToString, dr.Item("PParasSubType").ToString, dr.Item("PValue1"), CType(CType(dr.Item("PParasType").ToString, Int16), ParasType))
                    ElseIf CType(dr.Item("PMeasuredStatus"), Int16) = MPMeasuredStatus.Low Then
                        sValue = My.Forms.MainForm.rm.GetString("Meter_display_low")
                    ElseIf CType(dr.Item("PMeasuredStatus"), Int16) = MPMeasuredStatus.Hi Then
                        sValue = My.Forms.MainForm.rm.GetString("Meter_display_Hi")
                    End If
                    If CType(dr.Item("SMeasuredStatus"), Int16) = MPMeasuredStatus.Success Then
                        ' The second value is formatted with SMPType as its subtype but still uses
                        ' the primary row's PParasType.
                        sSValue = MP_Value(dr.Item("MeterNo").ToString, dr.Item("SMPType").ToString, dr.Item("SValue1"), CType(CType(dr.Item("PParasType").ToString, Int16), ParasType))
                    ElseIf CType(dr.Item("SMeasuredStatus"), Int16) = MPMeasuredStatus.Low Then
                        sSValue = My.Forms.MainForm.rm.GetString("Meter_display_low")
                    ElseIf CType(dr.Item("SMeasuredStatus"), Int16) = MPMeasuredStatus.Hi Then
                        sSValue = My.Forms.MainForm.rm.GetString("Meter_display_Hi")
                    End If
                    sSlot = MeterSlotType2Lang(CType(dr.Item("PMeterSlotType"), Int16))
                    sNote = dr.Item("Note").ToString

                    datarow = ds1.Tables(1).NewRow()

                    datarow.Item(0) = sDate
                    datarow.Item(1) = sTime
                    datarow.Item(2) = sParas
                    datarow.Item(3) = sValue
                    datarow.Item(4) = sSValue
                    datarow.Item(5) = sSlot
                    datarow.Item(6) = sNote
                    ds1.Tables(1).Rows.Add(datarow) '加入明細
                End If
            Next dr
        End If

        ' The DataSet is attached to the report before any parameter value is set.
        Dim MPReport As Teldalor.Report.BGReport = New Teldalor.Report.BGReport
        MPReport.SetDataSource(ds1)

        MPReport.SetParameterValue("ReportTitle", tagPara & " " & My.Forms.MainForm.rm.GetString("Report"))
        MPReport.SetParameterValue("UserID", dr_Now_UserProfile("UserID").ToString)
        MPReport.SetParameterValue("UserName", dr_Now_UserProfile("UserName").ToString)
        MPReport.SetParameterValue("Birthday", PublicFunction.DateFormat(dr_Now_UserProfile("Birthday").ToString, MainForm.SDateFormat))
        ' Gender "0" maps to Sex_M; any other value, including an empty one, maps to Sex_F.
        If dr_Now_UserProfile("Gender").ToString = "0" Then
            MPReport.SetParameterValue("Sex", My.Forms.MainForm.rm.GetString("Sex_M"))
        Else
            MPReport.SetParameterValue("Sex", My.Forms.MainForm.rm.GetString("Sex_F"))
        End If

        ' Heights print with one decimal, so a stored 172.46 shows as "172.5" plus the cm label.
        ' Otherwise chFormValue_Height_Feet and chFormValue_Height_Inch each give one-decimal
        ' parts.
        If My.Settings.SHeightUnit = HealthCareUnit.HeightUnit.cm Then
            MPReport.SetParameterValue("Height", String.Format("{0:F1}", CType(dr_Now_UserProfile("Height"), Single)) & " " & My.Forms.MainForm.rm.GetString("HeightUnit_cm"))
        Else
            MPReport.SetParameterValue("Height",
                                        String.Format("{0:F1}", chFormValue_Height_Feet(CType(dr_Now_UserProfile("Height"), Single))) & " " &
                                        My.Forms.MainForm.rm.GetString("UserProfile_feet") & " " &
                                        String.Format("{0:F1}", chFormValue_Height_Inch(CType(dr_Now_UserProfile("Height"), Single))) & " " &
                                        My.Forms.MainForm.rm.GetString("UserProfile_inch"))
        End If

        ' Weight follows the same one-decimal pattern, using chFormValue_Weight for the pound
        ' display.
        If My.Settings.SWeightUnit = HealthCareUnit.WeightUnit.kg Then
            MPReport.SetParameterValue("Weight", String.Format("{0:F1}", CType(dr_Now_UserProfile("Weight"), Single)) & " " & My.Forms.MainForm.rm.GetString("WeightUnit_kg"))
        Else
            MPReport.SetParameterValue("Weight", String.Format("{0:F1}", chFormValue_Weight(CType(dr_Now_UserProfile("Weight"), Single))) & " " & My.Forms.MainForm.rm.GetString("WeightUnit_pound"))
        End If

        ' The limits are converted to Double for the statistics call, while the UTraget and
        ' LTraget parameters receive the values exactly as returned.
        Dim fCr_H As Double = CType(getUserProfil_TargerRange(CType(BgDataCondition1.cb_MP_Type.SelectedValue, System.Int16), True), Double)
        Dim fCr_L As Double = CType(getUserProfil_TargerRange(CType(BgDataCondition1.cb_MP_Type.SelectedValue, System.Int16), False), Double)

        MPReport.SetParameterValue("UTraget", getUserProfil_TargerRange(CType(BgDataCondition1.cb_MP_Type.SelectedValue, System.Int16), True))
        MPReport.SetParameterValue("LTraget", getUserProfil_TargerRange(CType(BgDataCondition1.cb_MP_Type.SelectedValue, System.Int16), False))
        MPReport.SetParameterValue("BG_Unit", getUserSetting_Unit_Name(CType(BgDataCondition1.cb_MP_Type.SelectedValue, System.Int16)))

        Dim MeasureCount1, MeasureCount2 As Integer

        MeasureCount2 = 0

        Dim S1, S1_AVG, S1_Max, S1_Min, S1_SD As String
        Dim S2, S2_AVG, S2_Max, S2_Min, S2_SD As String
        Dim S3, S3_AVG, S3_Max, S3_Min, S3_SD As String
        Dim S4, S4_AVG, S4_Max, S4_Min, S4_SD As String

        ' MPreportValue works on the newest-first rows in dt against the two limits and fills the
        ' twenty strings: four groups of count, average, maximum, minimum and standard deviation.
        MPreportValue(dt, fCr_H, fCr_L, S1, S1_AVG, S1_Max, S1_Min, S1_SD,
                    S2, S2_AVG, S2_Max, S2_Min, S2_SD,
                    S3, S3_AVG, S3_Max, S3_Min, S3_SD,
                    S4, S4_AVG, S4_Max, S4_Min, S4_SD)

        ' MeasureCount1 holds group 1's count for every percentage, and MeasureCount2 is reloaded
        ' with each group's count before its P value, so P1 pairs group 1 with itself.
        MeasureCount1 = CType(S1, Integer)
        MeasureCount2 = CType(S1, Integer)

        ' Invariant culture makes Single.Parse expect "." as the decimal separator whatever the UI
        ' culture, so "5.6" parses to 5.6; a string that does not parse raises FormatException,
        ' which this handler does not catch.
        Dim Report_Field_Format As System.IFormatProvider = System.Globalization.CultureInfo.InvariantCulture.NumberFormat()
        MPReport.SetParameterValue("N1", Single.Parse(S1, Report_Field_Format))
        MPReport.SetParameterValue("AVG1", Single.Parse(S1_AVG, Report_Field_Format))
        MPReport.SetParameterValue("Max1", Single.Parse(S1_Max, Report_Field_Format))
        MPReport.SetParameterValue("Min1", Single.Parse(S1_Min, Report_Field_Format))
        MPReport.SetParameterValue("SD1", Single.Parse(S1_SD, Report_Field_Format))
        MPReport.SetParameterValue("P1", PercentValue(MeasureCount1, MeasureCount2))

        MeasureCount2 = CType(S2, Integer)
        MPReport.SetParameterValue("N2", Single.Parse(S2, Report_Field_Format))
        MPReport.SetParameterValue("AVG2", Single.Parse(S2_AVG, Report_Field_Format))
        MPReport.SetParameterValue("Max2", Single.Parse(S2_Max, Report_Field_Format))
        MPReport.SetParameterValue("Min2", Single.Parse(S2_Min, Report_Field_Format))
        MPReport.SetParameterValue("SD2", Single.Parse(S2_SD, Report_Field_Format))

        MPReport.SetParameterValue("P2", PercentValue(MeasureCount1, MeasureCount2))

        MeasureCount2 = CType(S3, Integer)
        MPReport.SetParameterValue("N3", Single.Parse(S3, Report_Field_Format))
        MPReport.SetParameterValue("AVG3", Single.Parse(S3_AVG, Report_Field_Format))
        MPReport.SetParameterValue("Max3", Single.Parse(S3_Max, Report_Field_Format))
        MPReport.SetParameterValue("Min3", Single.Parse(S3_Min, Report_Field_Format))
        MPReport.SetParameterValue("SD3", Single.Parse(S3_SD, Report_Field_Format))
        MPReport.SetParameterValue("P3", PercentValue(MeasureCount1, MeasureCount2))

        MeasureCount2 = CType(S4, Integer)
        MPReport.SetParameterValue("N4", Single.Parse(S4, Report_Field_Format))
        MPReport.SetParameterValue("AVG4", Single.Parse(S4_AVG, Report_Field_Format))
        MPReport.SetParameterValue("Max4", Single.Parse(S4_Max, Report_Field_Format))
        MPReport.SetParameterValue("Min4", Single.Parse(S4_Min, Report_Field_Format))
        MPReport.SetParameterValue("SD4", Single.Parse(S4_SD, Report_Field_Format))
        MPReport.SetParameterValue("P4", PercentValue(MeasureCount1, MeasureCount2))

        ' All caption parameters come from resource strings, so the report's labels follow the UI
        ' language just as the form does.
        MPReport.SetParameterValue("TID", My.Forms.MainForm.rm.GetString("UserProfile_UserID"))
        MPReport.SetParameterValue("TName", My.Forms.MainForm.rm.GetString("UserName"))
        MPReport.SetParameterValue("TBirthday", My.Forms.MainForm.rm.GetString("UserProfile_Birthday"))
        MPReport.SetParameterValue("TSex", My.Forms.MainForm.rm.GetString("UserProfile_Sex"))
        MPReport.SetParameterValue("THeight", My.Forms.MainForm.rm.GetString("UserProfile_Height"))
        MPReport.SetParameterValue("TWeight", My.Forms.MainForm.rm.GetString("UserProfile_Weight"))

        MPReport.SetParameterValue("TTarget", tagPara & " " & My.Forms.MainForm.rm.GetString("UserProfile_BG_Target"))
        MPReport.SetParameterValue("TRange", My.Forms.MainForm.rm.GetString("RRange"))
        MPReport.SetParameterValue("TNumber", My.Forms.MainForm.rm.GetString("RNumber"))
        MPReport.SetParameterValue("TPercent", My.Forms.MainForm.rm.GetString("RPercent"))
        MPReport.SetParameterValue("TMax", My.Forms.MainForm.rm.GetString("RMax"))
        MPReport.SetParameterValue("TMin", My.Forms.MainForm.rm.GetString("RMin"))
        MPReport.SetParameterValue("TAverage", My.Forms.MainForm.rm.GetString("RAVG"))
        MPReport.SetParameterValue("TSD", My.Forms.MainForm.rm.GetString("RSD"))
        MPReport.SetParameterValue("TAll", My.Forms.MainForm.rm.GetString("RAll"))
        MPReport.SetParameterValue("TAboveTarget", My.Forms.MainForm.rm.GetString("RAbove"))
        MPReport.SetParameterValue("TWithinTarget", My.Forms.MainForm.rm.GetString("RWithin"))
        MPReport.SetParameterValue("TBelowTarget", My.Forms.MainForm.rm.GetString("RBelow"))
        MPReport.SetParameterValue("TDate", My.Forms.MainForm.rm.GetString("Date"))
        MPReport.SetParameterValue("TTime", My.Forms.MainForm.rm.GetString("Time"))
        MPReport.SetParameterValue("TParameterType", My.Forms.MainForm.rm.GetString("Parameter_Type"))
        MPReport.SetParameterValue("TValue1", My.Forms.MainForm.rm.GetString("DownLoad_DataGridView_Value"))
        MPReport.SetParameterValue("TValue2", My.Forms.MainForm.rm.GetString("MPShow_HCT"))
        MPReport.SetParameterValue("TGENACPC", My.Forms.MainForm.rm.GetString("AcPcGen"))
        MPReport.SetParameterValue("TNote", My.Forms.MainForm.rm.GetString("Note"))

        ' The print date and time go through the same formatters as the detail rows, so they match
        ' the user's chosen formats.
        MPReport.SetParameterValue("NowDate", PublicFunction.DateFormat(DateTime2String_Date(DateTime.Now), MainForm.SDateFormat))
        MPReport.SetParameterValue("NowTime", TimeFormat(DateTime2String_Time(DateTime.Now), MainForm.sTimeFormat))

        ' The cursor is restored before the modal viewer opens; the viewer and the report are
        ' disposed once it closes, and focus returns to the button.
        Me.Cursor = Cursors.Default
        Dim reportForm As ReportViewForm = New ReportViewForm(MPReport)

        reportForm.ShowDialog()
        reportForm.Dispose()
        MPReport.Dispose()
        PB_OK.Focus()

    End Sub

#Region "按鈕外觀"

    ''' <summary>
    ''' Hovering shows the Select image, which MouseUp also returns to after an ordinary release.
    ''' </summary>
    Private Sub PB_OK_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PB_OK.MouseEnter
        Me.PB_OK.Image = My.Resources.Button_OK_Select
    End Sub

    Private Sub PB_OK_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_OK.MouseDown
        ' The pressed image stays until MouseUp or MouseLeave replaces it.
        Me.PB_OK.Image = My.Resources.Button_OK_Enter
    End Sub

    Private Sub PB_OK_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_OK.MouseUp
        ' After a click the flag is cleared and the plain image is shown; any other release
        ' returns to the hover image.
        If bIsShowMessageBox = True Then
            bIsShowMessageBox = False
            Me.PB_OK.Image = My.Resources.Button_OK
        Else
            Me.PB_OK.Image = My.Resources.Button_OK_Select
        End If
    End Sub

    Private Sub PB_OK_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PB_OK.MouseLeave
        ' Leaving always restores the plain image, whatever state the flag is in.
        Me.PB_OK.Image = My.Resources.Button_OK
    End Sub

#End Region


End Class
