' Shows the current user's BG-type measurement results in a grid and exports them to a text file.
' Apply_Data reads the filter controls of BgDataCondition1, builds a where clause for
' findData_MResult and refills BGDataGridView1 with formatted rows. The load event, the query
' button and the closing of the edit dialog all call it. Export first re-runs the query with the
' grid hidden, then reads the grid cells back to build the file, so the file matches the current
' conditions. The bIsShowMessageBox flag links the query and export handlers to the MouseUp
' handlers, which then show the plain button image.
Imports System.IO

Public Class BGDataList
    ''' <summary>
    ''' Set True when a message box was shown or an export attempt finished. The PB_OK and PB_Export
    ''' MouseUp handlers consume it once, showing the plain button image instead of the hover image.
    ''' </summary>
    Private bIsShowMessageBox As Boolean
    Dim sExFName As String = ""
    Dim sDelimiter As String = Chr(9) '畫面上分隔符號為tab
    Dim UserID As String = ""      ' 腳色
    Dim UserName As String = "" ' 姓名
    'Export File Head
    Dim hUserID, hUserName, hDate, hTime, hParasType, hValue, hValue2, hSlot, hNote As String

    ''' <summary>
    ''' Caches the current profile's UserID and UserName, which the export writes as the first two
    ''' fields of every data line. dr_Now_UserProfile must already hold a row before this form is
    ''' built.
    ''' </summary>
    Public Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        UserID = dr_Now_UserProfile.Item("UserID").ToString
        UserName = dr_Now_UserProfile.Item("UserName").ToString
    End Sub
    ' Control load
    Private Sub BGDataList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' 載入Condition資料
        BgDataCondition1.addComboBoxData()

        ' default data
        Apply_Data(True)
        l_ExportStatus.Visible = False
        ' 設定共同按鈕的Tooltip
        setToolTip()
    End Sub
    ' 設定共同按鈕的Tooltip
    Private Sub setToolTip()
        TT_BGDataList.SetToolTip(PB_OK, MainForm.Default.rm.GetString("Button_Query"))
        TT_BGDataList.SetToolTip(PB_Export, MainForm.Default.rm.GetString("Button_Export"))
    End Sub
    ' 填入資料
    ' return 是否成功
    Private Function Apply_Data(ByVal bShow As Boolean) As Boolean
        ' Cleared at the start of each run, so only a failed date check in this call leaves it
        ' True for the button's MouseUp.
        bIsShowMessageBox = False

        Me.Focus()
        BGDataGridView1.Rows.Clear()

        ' Condition Data
        Dim dtSearchDateBegin, dtSearchDateEnd As Date
        Dim iSlot As Integer

        Dim sSearchCmd As String ' DB查詢條件

        Dim dtDate As Date
        Dim sTime, sParasType, sValue, sSValue, sSlot, sNote As String

        ' 檢查Condition設定
        If CShort(BgDataCondition1.CB_Date_Range.SelectedValue) <> DateRange.All Then
            ' Checked only when a concrete range is chosen. On failure the grid rows are already
            ' cleared but the old columns stay, and False tells the export to stop.
            If checkTimeRange(BgDataCondition1.DTP_BGFrom.Value.Date, BgDataCondition1.DTP_BGTo.Value.Date) = False Then
                MessageBox.Show(MainForm.Default.rm.GetString("DateRangeWrong"), MainForm.APP_Title)
                bIsShowMessageBox = True
                Return False
            End If
        End If

        ' 設定鼠標狀態
        Me.Cursor = Cursors.WaitCursor
        ' Columns are rebuilt on every run, so the header texts follow the resource strings loaded
        ' at that moment.
        BGDataGridView1.Rows.Clear()
        BGDataGridView1.Columns.Clear()

        ' 顯示選擇
        BGDataGridView1.Visible = bShow

        dtSearchDateBegin = BgDataCondition1.DTP_BGFrom.Value.Date
        dtSearchDateEnd = BgDataCondition1.DTP_BGTo.Value.Date
        ' MeterSlotType.All skips the slot filter below, and any other value is matched against
        ' PMeterSlotType.
        iSlot = CInt(BgDataCondition1.SlotComboBox1.ComboBox1.SelectedValue)

        'Export File Head
        hUserID = MainForm.Default.rm.GetString("UserProfile_UserID")
        hUserName = MainForm.Default.rm.GetString("UserName")
        hDate = MainForm.Default.rm.GetString("Date")
        hTime = MainForm.Default.rm.GetString("Time")
        hParasType = MainForm.Default.rm.GetString("Parameter_Type")
        hValue = MainForm.Default.rm.GetString("DownLoad_DataGridView_Value")
        hValue2 = MainForm.Default.rm.GetString("MPShow_HCT")
        hSlot = MainForm.Default.rm.GetString("AcPcGen")
        hNote = MainForm.Default.rm.GetString("Note")

        ' 設定資料顯示欄目
        BGDataGridView1.Columns.Add("MR_Date", hDate)
        BGDataGridView1.Columns.Add("MR_Time", hTime)
        BGDataGridView1.Columns.Add("MR_ParameterType", hParasType)
        BGDataGridView1.Columns.Add("MR_Value1", hValue)
        BGDataGridView1.Columns.Add("MR_Value2", hValue2)
        BGDataGridView1.Columns.Add("slot", hSlot)
        ' Hidden column keeps the raw PMeterSlotType number beside its translated text in slot, so
        ' the raw number travels with the row passed to BGResultEditForm.
        BGDataGridView1.Columns.Add("slotVlue", "")
        BGDataGridView1.Columns("slotVlue").Visible = False
        BGDataGridView1.Columns.Add("MR_Note", hNote)
        ' 設定顯示格式
        BGDataGridView1.Columns("MR_Date").DefaultCellStyle.Format = MainForm.sDateFormat

        ' 查詢測量資料的DB條件設定

        sSearchCmd = " where UserNo = " & dr_Now_UserProfile.Item("UserNo").ToString & " and (PParasType = 3 or PParasType = " & CInt(ParasType.BG) & ")"

        ' 排除不是所選的MP Type
        If CShort(BgDataCondition1.cb_MP_Type.SelectedValue) <> 99 Then
            ' Any MP type other than 99 filters on its converted subtype. 99 matches the subtypes
            ' converted from 0 and 1 only.
            sSearchCmd &= " and PParasSubType = " & DB_MP_Convert2_DLL(CShort(BgDataCondition1.cb_MP_Type.SelectedValue))
        Else
            sSearchCmd &= " and (PParasSubType = " & DB_MP_Convert2_DLL(0) & " or PParasSubType = " & DB_MP_Convert2_DLL(1) & ")"
        End If

        If CShort(BgDataCondition1.CB_Date_Range.SelectedValue) <> DateRange.All Then
            ' Dates are compared as the strings from DateTime2String_Date, inclusive at both ends,
            ' so that string format has to sort in date order for the range to hold.
            sSearchCmd += " and MDate >= '" + DateTime2String_Date(dtSearchDateBegin) + "'" _
                       + " and MDate <= '" + DateTime2String_Date(dtSearchDateEnd) + "'"
        End If

        ' 排除不是所選的Slot
        If iSlot <> MeterSlotType.All Then sSearchCmd &= " and PMeterSlotType = " & CInt(BgDataCondition1.SlotComboBox1.ComboBox1.SelectedValue)

        ' Empty-slot records are excluded whatever slot was selected. The row loop checks the same
        ' condition again before adding.
        sSearchCmd &= " and PMeterSlotType != " & CInt(PMeterSlotType.empty)

        ' Newest first: for two results on the same day at 08:00 and 20:00, the 20:00 one is
        ' listed on top.
        sSearchCmd += " Order by MDate Desc,MTime Desc"



        ' 放入 DataGridView
        Dim dt As System.Data.DataTable
        ' When findData_MResult returns Nothing, the grid keeps only its headers and the function
        ' still returns True.
        dt = findData_MResult(sSearchCmd)
        If dt IsNot Nothing Then
            For Each row As DataRow In dt.Rows
                sTime = String.Empty
                sParasType = String.Empty
                sValue = String.Empty
                sSValue = String.Empty
                sSlot = String.Empty
                sNote = String.Empty


                ' The per-row strings are reset above, so a status matching none of the branches
                ' leaves an empty cell instead of the previous row's text.
                dtDate = string2DateTime_Date(row("MDate").ToString)
                sTime = TimeFormat(row("MTime").ToString, MainForm.sTimeFormat)
                sParasType = getParasTypeName(CShort(row("PParasType")), CShort(row("PParasSubType")))

                'Pressure & Pulse
                If CShort(row("PMeasuredStatus")) = MPMeasuredStatus.Success Then
                    ' 壓力值分：正常/低值/高值
                    sValue = MP_Value(row("MeterNo").ToString, row("PParasSubType").ToString, row("PValue1"), CShort(row("PParasType").ToString))
                ElseIf CShort(row("PMeasuredStatus")) = MPMeasuredStatus.Low Then
                    sValue = MainForm.Default.rm.GetString("Meter_display_low")
                ElseIf CShort(row("PMeasuredStatus")) = MPMeasuredStatus.Hi Then
                    sValue = MainForm.Default.rm.GetString("Meter_display_Hi")
                End If

                ' The secondary value uses SMPType and SValue1 but still formats with the primary
                ' PParasType. Any status other than Success, Low or Hi leaves the cell empty.
                If CShort(row("SMeasuredStatus")) = MPMeasuredStatus.Success Then
                    sSValue = MP_Value(row("MeterNo").ToString, row("SMPType").ToString, row("SValue1"), CShort(row("PParasType").ToString))
                ElseIf CShort(row("SMeasuredStatus")) = MPMeasuredStatus.Low Then
                    sSValue = MainForm.Default.rm.GetString("Meter_display_low")
                ElseIf CShort(row("SMeasuredStatus")) = MPMeasuredStatus.Hi Then
                    sSValue = MainForm.Default.rm.GetString("Meter_display_Hi")
                Else
                    sSValue = String.Empty
                End If

                'Pressure source
                sSlot = MeterSlotType2Lang(CShort(row("PMeterSlotType")))

                'Note
                sNote = row("Note").ToString

                If CShort(row("PMeterSlotType")) <> PMeterSlotType.empty Then
                    BGDataGridView1.Rows.Add(dtDate, sTime, sParasType, sValue, sSValue, sSlot, row("PMeterSlotType").ToString, sNote)
                    ' Tag carries AutoNo so the row can be traced back to its record. Rows.Count -
                    ' 1 is the row just added.
                    BGDataGridView1.Rows(BGDataGridView1.Rows.Count - 1).Tag = row("AutoNo").ToString
                    BGDataGridView1.Rows(BGDataGridView1.Rows.Count - 1).Resizable = DataGridViewTriState.False
                End If
            Next

            ' 數量超過 16筆時，調整 Gridview 高度
            If My.Settings.SLang = MainForm.enumLanguage.English Then
                ' Grows the grid to show 16 rows plus the header: with a 25-pixel header and
                ' 22-pixel rows, the height becomes 25 + 22 * 16 = 377. Fewer rows keep the
                ' designer height.
                If dt.Rows.Count >= 16 Then
                    BGDataGridView1.Size = New Size(BGDataGridView1.Size.Width, BGDataGridView1.ColumnHeadersHeight + BGDataGridView1.Rows(0).Height * 16)
                End If
            ElseIf My.Settings.SLang = 12 Then
                ' Same sizing for the language setting value 12. Rows(0) exists here because every
                ' table row already passed the query's non-empty slot filter.
                If dt.Rows.Count >= 16 Then
                    BGDataGridView1.Size = New Size(BGDataGridView1.Size.Width, BGDataGridView1.ColumnHeadersHeight + BGDataGridView1.Rows(0).Height * 16)
                End If
            End If
            'Search Data Done
        End If
        ' 設定鼠標狀態
        Me.Cursor = Cursors.Default

        Return True
    End Function
    Private Sub BGDataGridView1_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles BGDataGridView1.CellDoubleClick
        ' Only data rows open the editor. A header double-click, with RowIndex -1, skips it.
        If e.RowIndex >= 0 Then
            Dim editForm As New BGResultEditForm(BGDataGridView1.Rows(e.RowIndex))
            editForm.ShowDialog()
        End If
        ' The list is re-queried after every double-click, header included, so changes made in the
        ' dialog appear.
        Apply_Data(True)
    End Sub

    Private Sub PB_OK_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PB_OK.MouseEnter
        PB_OK.Image = My.Resources.Button_OK_Select
    End Sub

    Private Sub PB_OK_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_OK.MouseDown
        PB_OK.Image = My.Resources.Button_OK_Enter
    End Sub

    Private Sub PB_OK_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_OK.MouseUp
        ' When the flag is set, the plain image is shown once and the flag cleared. Otherwise the
        ' hover image returns after the press.
        If bIsShowMessageBox Then
            bIsShowMessageBox = False
            PB_OK.Image = My.Resources.Button_OK
            Return
        End If
        PB_OK.Image = My.Resources.Button_OK_Select
    End Sub

    Private Sub PB_OK_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PB_OK.MouseLeave
        PB_OK.Image = My.Resources.Button_OK
    End Sub

    Private Sub PB_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PB_OK.Click
        ' Moving focus off the date pickers before querying keeps their values from changing
        ' during the run.
        BgDataCondition1.Label3.Focus()
        l_ExportStatus.Visible = False
        Apply_Data(True)
        PB_OK.Focus()
    End Sub

    Private Sub PB_Export_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PB_Export.Click
        'Prevent DateTimePicker Label focus to avoid DateTimePicker value be changed
        BgDataCondition1.Label3.Focus()

        Dim sExportString As String = String.Empty
        Dim sSaveLine As String = String.Empty
        Try
            ' A bad date range stops here without a status message. Apply_Data has already set
            ' bIsShowMessageBox in that case.
            If Apply_Data(False) <> True Then
                Return
            End If


            Dim f As New Export
            If f.ShowDialog() = DialogResult.OK Then
                Dim i As Int16
                Dim b_csv As Boolean

                sExFName = f.tb_Path.Text
                ' A path containing .csv takes the tab-delimited branch with ="..." wrapped cells.
                ' A .txt path takes the comma branch.
                b_csv = sExFName.Contains(".csv")

                ' Only paths ending in .csv or .txt are written. A non-empty path shorter than
                ' four characters makes Substring throw, which the outer Catch reports as
                ' Export_Fail.
                If (sExFName <> "" AndAlso sExFName.Substring(sExFName.Length - 4, 4) = ".csv") OrElse (sExFName <> "" AndAlso sExFName.Substring(sExFName.Length - 4, 4) = ".txt") Then
                    If b_csv = False Then
                        ' Header and data lines carry nine fields in the same order: user ID, user
                        ' name, date, time, type, value, second value, slot text and note.
                        sDelimiter = ","
                        sSaveLine = hUserID + sDelimiter + hUserName + sDelimiter + hDate + sDelimiter + hTime + sDelimiter + hParasType + sDelimiter + hValue + sDelimiter + hValue2 + sDelimiter + hSlot + sDelimiter + hNote
                        sExportString += sSaveLine + Environment.NewLine
                        For i = 0 To BGDataGridView1.RowCount - 1
                            sSaveLine = String.Empty
                            sSaveLine += UserID + sDelimiter
                            sSaveLine += UserName + sDelimiter
                            ' The date is turned back into text through DateTime2String_Date and
                            ' DateFormat, so the file follows MainForm.sDateFormat rather than the
                            ' cell object.
                            sSaveLine += PublicFunction.DateFormat(DateTime2String_Date(CType(BGDataGridView1.Rows(i).Cells("MR_Date").Value, Date)), MainForm.sDateFormat) + sDelimiter
                            sSaveLine += BGDataGridView1.Rows(i).Cells("MR_Time").Value.ToString + sDelimiter
                            sSaveLine += BGDataGridView1.Rows(i).Cells("MR_ParameterType").Value.ToString.Trim + sDelimiter
                            sSaveLine += BGDataGridView1.Rows(i).Cells("MR_Value1").Value.ToString.Trim + sDelimiter
                            sSaveLine += BGDataGridView1.Rows(i).Cells("MR_Value2").Value.ToString.Trim + sDelimiter
                            sSaveLine += BGDataGridView1.Rows(i).Cells("slot").Value.ToString.Trim + sDelimiter
                            ' CRLF inside a note becomes a space, so each record stays on one
                            ' line.
                            sSaveLine += BGDataGridView1.Rows(i).Cells("MR_Note").Value.ToString.Trim.Replace(vbCrLf, " ")
                            sExportString += sSaveLine + Environment.NewLine
                        Next
                    Else
                        sDelimiter = vbTab
                        sSaveLine = hUserID + sDelimiter + hUserName + sDelimiter + hDate + sDelimiter + hTime + sDelimiter + hParasType + sDelimiter + hValue + sDelimiter + hValue2 + sDelimiter + hSlot + sDelimiter + hNote
                        sExportString += sSaveLine + Environment.NewLine
                        For i = 0 To BGDataGridView1.RowCount - 1
                            sSaveLine = String.Empty
                            ' Wrapping a value as ="..." makes a spreadsheet keep it as literal
                            ' text. The parameter type and second value are left unwrapped.
                            sSaveLine += "=" & Chr(34) & UserID & Chr(34) + sDelimiter
                            sSaveLine += "=" & Chr(34) & UserName & Chr(34) + sDelimiter
                            sSaveLine += "=" & Chr(34) & PublicFunction.DateFormat(DateTime2String_Date(CType(BGDataGridView1.Rows(i).Cells("MR_Date").Value, Date)), MainForm.sDateFormat) & Chr(34) + sDelimiter
                            sSaveLine += "=" & Chr(34) & BGDataGridView1.Rows(i).Cells("MR_Time").Value.ToString & Chr(34) + sDelimiter
                            sSaveLine += BGDataGridView1.Rows(i).Cells("MR_ParameterType").Value.ToString.Trim + sDelimiter
                            sSaveLine += "=" & Chr(34) & BGDataGridView1.Rows(i).Cells("MR_Value1").Value.ToString.Trim & Chr(34) + sDelimiter
                            sSaveLine += BGDataGridView1.Rows(i).Cells("MR_Value2").Value.ToString.Trim + sDelimiter
                            sSaveLine += "=" & Chr(34) & BGDataGridView1.Rows(i).Cells("slot").Value.ToString.Trim & Chr(34) + sDelimiter
                            ' This branch ends each data line with a delimiter after the note,
                            ' unlike the comma branch.
                            sSaveLine += "=" & Chr(34) & BGDataGridView1.Rows(i).Cells("MR_Note").Value.ToString.Trim.Replace(vbCrLf, " ") & Chr(34) + sDelimiter
                            sExportString += sSaveLine + Environment.NewLine
                        Next
                    End If
                    Try
                        ' The whole text is built in memory and then written at once. False
                        ' overwrites any existing file, and Encoding.Unicode writes UTF-16 with a
                        ' byte-order mark.
                        Using writer As StreamWriter = New StreamWriter(sExFName, False, System.Text.Encoding.Unicode, 512)
                            writer.Write(sExportString)
                        End Using
                        l_ExportStatus.Visible = True
                        l_ExportStatus.Text = MainForm.Default.rm.GetString("Export_OK")
                    Catch ioex As IOException
                        ' Compares the low 16 bits of the HRESULT with 32. That code gets the
                        ' Export_ErrMsg text in brackets, and other I/O errors get the plain
                        ' failure text.
                        If (System.Runtime.InteropServices.Marshal.GetHRForException(ioex) And 65535) = 32 Then
                            l_ExportStatus.Visible = True
                            l_ExportStatus.Text = MainForm.Default.rm.GetString("Export_Fail") + "( " + MainForm.Default.rm.GetString("Export_ErrMsg") + " )"
                        Else
                            l_ExportStatus.Visible = True
                            l_ExportStatus.Text = MainForm.Default.rm.GetString("Export_Fail")
                        End If
                    Catch ex As Exception
                        l_ExportStatus.Visible = True
                        l_ExportStatus.Text = MainForm.Default.rm.GetString("Export_Fail")
                    End Try
                Else
                    ' A path with any other extension ends with the same failure label as an
                    ' error.
                    l_ExportStatus.Visible = True
                    l_ExportStatus.Text = MainForm.Default.rm.GetString("Export_Fail")
                End If
            Else
                ' Cancelling the Export dialog is also reported as Export_Fail.
                l_ExportStatus.Visible = True
                l_ExportStatus.Text = MainForm.Default.rm.GetString("Export_Fail")
            End If

        Catch ex As Exception
            l_ExportStatus.Visible = True
            l_ExportStatus.Text = MainForm.Default.rm.GetString("Export_Fail")
        End Try
        ' Reached after every export attempt, including a cancelled one, so the next MouseUp on
        ' PB_Export shows the plain image.
        bIsShowMessageBox = True
        PB_Export.Focus()
    End Sub

    Private Sub PB_Export_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_Export.MouseDown
        PB_Export.Image = My.Resources.Button_AddNew_Enter
    End Sub

    Private Sub PB_Export_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PB_Export.MouseEnter
        PB_Export.Image = My.Resources.Button_AddNew_Select
    End Sub

    Private Sub PB_Export_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PB_Export.MouseLeave
        PB_Export.Image = My.Resources.Button_AddNew
    End Sub

    Private Sub PB_Export_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_Export.MouseUp
        ' Same one-shot reset as PB_OK_MouseUp, using the AddNew images.
        If bIsShowMessageBox Then
            bIsShowMessageBox = False

            PB_Export.Image = My.Resources.Button_AddNew

            Return
        End If
        PB_Export.Image = My.Resources.Button_AddNew_Select
    End Sub
End Class
