' Drives the Software settings screen and its meter panel on one shown host form, pressing save
' through the private handler and checking the messages answers records, My.Settings, the stored
' profile row and what a newly built screen shows. Every setting is copied in the constructor,
' then written back and saved in Dispose, so no change reaches other classes. Changes to the
' shared settings row or to the SupportUnit table are undone in Finally blocks.
Imports System.Reflection

''' <summary>The Software settings screen with its meter panel: choices saved, the program relabelled, kept after a restart.</summary>
Public Class SoftwareSetTests
    Implements IClassFixture(Of TestDb), IDisposable

    Private ReadOnly host As New Form
    Private ReadOnly answers As New Answers
    Private ReadOnly settings As Global.Teldalor.My.MySettings = Global.Teldalor.My.MySettings.Default

    Private ReadOnly kept As New Dictionary(Of String, Object)

    Public Sub New(db As TestDb)
        For Each p As Configuration.SettingsProperty In settings.Properties
            kept(p.Name) = settings(p.Name)
        Next
        ' Screens need a shown parent so that their handles and load code exist; Open reuses this
        ' form.
        host.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        answers.Dispose()
        host.Dispose()
        For Each k In kept
            settings(k.Key) = k.Value
        Next
        ' Saving after the restore rewrites the stored settings that the save click may have
        ' changed.
        settings.Save()
        ' Runs only after the settings are restored, so the relabelling works from the restored
        ' values rather than the test's.
        MainForm.Default.setLocalResource("1")
    End Sub

    Private Function Open() As SoftwareSet
        ' Clearing first keeps a single screen on the host; a new SoftwareSet reads settings and
        ' database afresh, which the restart check relies on.
        host.Controls.Clear()
        Dim s As New SoftwareSet
        host.Controls.Add(s)
        Return s
    End Function

    Private Shared Function Grid(s As SoftwareSet, name As String) As DataGridView
        Return CType(GetType(SoftwareSet).GetField("_" & name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(s), DataGridView)
    End Function

    ''' <summary>The combo cells get the shown text of the chosen item, as Mono's grid commits it.</summary>
    <Fact>
    Public Sub SettingsSavedRelabelTheProgramAndStayAfterRestart()
        Dim s As SoftwareSet = Open()
        Dim personal As DataGridView = Grid(s, "DGV_personal")
        personal(1, 0).Value = "繁體中文"
        personal(1, 1).Value = "feet/inch"
        personal(1, 3).Value = "MM/dd/yyyy"
        Grid(s, "dataGridView1")(1, 0).Value = " mmol/L"
        Dim m As UC_Meter = s.Controls.OfType(Of UC_Meter).First
        m.CB_Meter.SelectedItem = "TD-3128"
        ' Index 1 is the second user, stored as SUserNo 2.
        m.cb_UserNo.SelectedIndex = 1
        GetType(SoftwareSet).GetMethod("PB_Save_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(s, {Nothing, EventArgs.Empty})
        Assert.Equal({"Saved successfully."}, answers.Messages)
        ' The same screen is relabelled at once: its grid heading switches to the new language and
        ' label1 shows today in the new format.
        Assert.Equal({"語言", Date.Today.ToString("MM\/dd\/yyyy")}, {Grid(s, "DGV_personal")(0, 0).Value, s.label1.Text})
        Assert.Equal({2, 1024, 2, 2, 17, 2}, {settings.SLang, settings.SHeightUnit, settings.DateFormat, settings.GlucoseUnit, settings.SMeter, settings.SUserNo})
        Dim p As DataRow = PublicFunction.getUserProfile_ALL.Rows(0)
        ' The save also writes the same codes into the current profile's columns.
        Assert.Equal({"2", "1024", "2", "2", "17", "2"}, {"LanguageNo", "HeightUnit", "Date_Format", "GlucoseUnit", "MeterNo", "MeterUserNo"}.Select(Function(c) p(c).ToString))
        s = Open()
        personal = Grid(s, "DGV_personal")
        personal.CurrentCell = personal(1, 1)
        personal.CurrentCell = personal(1, 0)
        ' After reopening, the combo cells hold the stored codes as values, while their formatted
        ' values are the shown texts.
        Assert.Equal({"2", "1024", "2"}, {0, 1, 3}.Select(Function(i) personal(1, i).Value.ToString))
        Assert.Equal({"feet/inch", "MM/dd/yyyy", " mmol/L"}, {personal(1, 1).FormattedValue, personal(1, 3).FormattedValue, Grid(s, "dataGridView1")(1, 0).FormattedValue})
        Assert.Equal({"TD-3128", "使用者 2"}, {s.Controls.OfType(Of UC_Meter).First.CB_Meter.Text, s.Controls.OfType(Of UC_Meter).First.cb_UserNo.Text})
    End Sub

    ''' <summary>With Bluetooth the only connection offered, its single row lists the ports (a port
    ''' COM98 is linked for the test) and is saved as Bluetooth with the chosen port.</summary>
    <Fact>
    Public Sub BluetoothOnlyListsThePortsAndSavesTheChosenOne()
        Dim shown As Object = PublicFunction.dt_SoftSetting.Rows(0)("ConWayShow")
        PublicFunction.dt_SoftSetting.Rows(0)("ConWayShow") = 2
        ' Links a device entry numbered 98 to /dev/null, replacing any old link, so the port list
        ' has an entry 98 to choose.
        Process.Start("ln", "-sfn /dev/null /dev/ttyUSB98").WaitForExit()
        Try
            Dim m As UC_Meter = Open().Controls.OfType(Of UC_Meter).First
            m.cb_Conway.SelectedIndex = 0
            Assert.True(m.cb_comport.Visible)
            m.cb_comport.SelectedValue = 98
            ' Name/Value rows for the profile: ConWay is a quoted literal, and the port is a bare
            ' number.
            Dim p As DataTable = m.getParameter
            Assert.Equal({"'1'", "98"}, {"ConWay", "MeterComPort"}.Select(Function(n) p.Select($"Name = '{n}'")(0)("Value").ToString))
        Finally
            IO.File.Delete("/dev/ttyUSB98")
            PublicFunction.dt_SoftSetting.Rows(0)("ConWayShow") = shown
        End Try
    End Sub

    ''' <summary>Runs a statement through the program's own GetDBData.Exec.</summary>
    Private Shared Sub Sql(text As String)
        ' Exec is private and static, so it is called by reflection with an empty parameter array.
        GetType(GetDBData).GetMethod("Exec", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {text, New Object() {}})
    End Sub

    ''' <summary>A shown measure type with no supported units gets no row; the types after it keep theirs.</summary>
    <Fact>
    Public Sub TypeWithoutUnitsLeavesTheLaterTypesTheirRows()
        Sql("delete from SupportUnit where MeasureType = 1")
        Try
            ' The other three types keep their rows, in order.
            Assert.Equal({"Glucose", "Blood Pressure", "Temperature"}, Grid(Open(), "dataGridView1").Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(0).Value))
        Finally
            ' Puts a type 1 unit back so that later screens in this class see one again.
            Sql("insert into SupportUnit values (1, 'mmol/L', '2')")
        End Try
    End Sub

    ''' <summary>With no measure type shown the unit grid has no row, and the other settings still save.</summary>
    <Fact>
    Public Sub SettingsSaveWithNoMeasureTypeShown()
        Dim row As DataRow = PublicFunction.dt_SoftSetting.Rows(0)
        Dim keep() As Object = {row("MPShow"), row("BPShow"), row("IRTShow")}
        ' A zero mask lists no measurement, so no type is shown.
        row("MPShow") = 0 : row("BPShow") = 0 : row("IRTShow") = 0
        Try
            Dim s As SoftwareSet = Open()
            Assert.Equal(0, Grid(s, "dataGridView1").RowCount)
            GetType(SoftwareSet).GetMethod("PB_Save_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(s, {Nothing, EventArgs.Empty})
            Assert.Equal({"Saved successfully."}, answers.Messages)
        Finally
            row("MPShow") = keep(0) : row("BPShow") = keep(1) : row("IRTShow") = keep(2)
        End Try
    End Sub
End Class
