' Drives the main window through its menu buttons, found by their Tag key. Answers types into the
' InputBox and closes the message boxes each handler opens, and private fields are read by
' reflection. The fixture database holds one user, User1, and each test leaves it that way.
Imports System.Reflection

''' <summary>The main window on a first-start database: the user's name, adding, choosing and deleting users.</summary>
Public Class MainFormTests
    Implements IClassFixture(Of TestDb), IDisposable

    Private ReadOnly main As MainForm = MainForm.Default
    Private ReadOnly answers As New Answers

    Public Sub New(db As TestDb)
        main.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        answers.Dispose()
        main.Dispose()
    End Sub

    Private Function Field(Of T)(name As String) As T
        Return CType(GetType(MainForm).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(main), T)
    End Function

    ''' <summary>Presses a menu button; the dialogs it opens take the given replies in order.</summary>
    Private Sub Click(key As String, ParamArray replies() As Object)
        answers.Add(replies)
        Field(Of FlowLayoutPanel)("pnl_Menu").Controls.OfType(Of Button).First(Function(b) CStr(b.Tag) = key).PerformClick()
        ' By the time PerformClick returns, every modal dialog has been answered, so a reply still
        ' queued means the handler opened fewer dialogs than expected.
        Assert.Equal(0, answers.Pending)
    End Sub

    Private Function UserName() As String
        Return Field(Of Label)("lbl_UserName").Text
    End Function

    <Fact>
    Public Sub MainWindowOpensWithTheCurrentUsersName()
        Assert.Equal(MainForm.rm.GetString("UserName") & ": User1", UserName)
        Assert.Equal("User1", Field(Of ComboBox)("cb_User").Text)
    End Sub

    <Fact>
    Public Sub UserAddedIsChosenSwitchedToAndBackAndDeletedWithHisReadings()
        Click("Main_AddUser", "U2")
        Assert.Equal(2, PublicFunction.getUserCount)
        Dim no As String = PublicFunction.dr_Now_UserProfile("UserNo").ToString
        Assert.EndsWith(": U2", UserName)
        ' A reading for U2, so that the deletion is shown to remove the user's readings too.
        Dim r As DataRow = PublicFunction.findData_MResult(" where 0").NewRow
        r("UserNo") = no : r("MDate") = "2026/03/01" : r("MTime") = "08:00"
        Assert.True(New GetDBData().Insert2DB(r))
        Dim users As ComboBox = Field(Of ComboBox)("cb_User")
        ' Choosing a user in the combo box makes it the current profile and relabels the window.
        users.SelectedIndex = 0
        Assert.Equal("1", PublicFunction.dr_Now_UserProfile("UserNo").ToString)
        Assert.EndsWith(": User1", UserName)
        users.SelectedIndex = 1
        Assert.EndsWith(": U2", UserName)
        Click("Main_DelUser", DialogResult.Yes)
        Assert.Equal(1, PublicFunction.getUserCount)
        Assert.Equal(0, PublicFunction.findData_MResult(" where UserNo = " & no).Rows.Count)
        Assert.EndsWith(": User1", UserName)
    End Sub

    ''' <summary>An ID another user has, or a full user list, is refused with its message and adds no one.</summary>
    <Theory>
    <InlineData("Msg_UserIDExist", 5)>
    <InlineData("Main_MaxUser", 1)>
    Public Sub AddUserIsRefused(key As String, maxUsers As Short)
        Dim keep As Short = PublicFunction.MAX_User
        PublicFunction.MAX_User = maxUsers
        Try
            ' With room for five users, typing the existing ID User1 is refused. With a limit of
            ' one, the handler refuses before asking, so no reply is queued.
            Click("Main_AddUser", If(maxUsers > 1, {"User1"}, {}))
        Finally
            ' MAX_User is shared, so it is restored even if the click's assertion fails.
            PublicFunction.MAX_User = keep
        End Try
        Assert.Equal({MainForm.rm.GetString(key)}, answers.Messages)
        Assert.Equal(1, PublicFunction.getUserCount)
    End Sub
End Class
