' Drives the User profile screen on a shown host form: the fields and the target grid are filled,
' the private save handler runs, answers records the messages, and a freshly built screen shows
' what was stored. The conversion tests switch My.Settings units, or the current profile row, for
' one check and then put them back.
Imports System.Reflection

''' <summary>The User profile screen: edit, save, reopen; refusals; and the unit conversions it rests on.</summary>
Public Class UserProfileTests
    Implements IClassFixture(Of TestDb), IDisposable

    ''' <summary>
    ''' Shown in the constructor, so each screen that Open adds gets its handles and load code.
    ''' </summary>
    Private ReadOnly host As New Form
    Private ReadOnly answers As New Answers
    Private ReadOnly settings As Global.Teldalor.My.MySettings = Global.Teldalor.My.MySettings.Default

    Public Sub New(db As TestDb)
        host.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        answers.Dispose()
        host.Dispose()
    End Sub

    ''' <summary>
    ''' A new screen reads the stored profile again, which the reopen check relies on.
    ''' </summary>
    Private Function Open() As UserProfile
        host.Controls.Clear()
        Dim p As New UserProfile
        host.Controls.Add(p)
        Return p
    End Function

    Private Shared Function Grid(p As UserProfile) As DataGridView
        Return CType(GetType(UserProfile).GetField("_dataGridView1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(p), DataGridView)
    End Function

    Private Shared Sub Save(p As UserProfile)
        GetType(UserProfile).GetMethod("PB_Save_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(p, {Nothing, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub ProfileSavedIsShownAgainWhenReopened()
        Dim p As UserProfile = Open()
        ' The apostrophe checks that a quote in the name survives the save and the reload.
        p.TB_UserName.Text = "Ann O'Neil"
        p.DTP_Birthday.Value = #5/6/1975#
        p.TB_Height.Text = "165.5"
        p.TB_Weight.Text = "58.2"
        ' Row 0 is the glucose target: column 1 is the lower bound and column 2 the upper, which
        ' is read back as TargetBG_U.
        Grid(p)(1, 0).Value = "80"
        Grid(p)(2, 0).Value = "150"
        Save(p)
        Assert.Equal({MainForm.rm.GetString("SoftwareSet_SaveOK")}, answers.Messages)
        p = Open()
        ' Escaped slashes keep the birthday text fixed whatever the culture's date separator is.
        Assert.Equal({"Ann O'Neil", "1975/05/06", "165.5", "58.2", "80", "150"},
                     {p.TB_UserName.Text, p.DTP_Birthday.Value.ToString("yyyy\/MM\/dd"), p.TB_Height.Text, p.TB_Weight.Text, Grid(p)(1, 0).Value, Grid(p)(2, 0).Value})
        Assert.Equal("150", PublicFunction.dr_Now_UserProfile("TargetBG_U").ToString)
    End Sub

    ''' <summary>An empty ID, or a lower target above the upper, is refused with its message and nothing is saved.</summary>
    <Theory>
    <InlineData("Msg_NotEmpty", "", "70")>
    <InlineData("MSG_Upper_Lower", "User1", "300")>
    Public Sub SaveIsRefused(key As String, id As String, lower As String)
        Dim p As UserProfile = Open()
        p.TB_UserID.Text = id
        ' The weight 99 marks a save, so the stored weight must not become 99.
        p.TB_Weight.Text = "99"
        Grid(p)(1, 0).Value = lower
        Save(p)
        Assert.Equal({MainForm.rm.GetString(key)}, answers.Messages)
        Assert.NotEqual(99.0, CDbl(PublicFunction.getUserProfile_ALL.Rows(0)("Weight")))
    End Sub

    ''' <summary>Height and weight as shown in each unit and back to the stored cm and kg.</summary>
    <Theory>
    <InlineData(PublicFunction.UnitType.cm, PublicFunction.UnitType.kg, 170.0F, 70.0F, 170.0F, 170.0F, 70.0F)>
    <InlineData(PublicFunction.UnitType.Feet_Inch, PublicFunction.UnitType.bounds, 170.0F, 70.0F, 5.0F, 6.0F, 154.3244F)>
    Public Sub HeightAndWeightConvertByTheChosenUnits(hUnit As Integer, wUnit As Integer, cm As Single, kg As Single, shownH As Single, shownH2 As Single, shownW As Single)
        Dim keep() As Integer = {settings.SHeightUnit, settings.SWeightUnit}
        settings.SHeightUnit = hUnit : settings.SWeightUnit = wUnit
        Try
            ' In cm, both height functions return 170; in feet/inch, 170 cm is about 66.93 inches,
            ' shown as 5 feet and 6 whole inches.
            Assert.Equal({shownH, shownH2}, {PublicFunction.chFormValue_Height_Feet(cm), PublicFunction.chFormValue_Height_Inch(cm)})
            Assert.Equal(shownW, PublicFunction.chFormValue_Weight(kg), 3)
            ' Going back from 5 feet 6 inches gives 152.4 + 15.24 = 167.64, not 170, because the
            ' shown inches dropped about 0.93.
            Assert.Equal(If(hUnit = PublicFunction.UnitType.cm, cm, 167.64F), PublicFunction.chDBValue_Height(shownH, shownH2), 2)
            Assert.Equal(kg, PublicFunction.chDBValue_Weight(shownW), 2)
        Finally
            settings.SHeightUnit = keep(0) : settings.SWeightUnit = keep(1)
        End Try
    End Sub

    ''' <summary>Targets shown in the display unit and turned back to the stored unit when saved.</summary>
    <Theory>
    <InlineData(GetDBData.MeasureType.Glucose, "GlucoseUnit", PublicFunction.UnitType.mmolL, "5.6", "100.8")>
    <InlineData(GetDBData.MeasureType.Thermo, "SThermoUnit", PublicFunction.UnitType.F, "97.7", "365")>
    <InlineData(GetDBData.MeasureType.BP_Sys, "SBPUnit", PublicFunction.UnitType.Kpa, "16.0", "120")>
    Public Sub TargetsConvertBetweenShownAndStoredUnits(type As Integer, setting As String, unit As Integer, shown As String, stored As String)
        Dim keep As Object = settings(setting)
        settings(setting) = unit
        Try
            ' Rounded to one decimal before comparing: 5.6 × 18 = 100.8, (97.7 − 32) × 5 / 9 =
            ' 36.5 stored as 365, and 16.0 kPa at about 7.5 mmHg each gives 120.
            Assert.Equal(stored, Math.Round(Single.Parse(PublicFunction.ValueChangeByUnit(type, shown)), 1).ToString)
            Dim col As String = PublicFunction.getUserProfileLoAndUp(type, True)
            Dim old As Object = PublicFunction.dr_Now_UserProfile(col)
            ' The stored target is put into the current profile row and then read back in the
            ' display unit; the old value is restored right after the check.
            PublicFunction.dr_Now_UserProfile(col) = stored
            Assert.Equal(shown, PublicFunction.getUserProfil_TargerRange(type, True))
            PublicFunction.dr_Now_UserProfile(col) = old
        Finally
            settings(setting) = keep
        End Try
    End Sub
End Class
