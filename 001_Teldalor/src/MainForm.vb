' Holds the application-wide state that every screen reads: the string table rm, the date and time
' formats and the chart colours. On load it reads the settings, language and meter tables, picks
' the saved user (or the first profile), copies that profile into My.Settings, and then loads the
' language, which also rebuilds the menu buttons. A menu button either builds a fresh screen into
' pnl_Host from the screens factories or runs addUser or delUser. Changing user repeats the chain
' of profile, then settings, then language, so the open screen is rebuilt for the new user.
Imports System.Resources

''' <summary>
''' The main window: loads the shared tables and the current user at start, offers every screen
''' in the host panel, and chooses, adds and deletes users.
''' </summary>
Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Nothing until setLocalResource runs; setLocalResource also hands the same manager to
    ''' PublicFunction.rm, so both stay on one language.
    ''' </summary>
    Public Shared rm As ResourceManager
    Public Shared APP_Title As String = "Teldalor"
    ''' <summary>
    ''' Only a default: setLocalResource replaces it with the Display text of the Date_Format unit
    ''' whose Value matches My.Settings.DateFormat.
    ''' </summary>
    Public Shared sDateFormat As String = "yyyy/MM/dd"
    Public Shared sTimeFormat As String = "HH:mm"
    Public Shared MSChart_color As New PCLinkMSChart.Chart_Color

    ''' <summary>Values are Language.AutoNo.</summary>
    Public Enum enumLanguage
        English = 1
        Chinese_Taiwan = 2
    End Enum

    Public Shared ReadOnly Property [Default]() As MainForm
        Get
            Return My.Forms.MainForm
        End Get
    End Property

    Private lbl_UserName As New Label
    Private cb_User As New ComboBox
    Private pnl_Menu As New FlowLayoutPanel
    Private pnl_Host As New Panel
    ''' <summary>
    ''' True while REflashUserName rebinds cb_User, so the binding's own selection changes are not
    ''' taken as a user choice.
    ''' </summary>
    Private bLoading As Boolean
    ''' <summary>
    ''' Empty until a screen is first shown; setLocalResource rebuilds this screen so that it picks
    ''' up the new language and user.
    ''' </summary>
    Private currentScreen As String = ""
    ' Each button: the key of its text in rm, and what builds its screen.
    Private screens As New Dictionary(Of String, Func(Of Control))
    ' UserProfile column => My.Settings name.
    Private profileSettings As New Dictionary(Of String, String) From {
        {"UserNo", "sUserAutoNo"}, {"UserID", "SUserID"}, {"UserName", "SUserName"}, {"LanguageNo", "SLang"},
        {"MeterNo", "SMeter"}, {"MeterUserNo", "SUserNo"}, {"ConWay", "SConWay"}, {"MeterComPort", "SCom"},
        {"GlucoseUnit", "GlucoseUnit"}, {"KetoneUnit", "KetoneUnit"}, {"CHOLUnit", "CHOLUnit"}, {"UAUnit", "UAUnit"},
        {"LactateUnit", "LactateUnit"}, {"HbUnit", "HbUnit"}, {"HCTUnit", "HCTUnit"}, {"BPUnit", "SBPUnit"},
        {"IrtUnit", "SThermoUnit"}, {"HeightUnit", "SHeightUnit"}, {"WeightUnit", "SWeightUnit"}, {"Date_Format", "DateFormat"}}

    Public Sub New()
        Text = APP_Title
        Icon = My.Resources.Teldalor_Desktop_
        ClientSize = New Size(900, 680)
        lbl_UserName.SetBounds(10, 12, 330, 24)
        cb_User.SetBounds(350, 10, 200, 24)
        cb_User.DropDownStyle = ComboBoxStyle.DropDownList
        pnl_Menu.SetBounds(0, 44, 170, 636)
        pnl_Menu.FlowDirection = FlowDirection.TopDown
        pnl_Host.SetBounds(175, 44, 722, 594)
        Controls.AddRange(New Control() {lbl_UserName, cb_User, pnl_Menu, pnl_Host})
        AddHandler cb_User.SelectedIndexChanged, AddressOf cb_User_SelectedIndexChanged

        ' Building a screen only when its button is pressed means each screen reads the current
        ' user and settings at that moment.
        screens.Add("Main_UserProfile", Function() New UserProfile)
        screens.Add("Main_SoftwareSet", Function() New SoftwareSet)
        ' The lambda reads SUserID each time it runs, so after a user change the rebuilt download
        ' screen gets the new ID.
        screens.Add("Main_DownLoad", Function() New UC_DownLoad(My.Settings.SUserID))
        screens.Add("Main_ClearMeter", Function() New MeterTaskHost(UC_Step12.setMode.clearMeterRecord))
        screens.Add("Main_SetMeterTime", Function() New MeterTaskHost(UC_Step12.setMode.setMeterTime))
        screens.Add("Main_DataList", Function() New BGDataList)
        screens.Add("Main_BGChart", Function() New BGChartScatter)
        screens.Add("Main_BPChart", Function() New BPChartScatter)
        screens.Add("Main_ThermoChart", Function() New ThermoChartScatter)
        screens.Add("Main_BGReport", Function() New BGPrintReport)
        screens.Add("Main_BPReport", Function() New BPPrintReport)
        screens.Add("Main_ThermoReport", Function() New ThermoPrintReport)
        ' Both user entries have no factory; Menu_Click handles these keys itself and never passes
        ' them to showScreen.
        screens.Add("Main_AddUser", Nothing)
        screens.Add("Main_DelUser", Nothing)
    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        dt_SoftSetting = getSoftwareSetting_ALL()
        dt_Lang = getLanguageName_ALL()
        dt_AllMeter = getMeterInfo_ALL()
        ' If the saved user number is not accepted, the first row of dt_ALL_UserProfile is used
        ' instead.
        If Not update_Now_UserProfile(My.Settings.sUserAutoNo) Then
            update_Now_UserProfile(dt_ALL_UserProfile.Rows(0)("UserNo").ToString)
        End If
        ' The order matters: the profile is loaded first, then copied into My.Settings, so that
        ' SLang read on the next line is already the new user's language.
        loadUserSettings()
        setLocalResource(My.Settings.SLang.ToString)
    End Sub

    ''' <summary>Loads the string table of the Language row langNo and relabels the window.</summary>
    Public Sub setLocalResource(langNo As String)
        ' CInt throws on non-numeric input; a number with no Language row falls back to English,
        ' and rows(0) fails only if that row is missing too.
        Dim rows() As DataRow = dt_Lang.Select("AutoNo = " & CInt(langNo))
        If rows.Length = 0 Then rows = dt_Lang.Select("AutoNo = " & CInt(enumLanguage.English))
        ' The resource base name is "Teldalor.Lang." plus the row's LangResName, so each language
        ' needs a matching embedded resource set.
        rm = New ResourceManager("Teldalor.Lang." & rows(0)("LangResName").ToString, GetType(MainForm).Assembly)
        PublicFunction.rm = rm
        For Each r As DataRow In getSoftwareSettingSupportUnit(GetDBData.MeasureType.Date_Format).Rows
            ' Every row is checked, so if several Values match, the last one's Display wins.
            If r("Value").ToString = My.Settings.DateFormat.ToString Then sDateFormat = r("Display").ToString
        Next
        ' The buttons are rebuilt so that their texts come from the new rm; each button's Tag
        ' keeps the key that Menu_Click dispatches on.
        pnl_Menu.Controls.Clear()
        For Each s In screens
            Dim b As New Button With {.Text = rm.GetString(s.Key), .Tag = s.Key, .Size = New Size(160, 32)}
            AddHandler b.Click, AddressOf Menu_Click
            pnl_Menu.Controls.Add(b)
        Next
        REflashUserName()
        If currentScreen <> "" Then showScreen(currentScreen)
    End Sub

    ''' <summary>Shows the current user's name and reloads the user list.</summary>
    Public Sub REflashUserName()
        ' Without this flag, setting DataSource and SelectedValue would raise SelectedIndexChanged
        ' and call chooseUser again from inside setLocalResource.
        bLoading = True
        dt_ALL_UserProfile = getUserProfile_ALL()
        cb_User.DisplayMember = "UserName"
        cb_User.ValueMember = "UserNo"
        cb_User.DataSource = dt_ALL_UserProfile
        ' Selects the current user in the list; the label below uses the same row.
        cb_User.SelectedValue = dr_Now_UserProfile("UserNo")
        lbl_UserName.Text = rm.GetString("UserName") & ": " & dr_Now_UserProfile("UserName").ToString
        bLoading = False
    End Sub

    Private Sub Menu_Click(sender As Object, e As EventArgs)
        Select Case CStr(CType(sender, Button).Tag)
            Case "Main_AddUser" : addUser()
            Case "Main_DelUser" : delUser()
            Case Else : showScreen(CStr(CType(sender, Button).Tag))
        End Select
    End Sub

    ''' <summary>Builds the screen anew, since screens read the current user when built.</summary>
    Private Sub showScreen(key As String)
        ' The old screen is disposed and removed before the new one is built, so only one screen
        ' at a time lives in the host panel.
        DisposeChildControls(pnl_Host)
        pnl_Host.Controls.Clear()
        currentScreen = key
        ' The download wizard and software settings were drawn in white and pale yellow for a dark host.
        pnl_Host.BackColor = If(key = "Main_DownLoad" OrElse key = "Main_SoftwareSet", Color.Navy, SystemColors.Control)
        ' A key that is not in screens throws here; the menu offers only keys from that
        ' dictionary.
        pnl_Host.Controls.Add(screens(key).Invoke())
    End Sub

    Private Sub cb_User_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' Skips rebinds and the moments while the list has no bound selection.
        If bLoading OrElse cb_User.SelectedValue Is Nothing Then Exit Sub
        chooseUser(cb_User.SelectedValue.ToString)
    End Sub

    Private Sub chooseUser(userNo As String)
        ' If the profile cannot be loaded, the settings and language stay as they were.
        If Not update_Now_UserProfile(userNo) Then Exit Sub
        loadUserSettings()
        setLocalResource(My.Settings.SLang.ToString)
    End Sub

    ''' <summary>Copies the current profile's choices into My.Settings, as SoftwareSet saves them.</summary>
    Private Sub loadUserSettings()
        For Each p In profileSettings
            ' Each profile column is converted to the type of its setting, for example a numeric
            ' LanguageNo into whatever type SLang is declared with.
            My.Settings(p.Value) = Convert.ChangeType(dr_Now_UserProfile(p.Key), My.Settings.Properties(p.Value).PropertyType)
        Next
        My.Settings.Save()
    End Sub

    Private Sub addUser()
        ' Stops at MAX_User profiles before asking for anything.
        If getUserCount() >= MAX_User Then
            MsgBox(rm.GetString("Main_MaxUser"), MsgBoxStyle.OkOnly, APP_Title)
            Exit Sub
        End If
        ' A cancelled or blank InputBox gives an empty string, which ends the method.
        Dim sID As String = InputBox(rm.GetString("UserProfile_UserID"), APP_Title).Trim
        If sID = "" Then Exit Sub
        If checkUserIDExist(sID, True) Then
            MsgBox(rm.GetString("Msg_UserIDExist"), MsgBoxStyle.OkOnly, APP_Title)
            Exit Sub
        End If
        Dim dt As New DataTable
        dt.Columns.Add("Name")
        dt.Columns.Add("Value")
        ' Values must be ready SQL literals for InsertUserProfile, so single quotes are doubled:
        ' ab'c is stored as 'ab''c'.
        dt.Rows.Add("UserID", "'" & sID.Replace("'", "''") & "'")
        ' The new user's name starts out equal to the ID.
        dt.Rows.Add("UserName", "'" & sID.Replace("'", "''") & "'")
        If addUserProfile(dt) Then
            dt_ALL_UserProfile = getUserProfile_ALL()
            ' The list is reread so the new row and its generated UserNo can be found; the same
            ' escaping is used in the DataTable.Select filter.
            chooseUser(dt_ALL_UserProfile.Select("UserID = '" & sID.Replace("'", "''") & "'")(0)("UserNo").ToString)
        End If
    End Sub

    Private Sub delUser()
        ' At least one user always remains; with a single profile the request is ignored without a
        ' message.
        If dt_ALL_UserProfile.Rows.Count <= 1 Then Exit Sub
        If MsgBox(rm.GetString("Main_DelUserAsk") & " " & dr_Now_UserProfile("UserName").ToString, MsgBoxStyle.YesNo, APP_Title) <> MsgBoxResult.Yes Then Exit Sub
        Dim sUserNo As String = dr_Now_UserProfile("UserNo").ToString
        ' The user's readings are deleted first, then the profile itself.
        delMResultbyUserNo(sUserNo)
        delUserProfile(sUserNo)
        dt_ALL_UserProfile = getUserProfile_ALL()
        ' After deletion the first remaining profile becomes current.
        chooseUser(dt_ALL_UserProfile.Rows(0)("UserNo").ToString)
    End Sub
End Class
