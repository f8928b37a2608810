''' <summary>
''' Shows the third step of a clear-data sequence: a message label, a title and Back/Next picture
''' buttons. Clicks on the buttons are turned into the rtEvent_Button event, so the host decides
''' what each step does. setMessage swaps the screen into a result view by showing one message in
''' navy or red and hiding the buttons and title, and reLoadUI brings back the original step text
''' and the controls. The buttons' images change on mouse enter, down, up and leave to give hover
''' and pressed feedback.
''' </summary>
Public Class UC_ClearMeterRecord
    ''' <summary>
    ''' Set by a Next click and read by the Next MouseUp handler, so the button returns to its plain
    ''' image after a click instead of staying highlighted.
    ''' </summary>
    Dim bIsShowMessageBox As Boolean

    ''' <summary>
    ''' The argument tells listeners which button was pressed: True for Next, False for Back.
    ''' </summary>
    Friend Delegate Sub returnEvent(ByVal bIsNext As Boolean)

    Friend Event rtEvent_Button As returnEvent

    Public Sub New()
        InitializeComponent()

    End Sub

    ''' <summary> 2. 設定
    ''' 設定msg的內容和顏色
    ''' </summary>
    Private Sub UC_ClearMeterRecord_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Starts with the default step prompt in navy, the same state that reLoadUI restores
        ' later.
        lb_MSG.ForeColor = System.Drawing.Color.Navy
        lb_MSG.Text = MainForm.Default.rm.GetString("ClearData_Step3")

        setToolTip()

    End Sub

    Private Sub setToolTip()
        TT_ClearMeterRecord.SetToolTip(PB_Back, MainForm.Default.rm.GetString("Button_Back"))
        TT_ClearMeterRecord.SetToolTip(PB_Next, MainForm.Default.rm.GetString("Button_Next"))
    End Sub


    ''' <summary>設定 t文字內容
    ''' 
    ''' </summary>
    ''' <param name="sMessage">要顯示的文字</param>
    ''' <param name="bOK">顏色. true:navy; false:red</param>
    Friend Sub setMessage(sMessage As String, bOK As Boolean)
        ' With bOK False the text turns red; the buttons and title are hidden either way, so only
        ' reLoadUI shows them again.
        lb_MSG.Text = sMessage
        If bOK Then
            lb_MSG.ForeColor = System.Drawing.Color.Navy
        Else
            lb_MSG.ForeColor = System.Drawing.Color.Red
        End If
        PB_Back.Visible = False
        PB_Next.Visible = False
        lb_Title.Visible = False
    End Sub

    Private Sub PB_Next_Click(sender As System.Object, e As System.EventArgs) Handles PB_Next.Click
        ' The flag is set before the event is raised, so it is already true when MouseUp runs,
        ' because WinForms raises Click before MouseUp.
        bIsShowMessageBox = True
        RaiseEvent rtEvent_Button(True)
    End Sub

    Private Sub PB_Next_MouseDown(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles PB_Next.MouseDown
        PB_Next.Image = My.Resources.Button_Next_Enter
    End Sub

    Private Sub PB_Next_MouseEnter(sender As System.Object, e As System.EventArgs) Handles PB_Next.MouseEnter
        PB_Next.Image = My.Resources.Button_Next_Select
    End Sub

    Private Sub PB_Next_MouseLeave(sender As System.Object, e As System.EventArgs) Handles PB_Next.MouseLeave
        PB_Next.Image = My.Resources.Button_Next
    End Sub

    Private Sub PB_Next_MouseUp(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles PB_Next.MouseUp
        ' After a click, MouseUp shows the plain image and clears the flag; a press that did not
        ' produce a click leaves the hover image instead.
        If bIsShowMessageBox = True Then
            bIsShowMessageBox = False
            PB_Next.Image = My.Resources.Button_Next
        Else
            PB_Next.Image = My.Resources.Button_Next_Select
        End If

    End Sub

    Private Sub PB_Back_Click(sender As System.Object, e As System.EventArgs) Handles PB_Back.Click
        RaiseEvent rtEvent_Button(False)
    End Sub

    Private Sub PB_Back_MouseDown(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles PB_Back.MouseDown
        PB_Back.Image = My.Resources.Button_Back_Enter
    End Sub

    Private Sub PB_Back_MouseEnter(sender As System.Object, e As System.EventArgs) Handles PB_Back.MouseEnter
        PB_Back.Image = My.Resources.Button_Back_Select
    End Sub

    Private Sub PB_Back_MouseLeave(sender As System.Object, e As System.EventArgs) Handles PB_Back.MouseLeave
        PB_Back.Image = My.Resources.Button_Back
    End Sub

    Private Sub PB_Back_MouseUp(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles PB_Back.MouseUp
        PB_Back.Image = My.Resources.Button_Back_Select
    End Sub

    Friend Sub reLoadUI()
        ' Undoes setMessage by resetting the title, the prompt and its navy colour, and showing
        ' the buttons and title again.
        lb_Title.Text = "Step3"
        lb_MSG.Text = MainForm.Default.rm.GetString("ClearData_Step3")
        lb_MSG.ForeColor = System.Drawing.Color.Navy

        PB_Back.Visible = True
        PB_Next.Visible = True
        lb_Title.Visible = True
    End Sub

End Class
