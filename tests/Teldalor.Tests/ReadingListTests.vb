' Tests the glucose reading list over the shared TestDb: newest-first listing; date, type and slot
' filters; a note edited through BGResultEditForm; export through the Export dialog; and refusal
' of a reversed date range. The constructor seeds five readings once, guarded by user 2's row,
' since each test gets a new instance but the database persists. Dialogs opened by a handler are
' acted on by a Timer that polls for them, and the handlers themselves are called by reflection.
Imports System.Reflection

''' <summary>The Reading list (BGDataList) on the data layer: filter, edit a note, export.</summary>
Public Class ReadingListTests
    Implements IClassFixture(Of TestDb), IDisposable

    Private ReadOnly host As New Form
    Private ReadOnly list As BGDataList
    Private ReadOnly answer As New Timer With {.Interval = 50}

    Public Sub New(db As TestDb)
        If PublicFunction.findData_MResult(" where UserNo = 2").Rows.Count = 0 Then
            Add(1, "2026/03/01", "08:00", 0, 110, 1, "a")
            Add(1, "2026/03/05", "19:30", 0, 150, 2, "b")
            ' Subtype 7 and slot 1: the type filter drops this row and the AC filter keeps it.
            Add(1, "2026/03/05", "07:00", 7, 12, 1, "")
            Add(1, "2026/04/01", "12:00", 0, 98, 0, "c")
            ' User 2's reading on the same day, which no list of user 1's may show.
            Add(2, "2026/03/05", "09:00", 0, 200, 1, "other")
        End If
        ' The list fills on creation, as the first test reads it before any query.
        list = New BGDataList
        host.Controls.Add(list)
        host.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        answer.Dispose()
        host.Dispose()
    End Sub

    Private Shared Sub Add(user As Integer, d As String, t As String, subType As Integer, v As Integer, slot As Integer, note As String)
        Dim r As DataRow = PublicFunction.findData_MResult(" where 0").NewRow
        r("UserNo") = user : r("MeterNo") = 1 : r("MDate") = d : r("MTime") = t : r("PParasType") = 0
        r("PParasSubType") = subType : r("PValue1") = v : r("PMeterSlotType") = slot : r("Note") = note
        Assert.True(New GetDBData().Insert2DB(r))
    End Sub

    Private Function Run(handler As String, ParamArray args() As Object) As Object
        Return GetType(BGDataList).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(list, args)
    End Function

    ''' <summary>Acts on the next modal dialog of type T once the handler under test opens it.</summary>
    Private Sub OnDialog(Of T As Form)(act As Action(Of T))
        ' The handler stops the timer before acting, so the action runs once. It must be set up
        ' before the handler under test runs, because that handler's dialog blocks until closed.
        AddHandler answer.Tick, Sub()
                                    Dim f As T = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(x) x.Modal)
                                    If f Is Nothing Then Return
                                    answer.Stop()
                                    act(f)
                                End Sub
        answer.Start()
    End Sub

    Private Function Shown() As String()
        ' The date uses the cell's formatted value and the time its raw value.
        Return list.BGDataGridView1.Rows.Cast(Of DataGridViewRow).Select(Function(r) $"{r.Cells("MR_Date").FormattedValue} {r.Cells("MR_Time").Value}").ToArray
    End Function

    Private Sub SetRange(dFrom As Date, dTo As Date)
        ' Only sets the controls; the list is queried again by PB_OK_Click, PB_Export_Click or
        ' Apply_Data.
        list.BgDataCondition1.CB_Date_Range.SelectedValue = PublicFunction.DateRange.Userdefine
        list.BgDataCondition1.DTP_BGTo.Value = dTo
        list.BgDataCondition1.DTP_BGFrom.Value = dFrom
    End Sub

    <Fact>
    Public Sub ListShowsOwnReadingsNewestFirstAndEachFilterNarrowsIt()
        ' User 1's four readings by date and then time, newest first; user 2's reading is not
        ' listed.
        Assert.Equal({"2026/04/01 12:00", "2026/03/05 19:30", "2026/03/05 07:00", "2026/03/01 08:00"}, Shown())
        Dim c As BGDataCondition = list.BgDataCondition1
        SetRange(#3/2/2026#, #3/31/2026#)
        Run("PB_OK_Click", Nothing, EventArgs.Empty)
        Assert.Equal({"2026/03/05 19:30", "2026/03/05 07:00"}, Shown())
        ' Glucose keeps the subtype 0 reading at 19:30 and drops the subtype 7 one.
        c.cb_MP_Type.SelectedValue = CStr(PublicFunction.DB_MPType.Glucose)
        Run("PB_OK_Click", Nothing, EventArgs.Empty)
        Assert.Equal({"2026/03/05 19:30"}, Shown())
        ' Index 0 clears the type filter; AC then keeps the slot 1 reading at 07:00.
        c.cb_MP_Type.SelectedIndex = 0
        c.SlotComboBox1.ComboBox1.SelectedValue = CInt(PublicFunction.MeterSlotType.AC)
        Run("PB_OK_Click", Nothing, EventArgs.Empty)
        Assert.Equal({"2026/03/05 07:00"}, Shown())
    End Sub

    <Fact>
    Public Sub NoteEditedFromTheListIsShownAndStored()
        OnDialog(Of BGResultEditForm)(Sub(f)
                                           ' A quote and a comma, characters that a stored or
                                           ' exported note must keep.
                                           f.tb_Note.Text = "after 'run', tired"
                                           f.bt_Save.PerformClick()
                                       End Sub)
        ' Row 0 is the newest reading, 2026/04/01 12:00; its Tag holds the AutoNo that reads it
        ' back.
        Run("BGDataGridView1_CellDoubleClick", list.BGDataGridView1, New DataGridViewCellEventArgs(0, 0))
        Dim row As DataGridViewRow = list.BGDataGridView1.Rows(0)
        Assert.Equal("after 'run', tired", row.Cells("MR_Note").Value)
        Assert.Equal("after 'run', tired", PublicFunction.findData_MResult(" where AutoNo = " & row.Tag.ToString).Rows(0)("Note"))
    End Sub

    ''' <summary>.csv: tab-separated, values kept as text by ="..."; .txt: comma-separated, unquoted.</summary>
    <Theory>
    <InlineData(".csv", "=""User1""|=""User1""|=""2026/03/05""|=""19:30""|Glucose|=""150 mg/dL""||=""After meal""|=""b""|")>
    <InlineData(".txt", "User1,User1,2026/03/05,19:30,Glucose,150 mg/dL,,After meal,b")>
    Public Sub ExportWritesTheListedReadings(ext As String, firstReading As String)
        ' The extension chosen picks the export format.
        Dim path As String = IO.Path.GetTempFileName() & ext
        SetRange(#3/1/2026#, #3/31/2026#)
        OnDialog(Of Export)(Sub(f)
                                f.tb_Path.Text = path
                                f.bt_OK.PerformClick()
                            End Sub)
        Run("PB_Export_Click", Nothing, EventArgs.Empty)
        Dim lines() As String = IO.File.ReadAllLines(path)
        IO.File.Delete(path)
        Assert.Equal(MainForm.rm.GetString("Export_OK"), list.Controls.Find("l_ExportStatus", True)(0).Text)
        ' A header plus user 1's three March readings.
        Assert.Equal(4, lines.Length)
        ' The header has nine fields in either format; the .csv reading lines also end with a tab,
        ' as the expected text shows.
        Assert.Equal(9, lines(0).Split(If(ext = ".csv", ControlChars.Tab, ","c)).Length)
        Assert.Equal(firstReading.Replace("|", vbTab), lines(1))
        ' The date is the third field; Trim strips the =" and " wrapping of the .csv form.
        Assert.Equal({"2026/03/05", "2026/03/01"}, {lines(2), lines(3)}.Select(Function(l) l.Split(","c, ControlChars.Tab)(2).Trim("="c, """"c)))
    End Sub

    <Theory>
    <InlineData(1, False)>
    <InlineData(0, True)>
    Public Sub RangeStartingAfterItsEndIsRefusedWithDateRangeWrong(startAfterEnd As Integer, accepted As Boolean)
        Dim msg As String = Nothing
        OnDialog(Of Form)(Sub(f)
                              msg = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
                              f.Close()
                          End Sub)
        ' A start one day after the end is refused; a single day, 3/5, is accepted and lists user
        ' 1's two readings of that day.
        SetRange(#3/5/2026#.AddDays(startAfterEnd), #3/5/2026#)
        Assert.Equal(accepted, Run("Apply_Data", True))
        Assert.Equal(If(accepted, Nothing, MainForm.rm.GetString("DateRangeWrong")), msg)
        ' A refused range leaves no rows.
        Assert.Equal(If(accepted, 2, 0), list.BGDataGridView1.RowCount)
    End Sub
End Class
