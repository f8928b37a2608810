''' <summary>
''' Checks what TestDb leaves on first start: the database file exists, it holds exactly one user,
''' and that user, number 1, is the current one.
''' </summary>
Public Class StartTests
    Implements IClassFixture(Of TestDb)

    Private ReadOnly db As TestDb

    Public Sub New(db As TestDb)
        Me.db = db
    End Sub

    <Fact>
    Public Sub FirstStartCreatesTheDatabaseWithOneUser()
        Assert.True(IO.File.Exists(db.Path))
        Assert.Equal(1, PublicFunction.getUserCount())
        Assert.Equal("1", PublicFunction.dr_Now_UserProfile("UserNo").ToString)
    End Sub
End Class
