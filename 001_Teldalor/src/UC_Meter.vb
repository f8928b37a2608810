' A Windows Forms user control where the user picks a meter, its user number, a connection way and
' a Bluetooth COM port, and it reports these picks to its host. On load it lays out the controls,
' fills the meter list from PublicFunction.getMeterInfo_ALL, and preselects the meter, connection
' way and port stored in PublicFunction.dr_Now_UserProfile. Selection handlers rebuild the
' dependent lists, move rows up or down, and raise rtEvent_MeterID and rtEvent_CONNECT so the host
' can follow along. Before saving, the host calls checkUIbySave and then getParameter, which turns
' the current picks into name/value rows.
Partial Public Class UC_Meter

    ''' <summary>
    ''' Raised with the selected meter's MeterID, whether it has more than one user, and its AutoNo.
    ''' </summary>
    Friend Delegate Sub returnEvent(ByVal sMeterID As String, ByVal bMultiUser As Boolean, ByVal Meter_AutoNo As String)
    ''' <summary>
    ''' Raised with True and 0 for a wired connection, or False and a port number for Bluetooth,
    ''' where 0 is the auto-link row and -1 means no Bluetooth port was found.
    ''' </summary>
    Friend Delegate Sub returnEvent2(ByVal bIsCable As Boolean, ByVal iCOM As Integer)

    Friend Event rtEvent_MeterID As returnEvent
    Friend Event rtEvent_CONNECT As returnEvent2
    ''' <summary>
    ''' Set on every meter change, when the meter has more than one user; getParameter reads it to
    ''' choose how MeterUserNo is written.
    ''' </summary>
    Dim bMultiUser As Boolean
    Dim ShowPicture As Boolean
    ''' <summary>
    ''' True only in download and softsetting modes; it decides whether a multi-user meter shows the
    ''' user-number row.
    ''' </summary>
    Dim bShowUserNo As Boolean
    ''' <summary>
    ''' Every meter row loaded in UC_Meter_Load_1; the meter selection handler searches it by
    ''' MeterName.
    ''' </summary>
    Dim DT_MeterInfo As DataTable

    ''' <summary>
    ''' Stores the picture flag for the Load handler and colours the labels; the controls are laid
    ''' out later, on Load, not here.
    ''' </summary>
    Public Sub New(ByVal bShowPicture As Boolean, ByVal textColor As Color, ByVal MODE As UC_Step12.setMode)
        InitializeComponent()
        ShowPicture = bShowPicture

        If MODE = UC_Step12.setMode.download OrElse MODE = UC_Step12.setMode.softsetting Then
            bShowUserNo = True
        Else
            bShowUserNo = False
        End If

        lb_NoComMsg.ForeColor = textColor
        lb_comport.ForeColor = textColor
        lbConway.ForeColor = textColor
        l_UserNo.ForeColor = textColor
        Label3.ForeColor = textColor
        lb_NoComMsg.Text = MainForm.Default.rm.GetString("ComPort_Non")
    End Sub
    Private Sub UI_setup(ByVal ShowPicture As Boolean)


        GroupBox1.Location = New Point(2, 2)
        GroupBox1.Size = New Size(Me.Size.Width - 4, Me.Size.Height - 4)

        PB_MeterPicture.Location = New System.Drawing.Point(5, 12)
        ' The picture is square with a side ten pixels less than the group box width: for a
        ' control 200 wide, the box is 196 wide and the picture 186 by 186 at (5, 12).
        PB_MeterPicture.Size = New System.Drawing.Size(GroupBox1.Size.Width - 10, GroupBox1.Size.Width - 10)

        PB_MeterPicture.Visible = ShowPicture

        If ShowPicture = False Then
            Label3.Location = New Point(PB_MeterPicture.Location.X, PB_MeterPicture.Location.Y + 20)
        Else
            ' With the picture shown, the first row sits 10 pixels under it, so in the 200-wide
            ' example Label3 goes to (3, 208); each further row is 33 pixels lower and each combo
            ' box 155 pixels to the right of its label.
            Label3.Location = New Point(PB_MeterPicture.Location.X - 2, PB_MeterPicture.Location.Y + PB_MeterPicture.Size.Height + 10)
        End If


        l_UserNo.Location = New Point(Label3.Location.X, Label3.Location.Y + 33)
        lbConway.Location = New Point(l_UserNo.Location.X, l_UserNo.Location.Y + 33)
        lb_comport.Location = New Point(lbConway.Location.X, lbConway.Location.Y + 33)

        CB_Meter.Location = New Point(Label3.Location.X + 155, Label3.Location.Y)
        cb_UserNo.Location = New Point(l_UserNo.Location.X + 155, l_UserNo.Location.Y)
        cb_Conway.Location = New Point(lbConway.Location.X + 155, lbConway.Location.Y)
        cb_comport.Location = New Point(lb_comport.Location.X + 155, lb_comport.Location.Y)
    End Sub
    ''' <summary>
    ''' Showing the user-number row keeps the connection and port rows under it; hiding it moves
    ''' them up 33 pixels into its slot. The group box height then follows the port row plus a
    ''' 32-pixel margin.
    ''' </summary>
    Private Sub showUserNo(ByVal bShow As Boolean)

        cb_UserNo.Enabled = bShow
        cb_UserNo.Visible = bShow
        l_UserNo.Visible = bShow

        If bShow = False Then
            cb_Conway.Location = New Point(CB_Meter.Location.X, CB_Meter.Location.Y + 33)
            cb_comport.Location = New Point(cb_Conway.Location.X, cb_Conway.Location.Y + 33)

            lbConway.Location = New Point(Label3.Location.X, Label3.Location.Y + 33)
            lb_comport.Location = New Point(lbConway.Location.X, lbConway.Location.Y + 33)
        Else
            cb_Conway.Location = New Point(cb_UserNo.Location.X, cb_UserNo.Location.Y + 33)
            cb_comport.Location = New Point(cb_Conway.Location.X, cb_Conway.Location.Y + 33)

            lbConway.Location = New Point(l_UserNo.Location.X, l_UserNo.Location.Y + 33)
            lb_comport.Location = New Point(lbConway.Location.X, lbConway.Location.Y + 33)
        End If

        ' The no-port message takes the port label's place, and showNoCom shows only one of the
        ' two.
        lb_NoComMsg.Location = lb_comport.Location


        GroupBox1.Size = New Size(GroupBox1.Size.Width, lb_comport.Location.Y + lb_comport.Size.Height + 32)

    End Sub
    Private Sub UC_Meter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The layout must come first, because filling the lists selects a meter, and showUserNo
        ' then places its rows relative to Label3 and l_UserNo as positioned here.
        UI_setup(ShowPicture)
        UC_Meter_Load_1()
    End Sub

    ''' <summary>
    ''' Fills the meter and connection-way lists and restores the saved choices; it can be called
    ''' again to reload the lists.
    ''' </summary>
    Friend Sub UC_Meter_Load_1()

        CB_Meter.Items.Clear()
        Label3.Text = MainForm.Default.rm.GetString("DownLoad_Step2_Meter")
        l_UserNo.Text = MainForm.Default.rm.GetString("UserNo")

        Dim index As Integer = 0
        Dim position As Integer = 0

        DT_MeterInfo = PublicFunction.getMeterInfo_ALL
        ' value_ary runs parallel to the combo items: item i shows MeterName and value_ary(i)
        ' holds that row's AutoNo, so getParameter can map SelectedIndex back to AutoNo through
        ' the Tag.
        Dim value_ary(DT_MeterInfo.Rows.Count - 1) As String
        For Each r As DataRow In DT_MeterInfo.Rows
            value_ary(position) = r("AutoNo").ToString

            CB_Meter.Items.Add(r("MeterName").ToString)
            ' The meter whose AutoNo equals the profile's MeterNo is preselected; when none
            ' matches, index stays 0 and the first meter is chosen.
            If r("AutoNo").ToString.Equals(PublicFunction.dr_Now_UserProfile("MeterNo").ToString) Then
                index = position
            End If
            position += 1
        Next

        CB_Meter.Tag = value_ary
        ' Setting SelectedIndex runs CB_Meter_SelectedIndexChanged, which builds the user-number
        ' list and raises rtEvent_MeterID.
        CB_Meter.SelectedIndex = index

        Dim dt_Conway As New DataTable
        dt_Conway.Columns.Add("Display", GetType(System.String))
        dt_Conway.Columns.Add("Value", GetType(System.Int32))

        cb_Conway.DataSource = Nothing
        cb_Conway.Items.Clear()

        lb_comport.Text = MainForm.Default.rm.GetString("DownLoad_Step2_Comport")
        lbConway.Text = MainForm.Default.rm.GetString("Conway")

        cb_Conway.Visible = True
        lbConway.Visible = True

        ' Cable lists only the wired row and hides the connection-way row, Wireless lists only the
        ' Bluetooth row, and any other setting lists both.
        If Convert.ToInt32(PublicFunction.dt_SoftSetting.Rows(0)("ConWayShow").ToString) = PublicFunction.DB_ConWayShow.Cable Then '1: 有線 2 : 藍牙
            cb_Conway.Visible = False
            lbConway.Visible = False

            Dim dr_Wired As DataRow
            dr_Wired = dt_Conway.NewRow
            dr_Wired("Display") = MainForm.Default.rm.GetString("Conway_Wired")
            dr_Wired("Value") = 1
            dt_Conway.Rows.Add(dr_Wired)

        ElseIf Convert.ToInt32(PublicFunction.dt_SoftSetting.Rows(0)("ConWayShow").ToString) = PublicFunction.DB_ConWayShow.Wireless Then
            Dim dr_Bluetooth As DataRow
            dr_Bluetooth = dt_Conway.NewRow
            dr_Bluetooth("Display") = MainForm.Default.rm.GetString("Conway_Wireless")
            dr_Bluetooth("Value") = 2
            dt_Conway.Rows.Add(dr_Bluetooth)

        Else
            Dim dr_Wired As DataRow
            dr_Wired = dt_Conway.NewRow
            dr_Wired("Display") = MainForm.Default.rm.GetString("Conway_Wired")
            dr_Wired("Value") = 1
            dt_Conway.Rows.Add(dr_Wired)

            Dim dr_Bluetooth As DataRow
            dr_Bluetooth = dt_Conway.NewRow
            dr_Bluetooth("Display") = MainForm.Default.rm.GetString("Conway_Wireless")
            dr_Bluetooth("Value") = 2
            dt_Conway.Rows.Add(dr_Bluetooth)

        End If

        cb_Conway.DataSource = dt_Conway
        cb_Conway.DisplayMember = "Display"
        cb_Conway.ValueMember = "Value"

        ' Profile ConWay "1" is what getParameter saves for Value 2, so it maps back to the
        ' Bluetooth row.
        If PublicFunction.dr_Now_UserProfile("ConWay").ToString = "1" Then
            cb_Conway.SelectedValue = 2
            ' For a saved Bluetooth connection, the port list is loaded at once so the saved
            ' MeterComPort can be preselected.
            LoadBluetoothComPort(Convert.ToInt32(PublicFunction.dr_Now_UserProfile("MeterComPort")))
        Else
            cb_Conway.SelectedValue = 1

        End If

        PB_MeterPicture.BackgroundImageLayout = ImageLayout.Stretch
    End Sub

    ''' <summary>
    ''' Returns True and fills cb_comport when at least one Bluetooth port is found; otherwise it
    ''' shows the no-port message and returns False.
    ''' </summary>
    Private Function LoadBluetoothComPort(ByVal iSavedPort As Integer) As Boolean


        cb_comport.DataSource = Nothing
        cb_comport.Items.Clear()

        Dim dt_Comport As New DataTable
        dt_Comport.Columns.Add("Display", GetType(System.String))
        dt_Comport.Columns.Add("Value", GetType(System.Int32))

        Dim listSerialPort As List(Of String) = PublicFunction.getBluetooth_COM_Port_List()

        If listSerialPort.Count > 0 Then
            showNoCom(False)

            Dim selectvalue As Integer = 0
            For Each sPortName As String In listSerialPort
                ' Keeps only the digits of the port name, so "COM12" becomes "12", which is both
                ' shown after "COM" and parsed as the row's Value.
                Dim sPortNo As String = System.Text.RegularExpressions.Regex.Replace(sPortName, "[^0-9]", "")
                If sPortNo = iSavedPort.ToString Then
                    selectvalue = iSavedPort
                End If
                Dim dr_Port As DataRow
                dr_Port = dt_Comport.NewRow
                dr_Port("Display") = "COM" & sPortNo
                dr_Port("Value") = Int32.Parse(sPortNo)
                dt_Comport.Rows.Add(dr_Port)
            Next
            ' The combo box binds to the table's default view, so rows are listed by ascending
            ' port number; the auto-link row, with Value 0, is listed first.
            dt_Comport.DefaultView.Sort = "Value ASC"

            Dim dr_AutoLink As DataRow
            dr_AutoLink = dt_Comport.NewRow
            dr_AutoLink("Display") = MainForm.Default.rm.GetString("DownLoad_Step2_AutoLink")
            dr_AutoLink("Value") = "0"
            dt_Comport.Rows.InsertAt(dr_AutoLink, 0)

            cb_comport.DataSource = dt_Comport
            cb_comport.DisplayMember = "Display"
            cb_comport.ValueMember = "Value"
            ' If the saved port is in the list it is selected; with ports COM3 and COM7 and a
            ' saved port of 7, COM7 is chosen, and with a saved port of 5 the auto-link row (Value
            ' 0) is chosen instead.
            If selectvalue <> 0 Then
                cb_comport.SelectedValue = selectvalue
            Else
                If dt_Comport.Rows.Count >= 1 Then
                    cb_comport.SelectedValue = dt_Comport.Rows(0)("Value")
                End If
            End If

            Return True
        Else
            showNoCom(True)
            Return False
        End If
    End Function
    Private Sub showNoCom(ByVal bShow As Boolean)
        lb_NoComMsg.Visible = bShow
        showComPort(Not bShow)

    End Sub
    ''' <summary>
    ''' Tells the host the new port each time the selection changes; any failure to read or parse
    ''' the value is swallowed, so no event is raised for it.
    ''' </summary>
    Private Sub cb_comport_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cb_comport.SelectedIndexChanged

        '--找過自動連線後選完  幾號之後切換會出錯
        Try
            RaiseEvent rtEvent_CONNECT(False, Integer.Parse(cb_comport.SelectedValue.ToString))
        Catch
        End Try

    End Sub
    Private Sub cb_Conway_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cb_Conway.SelectedIndexChanged
        ' The row's Value tells the connection, 2 Bluetooth and 1 wired, whichever rows are listed.
        If cb_Conway.SelectedIndex >= 0 AndAlso CType(cb_Conway.SelectedItem, DataRowView)("Value") = 2 Then

            '----有藍芽連線要先找 可用COM
            Dim bFindCOM As Boolean = LoadBluetoothComPort(Convert.ToInt32(PublicFunction.dr_Now_UserProfile("MeterComPort")))

            If cb_comport.SelectedValue IsNot Nothing Then
                ' Reports the selected port, which is 0 when auto-link is chosen.
                RaiseEvent rtEvent_CONNECT(False, Integer.Parse(cb_comport.SelectedValue.ToString))
            End If
            If bFindCOM = False Then
                ' A value of -1 tells the host that no Bluetooth port is available.
                RaiseEvent rtEvent_CONNECT(False, -1)
            End If

        Else
            ' Wired needs no port, so the port row and the no-port message are both hidden.
            RaiseEvent rtEvent_CONNECT(True, 0)

            showNoCom(False)
            showComPort(False)
        End If

    End Sub
    Private Sub cb_Conway_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cb_Conway.SelectionChangeCommitted

    End Sub
    Private Sub showComPort(ByVal bShow As Boolean)
        cb_comport.Visible = bShow
        lb_comport.Visible = bShow
    End Sub

    Private Sub CB_Meter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CB_Meter.SelectedIndexChanged
        Dim dr As DataRow = Nothing
        ' The meter row is found by its display name, and the first match wins.
        For Each r As DataRow In DT_MeterInfo.Rows
            If r("MeterName").ToString.Equals(CB_Meter.Text) Then
                dr = r
                Exit For
            End If
        Next

        Dim iUserNo As Integer = 0
        iUserNo = Convert.ToInt16(dr("UserNo").ToString)

        bMultiUser = False

        If iUserNo > 1 Then

            bMultiUser = True
            If bShowUserNo Then
                showUserNo(True)
            Else
                showUserNo(False)
            End If

            cb_UserNo.DataSource = Nothing

            Dim dt_UserNo As New DataTable
            dt_UserNo.Columns.Add("Name", GetType(System.String))
            dt_UserNo.Columns.Add("Value", GetType(System.Int32))

            ' Builds rows "User 1" to "User n" with Values 1 to n, then restores the number last
            ' picked by the user from My.Settings.SUserNo.
            For i As Integer = 1 To iUserNo
                Dim r As DataRow
                r = dt_UserNo.NewRow
                r("Name") = MainForm.Default.rm.GetString("User") & " " & i
                r("Value") = i
                dt_UserNo.Rows.Add(r)
            Next

            cb_UserNo.DataSource = dt_UserNo
            cb_UserNo.DisplayMember = "Name"
            cb_UserNo.ValueMember = "Value"
            cb_UserNo.SelectedValue = My.Settings.SUserNo
        Else
            showUserNo(False)
        End If

        ' The previous image is disposed before it is replaced, so its resources are released on
        ' each meter change.
        If PB_MeterPicture.Image IsNot Nothing Then PB_MeterPicture.Image.Dispose()
        Try
            ' The picture is loaded from image\<MeterName>.jpg, relative to the working directory;
            ' if loading fails, the box is left empty with a light steel-blue background.
            PB_MeterPicture.Image = Image.FromFile("image\" & dr("MeterName").ToString & ".jpg")
        Catch ex As Exception
            PB_MeterPicture.Image = Nothing
            PB_MeterPicture.BackColor = Color.LightSteelBlue
        End Try

        RaiseEvent rtEvent_MeterID(dr("MeterID").ToString, bMultiUser, dr("AutoNo").ToString)

    End Sub

    ''' <summary>
    ''' Returns 0 when the picks can be saved, 1 when no connection way is selected, and 2 when the
    ''' port row is shown but no port is selected.
    ''' </summary>
    Friend Function checkUIbySave() As Integer
        If cb_Conway.SelectedIndex = -1 Then
            Return 1
        ElseIf cb_comport.Visible Then
            If cb_comport.SelectedValue Is Nothing Then
                Return 2
            End If
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Returns rows named MeterNo, MeterUserNo, ConWay and MeterComPort, or Nothing when Bluetooth
    ''' is chosen but no port was found, after a message box is shown. MeterUserNo and ConWay values
    ''' carry their own single quotes.
    ''' </summary>
    Friend Function getParameter() As DataTable

        Dim dt_Parameter As New DataTable

        dt_Parameter.Columns.Add("Name", GetType(System.String))
        dt_Parameter.Columns.Add("Value", GetType(System.String))

        Dim value_ary() As String

        value_ary = CType(CB_Meter.Tag, String())

        dt_Parameter.Rows.Add("MeterNo", value_ary(CB_Meter.SelectedIndex))

        If bMultiUser Then
            ' The user rows are numbered from 1 in list order, so the third entry, at
            ' SelectedIndex 2, is saved as '3'.
            dt_Parameter.Rows.Add("MeterUserNo", "'" & (cb_UserNo.SelectedIndex + 1).ToString & "'")
        Else
            dt_Parameter.Rows.Add("MeterUserNo", "'0'")
        End If

        ' Saved ConWay is the row's Value less one: "0" wired (Value 1), "1" Bluetooth (Value 2).
        dt_Parameter.Rows.Add("ConWay", "'" & (cb_Conway.SelectedValue - 1).ToString & "'")

        If cb_Conway.SelectedValue = 1 Then
            ' Wired connections always save port 0.
            dt_Parameter.Rows.Add("MeterComPort", "0")
        Else
            If lb_NoComMsg.Visible Then
                MessageBox.Show(MainForm.Default.rm.GetString("Msg_ComError"), MainForm.APP_Title)
                Return Nothing
            Else
                If cb_comport.SelectedValue Is Nothing Then
                    ' With no port selected, 0 is saved, the same value as the auto-link row.
                    dt_Parameter.Rows.Add("MeterComPort", "0")
                Else
                    dt_Parameter.Rows.Add("MeterComPort", cb_comport.SelectedValue.ToString)
                End If
            End If
        End If
        Return dt_Parameter

    End Function

    ''' <summary>
    ''' SelectionChangeCommitted fires only on a user's pick, so the value restored in the meter
    ''' handler is not written back here.
    ''' </summary>
    Private Sub cb_UserNo_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cb_UserNo.SelectionChangeCommitted
        My.Settings.SUserNo = Convert.ToInt32(cb_UserNo.SelectedValue.ToString)
    End Sub

End Class
