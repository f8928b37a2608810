''' <summary>
''' Runs a step-by-step download from a meter inside panel1, with the current step kept in iStep and
''' acted on by Step_function. Step 1 shows a UC_Step12 selector; Next moves to step 2, which reads
''' the selected connection, tests it, saves the working port and swaps in a UC_Download_Step3 view.
''' Next from there runs step 4, which downloads the chosen number of records and shows them. The
''' view then drops back to step 3 so the user can download again. Back goes to step 1, and the
''' button images follow iStep.
''' </summary>
Public Class UC_DownLoad
    Inherits System.Windows.Forms.UserControl

    Dim iCOM_Port As Integer

    Dim bMultiUser As Boolean

    ''' <summary>
    ''' Built once in the constructor and kept, so step 1 re-adds this same instance rather than
    ''' creating a new one.
    ''' </summary>
    Dim Tab1_uc_Step12 As Teldalor.UC_Step12

    Dim Minfo As UC_Step12.SelectMeterConnectInfo
    Dim download_step3 As UC_Download_Step3
    Dim PCL_Connect As New PCLinkLib_Connect

    ''' <summary>
    ''' Between clicks this is normally 1 or 3, because step 2 moves on to 3 and steps 4 and 5 end
    ''' at 3.
    ''' </summary>
    Private iStep As Integer = 1
    Private sMeterID As String = ""

    Public Sub New(ByVal userID As String)
        InitializeComponent()

        ' The selector runs in download mode and fills panel1 until step 2 replaces it.
        Tab1_uc_Step12 = New UC_Step12(UC_Step12.setMode.download)
        Tab1_uc_Step12.Dock = DockStyle.Fill
        panel1.Controls.Add(Tab1_uc_Step12)

        iStep = 1
    End Sub

    Private Sub UC_DownLoad_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        setToolTip()
        Step_function(iStep)
    End Sub

    Private Sub setToolTip()
        toolTip1.SetToolTip(PB_Back, MainForm.Default.rm.GetString("Button_Back"))
        toolTip1.SetToolTip(PB_Next, MainForm.Default.rm.GetString("Button_Next"))
    End Sub

    Private Sub PB_Next_Click(sender As System.Object, e As System.EventArgs) Handles PB_Next.Click
        iStep += 1
        Step_function(iStep)
    End Sub

    Private Sub PB_Back_Click(sender As System.Object, e As System.EventArgs) Handles PB_Back.Click
        ' From the resting step 3, this gives 2, and the second branch then lowers it to 1. A
        ' value of 4 (reached from 5) is also sent to 1, so Back always returns to the selector.
        iStep -= 1
        If iStep = 4 Then
            iStep = 1
        ElseIf iStep = 2 Then
            iStep -= 1
        End If

        Step_function(iStep)
    End Sub

    Private Sub PB_Next_MouseDown(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles PB_Next.MouseDown
        ' The images depend on the step: steps 1 and 2 use the Next artwork, and step 3 and later
        ' use the Down artwork, matching the image that step 2 sets after a good connection.
        Select Case iStep
            Case 1, 2
                PB_Next.Image = My.Resources.Button_Next_Enter
            Case 3, 4
                PB_Next.Image = My.Resources.Button_Down_Enter
        End Select

    End Sub

    Private Sub PB_Next_MouseEnter(sender As System.Object, e As System.EventArgs) Handles PB_Next.MouseEnter
        Select Case iStep
            Case 1, 2
                PB_Next.Image = My.Resources.Button_Next_Select
            Case 3
                PB_Next.Image = My.Resources.Button_Down_Select
            Case 4
            Case Else
                PB_Next.Image = My.Resources.Button_Down_Select
        End Select
    End Sub

    Private Sub PB_Next_MouseLeave(sender As System.Object, e As System.EventArgs) Handles PB_Next.MouseLeave
        Select Case iStep
            Case 1, 2
                PB_Next.Image = My.Resources.Button_Next
            Case 3, 4, 5
                PB_Next.Image = My.Resources.Button_Down
        End Select
    End Sub

    Private Sub PB_Next_MouseUp(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles PB_Next.MouseUp
        Select Case iStep
            Case 1, 3, 4
            Case 2
                PB_Next.Image = My.Resources.Button_Next_Select
            Case 5
                PB_Next.Image = My.Resources.Button_Down_Select
        End Select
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


    Private Sub Step_function(ByVal [Step] As Integer)
        ' The step is stored first so that recursive calls, such as Step_function(1) on a
        ' connection error, leave iStep at the step that actually ran.
        iStep = [Step]

        If [Step] = 1 Then
            PB_Next.Image = My.Resources.Button_Next
            PB_Next.Visible = True
            PB_Next.Enabled = True
            PB_Back.Visible = False
            toolTip1.SetToolTip(PB_Next, MainForm.Default.rm.GetString("Button_Next"))
        ElseIf [Step] = 2 Then
        ElseIf [Step] = 3 Then
        ElseIf [Step] = 4 Then
            PB_Back.Visible = True
        End If

        Select Case [Step]
            Case 1
                ' Returning to step 1 discards the step-3 view; step 2 builds a new one each time
                ' a connection succeeds.
                panel1.Controls.Remove(download_step3)
                If download_step3 IsNot Nothing Then download_step3.Dispose()
                panel1.Controls.Add(Tab1_uc_Step12)

                Tab1_uc_Step12.reload()
            Case 2
                Minfo = Tab1_uc_Step12.getConnectInfo
                sMeterID = Minfo.sMeterID
                iCOM_Port = Minfo.iCOM_Port
                ' A port of -1 from the selector means no usable COM port, so the user is sent
                ' back to step 1 without trying to connect.
                If iCOM_Port = -1 Then
                    MessageBox.Show(MainForm.Default.rm.GetString("Msg_ComError"), MainForm.APP_Title)
                    Step_function(1)
                    Exit Sub
                End If
                bMultiUser = Minfo.bMultiUser

                Dim iSuccessfulPort As Integer = 0
                Dim bConnected As Boolean = TestConnectMeter(Minfo.bisCable, iSuccessfulPort)

                If bConnected = True Then
                    ' The port that actually answered replaces the selected one before the
                    ' connection info is saved to the current user profile.
                    Minfo.iCOM_Port = iSuccessfulPort
                    PublicFunction.update_Now_UserProfile_MeterConnectInfo(Minfo)

                    MessageBox.Show(MainForm.Default.rm.GetString("Msg_ComOK"), MainForm.APP_Title)

                    download_step3 = New UC_Download_Step3
                    panel1.Controls.Remove(Tab1_uc_Step12)
                    panel1.Controls.Add(download_step3)
                    download_step3.Dock = DockStyle.Fill

                    download_step3.UpdateCombox(sMeterID)

                    PB_Next.Image = My.Resources.Button_Down
                    PB_Back.Visible = True
                    PB_Next.Enabled = True
                    PB_Next.Text = MainForm.Default.rm.GetString("Download")

                    toolTip1.SetToolTip(PB_Next, MainForm.Default.rm.GetString("Download"))

                    ' Moves iStep from 2 to 3 so that the next Next click runs the download in
                    ' step 4.
                    iStep += 1
                Else
                    MessageBox.Show(MainForm.Default.rm.GetString("Msg_ComError"), MainForm.APP_Title)
                    Step_function(1)
                End If

            Case 3

            Case 4
                ' A count of 0 shows a message and drops iStep back to 3, so the user can pick a
                ' count and press Next again.
                Dim iDownloadCount As Integer = download_step3.DownloadCount

                download_step3.noShow_DGView()

                If iDownloadCount = 0 Then
                    MessageBox.Show(MainForm.Default.rm.GetString("Msg_NotEmpty"), MainForm.APP_Title)
                    iStep -= 1
                Else
                    ' On success, Step_function(5) sets iStep to 3. On failure the combo box is
                    ' refreshed and iStep also returns to 3. Either way another download can
                    ' follow.
                    Dim bOK As Boolean = downloadfromMeter(iDownloadCount) '進行下載動作
                    If bOK Then
                        Step_function(5)
                    Else
                        download_step3.UpdateCombox(sMeterID)
                        iStep -= 1
                    End If
                End If

            Case 5
                ' Step 5 is only reached from a successful download and just moves the step back
                ' to 3.
                iStep = 3
        End Select


    End Sub

    Private Function downloadfromMeter(ByVal DataNum As Integer) As Boolean
        Dim bDownloaded As Boolean = False
        Dim dtDownload As DataTable = Nothing
        ' In multi-user mode the stored user number from settings is sent to the meter; otherwise
        ' user number 1 is used.
        If bMultiUser = True Then
            bDownloaded = PCL_Connect.DownLoad(My.Settings.SUserNo, DataNum, dtDownload, sMeterID)
        Else
            bDownloaded = PCL_Connect.DownLoad(1, DataNum, dtDownload, sMeterID)
        End If

        ' dtDownload is only shown when the download reports success.
        If bDownloaded = True Then
            download_step3.ShowData(dtDownload)

        End If

        Return bDownloaded
    End Function

    Private Function TestConnectMeter(ByVal bIsCable As Boolean, ByRef Successful_Port As Integer) As Boolean
        ' The wait cursor covers the connect call, which blocks the UI thread.
        Me.Cursor = Cursors.WaitCursor
        Dim bConnected As Boolean = PCL_Connect.Connect2Meter(iCOM_Port, sMeterID, bIsCable, Successful_Port)
        ' The link is closed right after the test, because the connection is only a check that the
        ' meter answers; the download opens its own through PCL_Connect.
        PCL_Connect.DisConnect2Meter()

        Me.Cursor = Cursors.Default
        Return bConnected
    End Function


End Class
