''' <summary>
''' Lets the user pick how many records to download from a meter, then lists the downloaded records
''' in a grid and saves the new ones to the database. UpdateCombox must run first with a meter ID.
''' It stores that ID and the meter number derived from it, which ShowData then uses for value
''' formatting and for the exists and save calls. DownloadCount turns the combo choice into a
''' number. ShowData clears and refills the grid row by row, saving each record that is not already
''' stored. noShow_DGView hides the grid again.
''' </summary>
Public Class UC_Download_Step3
    ''' <summary>
    ''' Set only by UpdateCombox; stays empty until that runs.
    ''' </summary>
    Dim sMeterID As String = ""
    ''' <summary>
    ''' Derived from the meter ID in UpdateCombox; ShowData relies on it for rounding, value text,
    ''' and the exists and save checks.
    ''' </summary>
    Dim sMeterNo As String = ""

    Private Sub UC_Download_Step3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The label text comes from the shared resource manager, so it follows the selected
        ' language.
        lb_DownloadCount.Text = MainForm.rm.GetString("DownLoad_Step3_Label")
    End Sub
    '更新 Combox1
    Friend Sub UpdateCombox(ByVal MeterID As String)
        sMeterID = MeterID '儲存
        sMeterNo = PublicFunction.getMeterNo(sMeterID) '設定  sMeterNo
        Me.CBox1.Items.Clear()
        Me.CBox1.Items.Add("1")
        Me.CBox1.Items.Add("5")
        Me.CBox1.Items.Add("10")
        ' The two listed meter IDs get only 1, 5 and 10; every other ID also gets 20, 30, 50, 100
        ' and the localized All entry.
        If MeterID = "TD1261" OrElse MeterID = "TD1119" Then
        Else
            Me.CBox1.Items.Add("20")
            Me.CBox1.Items.Add("30")
            Me.CBox1.Items.Add("50")
            Me.CBox1.Items.Add("100")
            Me.CBox1.Items.Add(MainForm.rm.GetString("RAll")) '顯示 All
        End If
        ' The grid stays hidden until ShowData fills it for the new meter.
        Me.DGView1.Visible = False '隱藏
    End Sub
    '選擇的下載筆數
    Friend Function DownloadCount() As Integer 'Return Data Download Count -- Meter
        ' Stays 0 when the box text is empty or only spaces.
        Dim iCount As Integer = 0
        ' Compares with the localized All text, so only the current language's string matches.
        If CBox1.Text = MainForm.rm.GetString("RAll") Then
            iCount = 2000 '最多2000筆
        ElseIf CBox1.Text.Trim <> "" Then
            ' Digits typed into the box also reach here, e.g. "25" gives 25; a digit string beyond
            ' the Int32 range makes Convert.ToInt32 throw.
            iCount = Convert.ToInt32(Me.CBox1.Text)
        End If
        Return iCount
    End Function
    '顯示Data Grid View 中的資料
    Friend Sub ShowData(ByVal DT As DataTable) 'Update Download Sum Count
        Dim IStr As String
        Dim PPTypeStr, PHTStr As String
        Dim TimeStr As String
        Dim StateStr As String
        Dim MDateValue As Date '20081106
        Dim NowTime As Date
        ' Clearing first stops rows from piling up over repeated calls; when DT is Nothing or
        ' empty, the grid is left empty and its visibility is unchanged.
        DGView1.Rows.Clear()
        If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
            '設定DataGridView
            DGView1.ReadOnly = True
            DGView1.AllowUserToAddRows = False
            DGView1.AllowUserToDeleteRows = False
            DGView1.RowHeadersVisible = False
            DGView1.ColumnCount = 6
            DGView1.Columns(0).Name = MainForm.rm.GetString("DownLoad_DataGridView_NO")
            DGView1.Columns(1).Name = MainForm.rm.GetString("Date")
            DGView1.Columns(2).Name = MainForm.rm.GetString("Time")
            DGView1.Columns(3).Name = MainForm.rm.GetString("DownLoad_DataGridView_Value")
            DGView1.Columns(4).Name = MainForm.rm.GetString("MPShow_HCT")
            DGView1.Columns(5).Name = MainForm.rm.GetString("DownLoad_DataGridView_State")
            DGView1.Columns(0).Width = 40
            DGView1.Columns(1).Width = 100
            DGView1.Columns(2).Width = 100
            ' Column 1 holds Date values, so this format string controls how they are shown.
            DGView1.Columns(1).DefaultCellStyle.Format = MainForm.sDateFormat
            DGView1.Visible = True

            ' Counts only rows whose slot type is not empty, so the number column skips empty
            ' slots.
            Dim ICount As Int32 = 0
            '逐行增加 寫入DataGridView
            Dim sSQLtime As String
            For Each dr As DataRow In DT.Rows
                '先增加資料庫

                NowTime = Date.Now
                ' Builds a zero-padded "year/month/day hour:minute:second" string from the clock
                ' on each pass, so rows saved in one call can carry different times.
                sSQLtime = NowTime.Year & "/" & NowTime.Month.ToString("00") & "/" & NowTime.Day.ToString("00") & " " & NowTime.Hour.ToString("00") & ":" & NowTime.Minute.ToString("00") & ":" & NowTime.Second.ToString("00")

                MDateValue = PublicFunction.string2DateTime_Date(dr("MDate").ToString) '20081106
                TimeStr = PublicFunction.TimeFormat(dr("MTime").ToString, MainForm.sTimeFormat) '資料庫是24小時制,先轉為要顯示的時制 -- 顯示處理
                ' Reset on every row so text from the previous record cannot carry over.
                PPTypeStr = ""
                PHTStr = ""
                StateStr = ""
                ' A type not matched here leaves PPTypeStr empty, so the row is still checked and
                ' saved below but never shown.
                Select Case Convert.ToInt16(dr("PParasType").ToString)
                    Case ParasType.MP ' -- meter pH, UA, BLD, mg/dL, UG
                        PPTypeStr = PublicFunction.getParasTypeName(Convert.ToInt16(dr("PParasType")), Convert.ToInt16(dr("PParasSubType"))) & ":" '項目
                        ' An unknown status replaces the whole string, including the item-name
                        ' prefix, with empty, which hides the row from the grid.
                        Select Case Convert.ToInt16(dr("PMeasuredStatus").ToString)
                            Case MPMeasuredStatus.Low '低於測量範圍
                                PPTypeStr &= MainForm.rm.GetString("Meter_display_low")
                            Case MPMeasuredStatus.Hi '高於測量範圍
                                PPTypeStr &= MainForm.rm.GetString("Meter_display_Hi")
                            Case MPMeasuredStatus.Success '正常資料
                                PPTypeStr &= PublicFunction.MP_Value(sMeterNo, dr("PParasSubType").ToString, dr("PValue1"), Convert.ToInt16(dr("PParasType").ToString))
                            Case Else
                                PPTypeStr = ""
                        End Select
                        PHTStr = ""
                        ' The secondary measurement fills the fifth column, using SMPType as its
                        ' subtype.
                        Select Case Convert.ToInt16(dr("SMeasuredStatus").ToString)
                            Case MPMeasuredStatus.Low '低於測量範圍
                                PHTStr &= MainForm.rm.GetString("Meter_display_low")
                            Case MPMeasuredStatus.Hi '高於測量範圍
                                PHTStr &= MainForm.rm.GetString("Meter_display_Hi")
                            Case MPMeasuredStatus.Success '正常資料
                                PHTStr &= PublicFunction.MP_Value(sMeterNo, dr("SMPType").ToString, dr("SValue1"), Convert.ToInt16(dr("PParasType").ToString))
                            Case Else
                                PHTStr = ""
                        End Select
                        ' Writes the time slot into the DataRow itself before the save step, so
                        ' the stored record carries it; only MP rows get this.
                        dr("PAPSlot") = PublicFunction.findTimeSlot(dr("MTime").ToString).ToString
                    Case ParasType.BP ' -- meter 血壓
                        ' Systolic and diastolic use the meter's rounding; pulse PValue3 is
                        ' appended as stored.
                        PPTypeStr = MainForm.rm.GetString("DataGridView_Sys") & ":" & _
                       PublicFunction.BPValueTransfer(Convert.ToSingle(dr("PValue1")), PublicFunction.getMeterRound(sMeterNo, Convert.ToInt16(dr("PParasType").ToString))) & " " & _
                       MainForm.rm.GetString("DataGridView_Dia") & ":" & _
                        PublicFunction.BPValueTransfer(Convert.ToSingle(dr("PValue2")), PublicFunction.getMeterRound(sMeterNo, Convert.ToInt16(dr("PParasType").ToString))) & " " & _
                        MainForm.rm.GetString("Pulse") & ":" & _
                        dr("PValue3")
                    Case ParasType.IRT ' -- meter 體溫
                        PPTypeStr = (PublicFunction.ThermoValueTransfer(Convert.ToSingle(dr("PValue1")), PublicFunction.getMeterRound(sMeterNo, Convert.ToInt16(dr("PParasType").ToString))).ToString)

                    ' Shows only the primary value, so PHTStr stays empty for these rows.
                    Case ParasType.Is2in1 ' -- CT-PRO
                        PPTypeStr = PublicFunction.getParasTypeName(Convert.ToInt16(dr("PParasType")), Convert.ToInt16(dr("PParasSubType"))) & ":" '項目
                        Select Case Convert.ToInt16(dr("PMeasuredStatus").ToString)
                            Case MPMeasuredStatus.Low '低於測量範圍
                                PPTypeStr &= MainForm.rm.GetString("Meter_display_low")
                            Case MPMeasuredStatus.Hi '高於測量範圍
                                PPTypeStr &= MainForm.rm.GetString("Meter_display_Hi")
                            Case MPMeasuredStatus.Success '正常資料
                                PPTypeStr &= PublicFunction.MP_Value(sMeterNo, dr("PParasSubType").ToString, dr("PValue1"), Convert.ToInt16(dr("PParasType").ToString))
                            Case Else
                                PPTypeStr = ""
                        End Select
                End Select
                ' Checks for the current user and meter number, so a record already stored is
                ' marked as existing and not inserted again.
                If PublicFunction.ifDataExist(dr, PublicFunction.dr_Now_UserProfile("UserNo").ToString, sMeterNo) Then '資料已存在
                    StateStr = MainForm.rm.GetString("SExist")
                Else '資料 不存在 加入 資料庫             
                    ' If the save returns False, StateStr stays empty and the row shows a blank
                    ' state.
                    If PublicFunction.AddRecoed2DB(dr, PublicFunction.dr_Now_UserProfile("UserNo").ToString, sMeterNo, sSQLtime) Then
                        StateStr = MainForm.rm.GetString("SSaved")
                    End If
                End If

                '-- 建立顯示資料 id - time-  PPTypeStr (Sys, Dia, Pulse)  Phone -  State   
                If Convert.ToInt32(dr("PMeterSlotType").ToString) <> PublicFunction.PMeterSlotType.empty Then
                    ' The counter rises before the PPTypeStr test, so a skipped row leaves a gap
                    ' in the numbering.
                    ICount += 1
                    IStr = ICount.ToString
                    If PPTypeStr <> "" Then
                        Me.DGView1.Rows.Add(IStr, MDateValue, TimeStr, PPTypeStr, PHTStr, StateStr) '新增一行
                        ' Rows.Count - 1 is the row just added.
                        Me.DGView1.Rows(Me.DGView1.Rows.Count - 1).Resizable = DataGridViewTriState.False '不可改變大小
                    End If


                End If
                ' Repaints after every record, so the grid updates while the loop runs.
                Me.DGView1.Refresh()
            Next

            If My.Settings.Default.SLang = MainForm.enumLanguage.English Then
                ' The height fits a header plus 13 rows, for example 24 + 24 * 13 = 336. It is
                ' based on the rows shown, not on DT's row count. Other languages keep the
                ' designer height.
                If Me.DGView1.Rows.Count >= 13 Then
                    Me.DGView1.Size = New Size(Me.DGView1.Size.Width, Me.DGView1.ColumnHeadersHeight + Me.DGView1.Rows(0).Height * 13)
                End If
            ElseIf My.Settings.Default.SLang = MainForm.enumLanguage.Chinese_Taiwan Then
                ' For Chinese the height fits a header plus 14 rows, e.g. 24 + 24 * 14 = 360; with
                ' fewer rows the current size is kept.
                If Me.DGView1.Rows.Count >= 14 Then
                    Me.DGView1.Size = New Size(Me.DGView1.Size.Width, Me.DGView1.ColumnHeadersHeight + Me.DGView1.Rows(0).Height * 14)
                End If
            End If
        End If
    End Sub '20090107

    Private Sub CBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CBox1.KeyPress
        ' Only digits and backspace (Chr(8)) get through; other keys are marked handled and never
        ' reach the box, which keeps letters away from DownloadCount's conversion.
        If ((e.KeyChar < "0"c OrElse e.KeyChar > "9"c) AndAlso e.KeyChar <> Chr(8)) Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Hides the grid without clearing its rows; the next ShowData call clears them.
    ''' </summary>
    Friend Sub noShow_DGView() 'kill DataGridView Visible
        Me.DGView1.Visible = False
    End Sub
End Class
