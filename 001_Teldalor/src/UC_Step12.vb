' Wizard step that hosts a UC_Meter control and records the meter and connection the user picks
' through its rtEvent_MeterID and rtEvent_CONNECT events. The constructor's mode decides how
' UC_Meter is built and whether a Next button is offered at all. In the setMeterTime and
' clearMeterRecord modes, picking a meter checks through PublicFunction whether the operation is
' offered for that meter ID, and shows either Next or an error label. Clicking Next raises
' rtEvent_Button(True). The owner can then call getConnectInfo to read the stored selection.
Partial Public Class UC_Step12

    ''' <summary>
    ''' Snapshot of the stored selection, built by getConnectInfo.
    ''' </summary>
    Structure SelectMeterConnectInfo
        Public sMeter_AutoNo As String
        Public sMeterID As String
        Public bisCable As Boolean
        Public iCOM_Port As Integer
        Public bMultiUser As Boolean
        Public iMeterUserNo As Integer
    End Structure
    Public Enum setMode
        setMeterTime
        clearMeterRecord
        download
        softsetting
    End Enum

    ''' <summary>
    ''' Set by a Next click and cleared by the next MouseUp, which then shows the plain Next image
    ''' instead of the hover image.
    ''' </summary>
    Private bIsShowMessageBox As Boolean
    Dim Meter_AutoNo As String
    Dim MeterID As String
    Dim MultiUser As Boolean
    Dim iCOM_Port As Integer
    Dim uc_Meter As UC_Meter
    Private currentMode As setMode
    Private bisCable As Boolean
    Sub New(ByVal MODE As setMode)
        InitializeComponent()

        currentMode = MODE
        ' setMeterTime and clearMeterRecord draw the meter control in navy, and the other modes
        ' draw it in white.
        If MODE = setMode.setMeterTime OrElse MODE = setMode.clearMeterRecord Then
            uc_Meter = New UC_Meter(False, Color.Navy, MODE)
        Else
            uc_Meter = New UC_Meter(False, Color.White, MODE)
        End If

        AddHandler uc_Meter.rtEvent_MeterID, AddressOf SelectMeter
        AddHandler uc_Meter.rtEvent_CONNECT, AddressOf SelectMeterConnect
        ' UC_Meter sits just below Lab_Step2, shifted 15 px left, at a fixed 360 by 200 size.
        ' label_err is placed 5 px below it.
        uc_Meter.Location = New Point(Lab_Step2.Location.X - 15, Lab_Step2.Location.Y + Lab_Step2.Size.Height + 2)
        uc_Meter.Size = New System.Drawing.Size(360, 200)

        panel1.Controls.Add(uc_Meter)
        label_err.Location = New Point(uc_Meter.Location.X, uc_Meter.Location.Y + uc_Meter.Size.Height + 5)
        ' label_err's height fills the panel below its top, minus its current height and 10 px.
        ' For example, with a panel 400 high, top 300 and current height 23, the new height is 400
        ' - 323 - 10 = 67.
        label_err.Size = New System.Drawing.Size(uc_Meter.Size.Width - 20, panel1.Size.Height - (label_err.Location.Y + label_err.Size.Height) - 10)

        ' Download mode hides and disables Next, so this step offers no way forward there. It also
        ' recolours the step labels and the picture box.
        If currentMode = setMode.download Then
            Label_Step1.ForeColor = Color.FromArgb(255, 255, 192)
            Label_Step2.ForeColor = Color.FromArgb(255, 255, 192)
            Lab_Step1.ForeColor = Color.White
            Lab_Step2.ForeColor = Color.White
            PictureBox1.BackColor = Color.FromArgb(255, 255, 192)
            PB_Next.Visible = False
            PB_Next.Enabled = False

        Else
            PB_Next.Visible = True
            PB_Next.Enabled = True

        End If

    End Sub

    Private Sub UC_Step12_Load(ByVal sender As Object, ByVal e As EventArgs)
        Lab_Step1.Text = MainForm.Default.rm.GetString("DownLoad_Step1_Text")
        Lab_Step2.Text = MainForm.Default.rm.GetString("DownLoad_Step2_Text")
        setToolTip()
    End Sub

    Private Sub setToolTip()
        toolTip1.SetToolTip(PB_Next, MainForm.Default.rm.GetString("Button_Next"))
    End Sub

    ''' <summary>
    ''' Stores the connection choice from rtEvent_CONNECT. Until that event fires, bisCable stays
    ''' False and iCOM_Port stays 0.
    ''' </summary>
    Private Sub SelectMeterConnect(ByVal isCable As Boolean, ByVal iComPort As Integer)
        bisCable = isCable
        iCOM_Port = iComPort
    End Sub
    ''' <summary>
    ''' Always stores the picked meter. Only setMeterTime and clearMeterRecord then check whether
    ''' the operation is offered and toggle Next and the error label. In download and softsetting
    ''' modes the selection is only stored.
    ''' </summary>
    Private Sub SelectMeter(ByVal Meter_ID As String, ByVal Multi_User As Boolean, ByVal Meter_Auto_No As String)

        Meter_AutoNo = Meter_Auto_No
        MeterID = Meter_ID
        MultiUser = Multi_User
        If currentMode = setMode.setMeterTime Then
            Dim bOffered As Boolean = PublicFunction.IfOfferUpdateTime(MeterID)

            If bOffered Then
                label_err.Text = ""
                label_err.Visible = False
                PB_Next.Visible = True
            Else
                label_err.Text = MainForm.Default.rm.GetString("UpdateMeterTime")
                label_err.Visible = True
                PB_Next.Visible = False
            End If

        ElseIf currentMode = setMode.clearMeterRecord Then
            Dim bOffered As Boolean = PublicFunction.IfOfferClearData(MeterID)
            If bOffered Then
                label_err.Text = ""
                label_err.Visible = False
                PB_Next.Visible = True
            Else
                label_err.Text = MainForm.Default.rm.GetString("UpdateMeterTime")
                label_err.Visible = True
                PB_Next.Visible = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies the stored fields as they are. If called before both events have fired, the strings
    ''' are Nothing and the connection values are False and 0.
    ''' </summary>
    Friend Function getConnectInfo() As SelectMeterConnectInfo
        Dim ret As SelectMeterConnectInfo
        ret.sMeter_AutoNo = Meter_AutoNo
        ret.sMeterID = MeterID
        ret.bisCable = bisCable
        ret.iCOM_Port = iCOM_Port
        ret.bMultiUser = MultiUser
        ' The user number comes from settings, not from the selection.
        ret.iMeterUserNo = My.Settings.SUserNo


        Return ret
    End Function
    Private Sub PB_Next_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bIsShowMessageBox = True
        ' The event always carries True.
        RaiseEvent rtEvent_Button(True)
    End Sub

    Private Sub PB_Next_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        PB_Next.Image = Global.Teldalor.My.Resources.Resources.Button_Next_Enter
    End Sub

    Private Sub PB_Next_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PB_Next.Image = Global.Teldalor.My.Resources.Resources.Button_Next_Select

    End Sub

    Private Sub PB_Next_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PB_Next.Image = Global.Teldalor.My.Resources.Resources.Button_Next
    End Sub

    Private Sub PB_Next_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' After a click the image returns to plain Next. A press without a click leaves the hover
        ' image.
        If bIsShowMessageBox = True Then
            bIsShowMessageBox = False
            PB_Next.Image = Global.Teldalor.My.Resources.Resources.Button_Next
        Else
            PB_Next.Image = Global.Teldalor.My.Resources.Resources.Button_Next_Select
        End If
    End Sub

    Friend Delegate Sub returnEvent(ByVal bIsNext As Boolean)
    Friend Event rtEvent_Button As returnEvent   '宣告事件

    ''' <summary>
    ''' Re-runs UC_Meter's load routine. The values already stored here are not reset.
    ''' </summary>
    Friend Sub reload()
        uc_Meter.UC_Meter_Load_1()
    End Sub
End Class
