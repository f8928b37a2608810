''' <summary>
''' Small progress window shown while readings are read from the meter.
''' </summary>
Public Class DownLoadState
    Inherits Form
    Friend WithEvents Label1 As New Label With {.Location = New Point(12, 12), .Size = New Size(296, 20)}
    Friend WithEvents ProgressBar1 As New ProgressBar With {.Location = New Point(12, 40), .Size = New Size(296, 23)}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        ControlBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(320, 76)
        Text = MainForm.APP_Title
        Controls.AddRange({Label1, ProgressBar1})
    End Sub

    ''' <summary>Shows text and moves the bar on by iStep, without passing its Maximum.</summary>
    Public Sub setContent(text As String, iStep As Integer)
        Label1.Text = text
        ProgressBar1.Value = Math.Min(ProgressBar1.Maximum, ProgressBar1.Value + iStep)
        Refresh()
    End Sub
End Class
