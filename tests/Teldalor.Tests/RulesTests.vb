''' <summary>The rules the start, user and settings jobs rest on.</summary>
Public Class RulesTests
    Implements IClassFixture(Of TestDb)

    Public Sub New(db As TestDb)
    End Sub

    ''' <summary>Each set bit of a Show mask, read from the right, lists its measurement; unnamed bits are skipped.</summary>
    <Theory>
    <InlineData("MPShow", 13, "0,2,3")>
    <InlineData("MPShow", 255, "0,1,2,3,4,5,6")>
    <InlineData("MPShow", 0, "")>
    <InlineData("BPShow", 1, "7")>
    Public Sub ShowMaskListsTheMeasurementsOfItsSetBits(name As String, mask As Integer, values As String)
        Dim row As DataRow = PublicFunction.dt_SoftSetting.Rows(0)
        Dim keep As Object = row(name)
        row(name) = mask
        Try
            Assert.Equal(values, String.Join(",", PublicFunction.getSoftwareSetting(name).Rows.Cast(Of DataRow).Select(Function(r) r("Value"))))
        Finally
            row(name) = keep
        End Try
    End Sub

    ''' <summary>A time belongs to the slot whose end it does not pass; ends are My.Settings' SlotTime1..7 (06:00 ... 20:00).</summary>
    <Theory>
    <InlineData("00:00", 1)>
    <InlineData("06:00", 1)>
    <InlineData("06:01", 2)>
    <InlineData("13:30", 5)>
    <InlineData("20:01", 8)>
    <InlineData("7", 0)>
    Public Sub TimeFallsInItsSlot(time As String, slot As Short)
        Assert.Equal(slot, PublicFunction.findTimeSlot(time))
    End Sub

    ''' <summary>A new user may not take any ID in use; an edited user may keep his own but not take another's.</summary>
    <Theory>
    <InlineData("User1", True, True)>
    <InlineData("User1", False, False)>
    <InlineData("Other", False, True)>
    <InlineData("Free", True, False)>
    Public Sub UserIDInUseIsFound(id As String, add As Boolean, exists As Boolean)
        If PublicFunction.getUserCount = 1 Then
            Dim dt As New DataTable
            dt.Columns.Add("Name") : dt.Columns.Add("Value")
            dt.Rows.Add("UserID", "'Other'")
            Assert.True(PublicFunction.addUserProfile(dt))
        End If
        PublicFunction.update_Now_UserProfile("1")
        Assert.Equal(exists, PublicFunction.checkUserIDExist(id, add))
    End Sub

    ''' <summary>Every language the program offers takes a number written with the decimal dot, as the profile's height is.</summary>
    <Fact>
    Public Sub EveryOfferedLanguageTakesTheDecimalDot()
        Dim settings As Global.Teldalor.My.MySettings = Global.Teldalor.My.MySettings.Default
        Dim keep As Integer = settings.SLang
        Try
            For Each r As DataRow In PublicFunction.dt_Lang.Rows
                settings.SLang = CInt(r("AutoNo"))
                Assert.True(PublicFunction.IsNumeric("165.5"), r("LangResName").ToString)
            Next
        Finally
            settings.SLang = keep
        End Try
    End Sub
End Class
