' Runs download, memory clearing, clock setting and model checks against a process compiled from
' metersim.c. Its pseudo-terminal is linked as ./COM7, so port 7 in the code under test opens it.
' xUnit builds a new instance per test: the constructor deletes user 1's readings and reloads the
' settings, each test starts its own meter process, and Dispose kills it and removes the link.
' Screens sit on one Form, private handlers are invoked by reflection, and Answers closes message
' boxes with OK and keeps their texts.
Imports System.Reflection
Imports TeldaLor.PcLink.Connection
Imports TeldaLor.PcLink.Meter

''' <summary>Download, clear memory and set clock against the meter stand-in (stubs/MeterSimulator) on COM7.</summary>
Public Class MeterTests
    Implements IClassFixture(Of TestDb), IDisposable

    Private Shared ReadOnly src As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/MeterSimulator"))
    ''' <summary>
    ''' A shared initializer, so gcc runs once, when the class is first used.
    ''' </summary>
    Private Shared ReadOnly sim As String = Build()
    Private ReadOnly host As New Form
    Private ReadOnly answers As New Answers
    Private meter As Process

    Public Sub New(db As TestDb)
        ' Each test then counts only the readings it stores itself.
        PublicFunction.delMResultbyUserNo("1")
        TestDb.LoadUserSettings()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        StopMeter()
        answers.Dispose()
        host.Dispose()
    End Sub

    Private Shared Function Build() As String
        Dim exe As String = IO.Directory.CreateDirectory(src & "/build").FullName & "/metersim"
        Process.Start("gcc", $"-O2 -o ""{exe}"" ""{src}/metersim.c""").WaitForExit()
        Return exe
    End Function

    ''' <summary>Starts the stand-in as the model and links ./COM7 to its pseudo-terminal.</summary>
    Private Sub StartMeter(model As String, Optional subModel As Integer = 1, Optional users As Integer = 1)
        ' exec makes the shell become the meter program, so Kill stops the program itself. Its
        ' arguments are model, readings file, sub-model and user count.
        Dim si As New ProcessStartInfo("sh", $"-c 'exec ""{sim}"" {model} ""{src}/sample-readings.txt"" {subModel} {users} 2>/dev/null'") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        meter = Process.Start(si)
        ' The program's first output line is its pseudo-terminal path; -sfn replaces any COM7 link
        ' left in the working folder.
        Process.Start("ln", $"-sfn {meter.StandardOutput.ReadLine()} COM7").WaitForExit()
    End Sub

    Private Sub StopMeter()
        If meter Is Nothing Then Return
        ' Waiting for exit lets the terminal close before the link goes and before the next test
        ' starts another process. meter is cleared so that a second call returns at once, as in
        ' Dispose after a test that already stopped it.
        meter.Kill()
        meter.WaitForExit()
        meter = Nothing
        IO.File.Delete("COM7")
    End Sub

    Private Shared Function Run(target As Object, name As String, ParamArray args() As Object) As Object
        Return target.GetType.GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Function

    Private Shared Function Field(target As Object, name As String) As Object
        Return target.GetType.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    ''' <summary>Shows the screen and picks the meter on COM7 in its meter step, as UC_Meter reports a choice.</summary>
    Private Function Show(Of T As Control)(screen As T, step12 As String, meterId As String) As T
        host.Controls.Add(screen)
        host.Show()
        ' A WithEvents field is stored in a backing field with a leading underscore, which is why
        ' MeterTaskHost's meter step is found as "_step12".
        Dim s As UC_Step12 = Field(screen, step12)
        Run(s, "SelectMeter", meterId, False, PublicFunction.getMeterNo(meterId))
        Run(s, "SelectMeterConnect", True, 7)
        Return screen
    End Function

    Private Shared Function Stored(type As Integer) As Integer
        Return PublicFunction.findData_MResult($" where UserNo = 1 and PParasType = {type}").Rows.Count
    End Function

    <Theory>
    <InlineData("4238", "TD4238", 0, 5)>
    <InlineData("3128", "TD3128", 1, 3)>
    <InlineData("1261", "TD1261", 2, 3)>
    Public Sub DownloadListsReadingsSavedThenExistAndStoresThemOnce(model As String, meterId As String, type As Integer, n As Integer)
        StartMeter(model)
        Dim w As UC_DownLoad = Show(New UC_DownLoad("User1"), "Tab1_uc_Step12", meterId)
        Run(w, "PB_Next_Click", Nothing, EventArgs.Empty)
        Dim step3 As UC_Download_Step3 = Field(w, "download_step3")
        step3.CBox1.Text = "10"
        ' The first download stores the n readings and lists each as saved. Downloading again
        ' lists them as existing and leaves n stored, so nothing is stored twice.
        For Each state In {"SSaved", "SExist"}
            Run(w, "PB_Next_Click", Nothing, EventArgs.Empty)
            Assert.Equal(Enumerable.Repeat(MainForm.rm.GetString(state), n), step3.DGView1.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(5).Value)))
            Assert.Equal(n, Stored(type))
        Next
        ' Across both downloads only one message box opens, the connection one.
        Assert.Equal({MainForm.rm.GetString("Msg_ComOK")}, answers.Messages)
    End Sub

    ''' <summary>Thirteen control-solution readings (slot type 3): all stored, none listed.</summary>
    <Fact>
    Public Sub DownloadOfOnlyUnlistedReadingsStoresThemAndListsNone()
        Dim t As New DataTable
        For Each c In "MDate MTime PParasType PParasSubType PValue1 PValue2 PValue3 PMeterSlotType PAPSlot SMPType SValue1 PMeasuredStatus SMeasuredStatus UserNo MeterNo SaveDTime".Split(" "c) : t.Columns.Add(c) : Next
        For i As Integer = 1 To 13
            ' Thirteen values fill MDate through SMeasuredStatus, with PMeterSlotType 3; UserNo,
            ' MeterNo and SaveDTime are left empty.
            t.Rows.Add($"2026/11/{i:00} 07:{i:00} 0 0 100 0 0 3 0 0 0 0 0".Split(" "c))
        Next
        Dim step3 As New UC_Download_Step3
        host.Controls.Add(step3)
        host.Show()
        step3.UpdateCombox("TD4238")
        step3.ShowData(t)
        Assert.Equal(0, step3.DGView1.RowCount)
        Assert.Equal(13, Stored(0))
    End Sub

    <Fact>
    Public Sub DownloadFromAMeterThatNoLongerAnswersSaysSoAndStoresNothing()
        StartMeter("4238")
        Dim w As UC_DownLoad = Show(New UC_DownLoad("User1"), "Tab1_uc_Step12", "TD4238")
        Run(w, "PB_Next_Click", Nothing, EventArgs.Empty)
        ' The meter stops after the connection step, so the download step finds no answer.
        StopMeter()
        Dim step3 As UC_Download_Step3 = Field(w, "download_step3")
        step3.CBox1.Text = "10"
        Run(w, "PB_Next_Click", Nothing, EventArgs.Empty)
        Assert.Equal(MainForm.rm.GetString("Msg_ComError"), answers.Messages.Last)
        Assert.False(step3.DGView1.Visible)
        Assert.Equal(0, Stored(0))
    End Sub

    <Fact>
    Public Sub ClearMemoryEmptiesTheMeter()
        StartMeter("4238")
        Dim h As MeterTaskHost = Show(New MeterTaskHost(UC_Step12.setMode.clearMeterRecord), "_step12", "TD4238")
        ' Next on the meter step raises rtEvent_Button, which connects and swaps in the
        ' clear-memory control.
        Run(Field(h, "_step12"), "PB_Next_Click", Nothing, EventArgs.Empty)
        Dim clear As UC_ClearMeterRecord = Field(h, "_clearRecord")
        Run(clear, "PB_Next_Click", Nothing, EventArgs.Empty)
        Assert.Equal(MainForm.rm.GetString("Main_ClearMeterOK"), clear.lb_MSG.Text)
        Dim pc As New PCLinkLib_Connect, dt As DataTable = Nothing
        Assert.True(pc.Connect2Meter(7, "TD4238", False, 0))
        ' A fresh connection finds no readings: DownLoad returns False and its no-data box is the
        ' only message, since the clear reports in lb_MSG instead.
        Assert.False(pc.DownLoad(1, 10, dt, "TD4238"))
        Assert.Equal({MainForm.rm.GetString("Msg_NoDataInMeter")}, answers.Messages)
    End Sub

    <Fact>
    Public Sub SetClockGivesTheMeterThePcTime()
        StartMeter("4238")
        Dim pc As New PCLinkLib_Connect
        Assert.True(pc.Connect2Meter(7, "TD4238", False, 0))
        ' A fixed 2020 time is set first, so a clock near now afterwards can only come from the
        ' host.
        Assert.True(pc.setTime(#1/2/2020 3:04:00 AM#, "TD4238"))
        Dim h As MeterTaskHost = Show(New MeterTaskHost(UC_Step12.setMode.setMeterTime), "_step12", "TD4238")
        Run(Field(h, "_step12"), "PB_Next_Click", Nothing, EventArgs.Empty)
        Assert.Equal({MainForm.rm.GetString("Main_SetMeterTimeOK")}, answers.Messages)
        Dim m As New GenBgmMeter(New RS232Connection("COM7", BaudRateType.BaudRate19200))
        Assert.True(m.Connect())
        ' The host sets DateTime.Now, so the clock read back lies within the two minutes before
        ' this check.
        Assert.InRange(m.GetDateTime(), Now.AddMinutes(-2), Now)
        m.Disconnect()
    End Sub

    ''' <summary>The model read from the meter must be the one chosen; the Td4243/Td4222 drivers are not asked.</summary>
    <Theory>
    <InlineData("TD4238", True)>
    <InlineData("TD4253", False)>
    <InlineData("TD1261", False)>
    <InlineData("TD4243", True)>
    Public Sub ConnectChecksTheMeterModel(meterId As String, found As Boolean)
        StartMeter("4238")
        Dim port As Integer = 0
        ' The program answers as a 4238. The chosen ID TD4243 is also accepted, TD4253 and TD1261
        ' are not, and port comes back as 7 either way.
        Assert.Equal(found, New PCLinkLib_Connect().Connect2Meter(7, meterId, False, port))
        Assert.Equal(7, port)
    End Sub

    <Fact>
    Public Sub Meter3261EDownloadsBothUsers()
        StartMeter("3261", 5, 2)
        Dim pc As New PCLinkLib_Connect, dt As DataTable = Nothing
        Assert.True(pc.Connect2Meter(7, "TD3261", False, 0))
        Assert.True(pc.DownLoad(1, 50, dt, "TD3261"))
        ' Sub-model 5 with two users; the 16 rows come from both users' memories in one download.
        Assert.Equal(16, dt.Rows.Count)
        Assert.Empty(answers.Messages)
    End Sub

    ''' <summary>A TD3261 is searched for at 115200 baud, the rate it needs.</summary>
    <Fact>
    Public Sub Meter3261IsProbedAt115200()
        StartMeter("3261", 5, 2)
        Dim rate As FieldInfo = GetType(PCLinkLib_Connect).GetField("connectBaudRateType", BindingFlags.NonPublic Or BindingFlags.Static)
        ' The rate is shared, so it is reset to BaudNone, and the value read afterwards is the one
        ' this connection chose.
        rate.SetValue(Nothing, BaudRateType.BaudNone)
        Assert.True(New PCLinkLib_Connect().Connect2Meter(7, "TD3261", False, 0))
        Assert.Equal(BaudRateType.BaudRate115200, rate.GetValue(Nothing))
    End Sub
End Class
