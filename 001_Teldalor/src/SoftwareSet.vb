''' <summary>
''' Runs the software settings screen, which has a grid of personal preferences, a grid of units for
''' each measured parameter, and an embedded meter control, and saves all three together. The
''' personal grid holds language, height unit and weight unit, plus date format on newer databases.
''' getComboData builds both grids from PublicFunction tables and My.Settings, and AddItems turns
''' the enabled parameter types into unit rows. On save, PB_Save_Click checks the meter control, and
''' getUserProfileParameters gathers every grid value and the meter's table into one Name/Value
''' table. After PublicFunction.SaveUserProfile succeeds, the values are copied into My.Settings and
''' the screen is rebuilt in the chosen language. The shared combo-cell handlers keep each cell's
''' stored value as the ValueMember while the cell shows the DisplayMember text.
''' </summary>
Public Class SoftwareSet
    ''' <summary>
    ''' Replaced by a new instance on load and after each successful save; getUserProfileParameters
    ''' and PB_Save_Click always work with whichever instance is current.
    ''' </summary>
    Private uc_Meter As UC_Meter
    ''' <summary>
    ''' Set only by PB_Save_Click and cleared by PB_Save_MouseUp; it picks which image the button
    ''' shows when the mouse is released.
    ''' </summary>
    Dim bChangeIMG As Boolean

#Region " Windows Form  -  Revised by Designer "
    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Takes the current meter control off the form and disposes it before adding a fresh one at a
    ''' fixed position and size, so a rebuild never leaves two meter controls on the form.
    ''' </summary>
    Private Sub reload_UCMeter()
        Me.Controls.Remove(uc_Meter)
        If uc_Meter IsNot Nothing Then uc_Meter.Dispose()
        uc_Meter = New UC_Meter(True, Color.White, UC_Step12.setMode.softsetting)
        uc_Meter.Location = New System.Drawing.Point(14, 4)
        uc_Meter.Size = New System.Drawing.Size(358, 555)
        Me.Controls.Add(uc_Meter)
    End Sub

    ''' <summary>
    ''' The same three calls run again after a successful save, once the new language resource has
    ''' been set, so all captions and tooltips are rebuilt from it.
    ''' </summary>
    Private Sub SoftwareSet_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        reload_UCMeter()
        getComboData()
        setToolTip()
    End Sub
    Private Sub setToolTip()
        TT_SoftwareSet.SetToolTip(PB_Save, MainForm.Default.rm.GetString("Save"))
    End Sub

    ''' <summary>
    ''' This builds one row per item in dtItems, with the item name and a combo of its supported
    ''' units, then sizes the grid to fit every row.
    ''' </summary>
    Private Sub AddItems(ByVal dtItems As DataTable)
        Dim iTotal_Height As Integer = 0
        For Each dr As DataRow In dtItems.Rows
            ' The item's Value column holds the measure type number; it is cast to MeasureType to
            ' fetch the units that type supports.
            Dim dtUnits As DataTable = PublicFunction.getSoftwareSettingSupportUnit(CType(Convert.ToInt32(dr("Value").ToString), GetDBData.MeasureType))
            For i As Integer = 0 To dtUnits.Rows.Count - 1
                ' Each unit row's first column gets a leading space before being bound to the
                ' combo.
                dtUnits.Rows(i).Item(0) = " " & dtUnits.Rows(i).Item(0)
            Next
            ' An item with no supported units gets no row; the items after it still get theirs.
            If dtUnits.Rows.Count = 0 Then
                Continue For
            End If
            dataGridView1.Rows.Add(New String() {dr("Display").ToString})
            ' The Tag keeps the measure type number as text; findNowUnit finds this row again by
            ' comparing against it.
            dataGridView1.Rows(dataGridView1.Rows.Count - 1).Cells(0).Tag = dr("Value").ToString
            Dim cbo As System.Windows.Forms.DataGridViewComboBoxCell = New DataGridViewComboBoxCell
            cbo.DataSource = Nothing
            cbo.Items.Clear()
            cbo.MaxDropDownItems = 4
            Dim sValue As String = String.Empty
            ' sValue stays empty if the setting read fails or the measure type is not one of the
            ' cases below.
            Try
                Select Case Convert.ToInt32(dr("Value").ToString)
                    Case GetDBData.MeasureType.Glucose
                        sValue = My.Settings.GlucoseUnit.ToString
                    Case GetDBData.MeasureType.Ketone
                        sValue = My.Settings.KetoneUnit.ToString
                    Case GetDBData.MeasureType.CHOL
                        sValue = My.Settings.CHOLUnit.ToString
                    Case GetDBData.MeasureType.UA
                        sValue = My.Settings.UAUnit.ToString
                    Case GetDBData.MeasureType.Lactate
                        sValue = My.Settings.LactateUnit.ToString
                    Case GetDBData.MeasureType.Hb
                        sValue = My.Settings.HbUnit.ToString
                    Case GetDBData.MeasureType.HCT
                        sValue = My.Settings.HCTUnit.ToString
                    Case GetDBData.MeasureType.BP
                        sValue = My.Settings.SBPUnit.ToString
                    Case GetDBData.MeasureType.Thermo
                        sValue = My.Settings.SThermoUnit.ToString
                End Select
            Catch
            End Try
            cbo.DataSource = dtUnits
            cbo.DisplayMember = "Display"
            cbo.ValueMember = "Value"
            cbo.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
            dataGridView1.Rows(dataGridView1.Rows.Count - 1).Cells(1) = cbo
            ' The cell stores the unit's ValueMember form; Grid_CellFormatting swaps it for the
            ' matching Display text when painting.
            dataGridView1.Rows(dataGridView1.Rows.Count - 1).Cells(1).Value = sValue
            dataGridView1.Rows(dataGridView1.Rows.Count - 1).Cells(0).Style.Padding = New Padding(5, 0, 0, 0)
            dataGridView1.Rows(dataGridView1.Rows.Count - 1).Cells(1).Style.Padding = New Padding(0, 0, 0, 0)
            iTotal_Height = iTotal_Height + dataGridView1.Rows(dataGridView1.Rows.Count - 1).Height
        Next
        ' The grid is sized to the header plus the sum of all added row heights plus 2, so it
        ' shows every row without scrolling; skipped items add no height.
        dataGridView1.Height = dataGridView1.ColumnHeadersHeight + iTotal_Height + 2
    End Sub
    Private Sub getComboData()
        ' Rebuilds both grids from scratch. getUserProfileParameters reads DGV_personal by row
        ' position, so the row order set here must stay fixed: language 0, height 1, weight 2,
        ' date format 3.
        DGV_personal.Columns.Clear()
        DGV_personal.Rows.Clear()
        DGV_personal.EditMode = DataGridViewEditMode.EditOnEnter
        Dim dgtext As System.Windows.Forms.DataGridViewColumn = New DataGridViewTextBoxColumn
        dgtext.HeaderText = "Unit_item"
        dgtext.ReadOnly = True
        dgtext.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        DGV_personal.Columns.Add(dgtext)
        Dim dgCombo As System.Windows.Forms.DataGridViewColumn = New DataGridViewComboBoxColumn
        dgCombo.HeaderText = MainForm.Default.rm.GetString("UserProfile_Unit")
        dgCombo.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        DGV_personal.Columns.Add(dgCombo)
        DGV_personal.Columns(0).FillWeight = 100
        DGV_personal.Columns(1).FillWeight = 50
        DGV_personal.ColumnHeadersVisible = False
        DGV_personal.RowHeadersVisible = False
        DGV_personal.AllowUserToAddRows = False
        DGV_personal.DataSource = Nothing
        DGV_personal.Rows.Clear()
        'UserProfile_Language
        DGV_personal.Rows.Add(New String() {MainForm.Default.rm.GetString("SoftwareSet_Lang")})
        DGV_personal.Rows(DGV_personal.Rows.Count - 1).Cells(0).Tag = "Lang"
        Dim cboLang As System.Windows.Forms.DataGridViewComboBoxCell = New DataGridViewComboBoxCell
        cboLang.DataSource = Nothing
        cboLang.Items.Clear()
        cboLang.MaxDropDownItems = 4
        Dim dtLang As New DataTable
        dtLang.Columns.Add("Name", GetType(String))
        dtLang.Columns.Add("Value", GetType(String))
        ' One language choice per row of PublicFunction.dt_Lang: its label is the resource string
        ' "LanguageName_" plus LangResName, and its value is AutoNo, which is what
        ' My.Settings.SLang is compared against.
        For Each r As DataRow In PublicFunction.dt_Lang.Rows
            dtLang.Rows.Add(New Object() {MainForm.Default.rm.GetString("LanguageName_" & r("LangResName").ToString), r("AutoNo").ToString})
        Next
        cboLang.DataSource = dtLang
        cboLang.DisplayMember = "Name"
        cboLang.ValueMember = "Value"
        cboLang.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
        DGV_personal.Rows(DGV_personal.Rows.Count - 1).Cells(1) = cboLang
        DGV_personal.Rows(DGV_personal.Rows.Count - 1).Cells(1).Value = (My.Settings.SLang.ToString)

        'Height
        DGV_personal.Rows.Add(New String() {MainForm.Default.rm.GetString("HeightUnit")})
        DGV_personal.Rows(DGV_personal.Rows.Count - 1).Cells(0).Tag = "Height"
        Dim cboHeight As System.Windows.Forms.DataGridViewComboBoxCell = New DataGridViewComboBoxCell
        cboHeight.DataSource = Nothing
        cboHeight.Items.Clear()
        cboHeight.MaxDropDownItems = 4
        cboHeight.DataSource = PublicFunction.getSoftwareSettingSupportUnit(GetDBData.MeasureType.HeightUnit)
        cboHeight.DisplayMember = "Display"
        cboHeight.ValueMember = "Value"
        cboHeight.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
        DGV_personal.Rows(DGV_personal.Rows.Count - 1).Cells(1) = cboHeight
        DGV_personal.Rows(DGV_personal.Rows.Count - 1).Cells(1).Value = My.Settings.SHeightUnit.ToString

        DGV_personal.Rows.Add(New String() {MainForm.Default.rm.GetString("WeightUnit")})
        DGV_personal.Rows(DGV_personal.Rows.Count - 1).Cells(0).Tag = "Weight"
        Dim cboWeight As System.Windows.Forms.DataGridViewComboBoxCell = New DataGridViewComboBoxCell
        cboWeight.DataSource = Nothing
        cboWeight.Items.Clear()
        cboWeight.MaxDropDownItems = 4
        cboWeight.DataSource = PublicFunction.getSoftwareSettingSupportUnit(GetDBData.MeasureType.WeightUnit)
        cboWeight.DisplayMember = "Display"
        cboWeight.ValueMember = "Value"
        cboWeight.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
        DGV_personal.Rows(DGV_personal.Rows.Count - 1).Cells(1) = cboWeight
        DGV_personal.Rows(DGV_personal.Rows.Count - 1).Cells(1).Value = My.Settings.SWeightUnit.ToString
        ' The date format row below adds 23 to this height when it is present.
        DGV_personal.Height = 2 * 38
        ' The date format row exists only when the settings table's DBVersion is at least 108;
        ' getUserProfileParameters applies the same test before reading row 3.
        If Convert.ToInt32(PublicFunction.dt_SoftSetting.Rows(0)("DBVersion")) >= 108 Then
            DGV_personal.Rows.Add(New String() {MainForm.Default.rm.GetString("UserProfile_DateFormat")})
            DGV_personal.Rows(DGV_personal.Rows.Count - 1).Cells(0).Tag = "Date_Format"
            Dim cboDateFormat As System.Windows.Forms.DataGridViewComboBoxCell = New DataGridViewComboBoxCell
            cboDateFormat.DataSource = Nothing
            cboDateFormat.Items.Clear()
            cboDateFormat.MaxDropDownItems = 4
            Dim dt As DataTable = PublicFunction.getSoftwareSettingSupportUnit(GetDBData.MeasureType.Date_Format)
            cboDateFormat.DataSource = dt
            cboDateFormat.DisplayMember = "Display"
            cboDateFormat.ValueMember = "Value"
            cboDateFormat.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
            cboDateFormat.DropDownWidth = 2
            DGV_personal.Rows(DGV_personal.Rows.Count - 1).Cells(1) = cboDateFormat
            DGV_personal.Rows(DGV_personal.Rows.Count - 1).Cells(1).Value = My.Settings.DateFormat.ToString
            DGV_personal.Height = DGV_personal.Height + 23
            ' The date sample label sits 5 pixels under the personal grid, whose height was just
            ' raised to fit the extra row.
            label1.Location = New Point(label1.Location.X, DGV_personal.Location.Y + DGV_personal.Size.Height + 5)
            Dim i As Int32
            ' Finds the saved date format among the supported formats and shows today's date in
            ' it; the format's Display text is passed as the pattern, the same way
            ' LastColumnComboSelectionChanged does when the choice changes.
            For i = 0 To dt.Rows.Count - 1
                If dt.Rows(i).Item("Value").ToString = My.Settings.DateFormat.ToString Then
                    label1.Text = PublicFunction.DateFormat(PublicFunction.DateTime2String_Date(Date.Now), dt.Rows(i).Item("Display").ToString)
                    Exit For
                End If
            Next
        End If

        'Parameter_Unit
        dataGridView1.Columns.Clear()
        dataGridView1.DataSource = Nothing
        dataGridView1.Rows.Clear()
        Dim dgtext2 As System.Windows.Forms.DataGridViewColumn = New DataGridViewTextBoxColumn
        dgtext2.HeaderText = MainForm.Default.rm.GetString("Parameter_Type")
        dgtext2.ReadOnly = True
        dgtext2.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dataGridView1.Columns.Add(dgtext2)
        Dim dgCombo2 As System.Windows.Forms.DataGridViewColumn = New DataGridViewComboBoxColumn
        dgCombo2.HeaderText = MainForm.Default.rm.GetString("UserProfile_Unit")
        dgCombo2.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dataGridView1.Columns.Add(dgCombo2)
        dataGridView1.Columns(0).FillWeight = 100
        dataGridView1.Columns(1).FillWeight = 50
        dataGridView1.RowHeadersVisible = False
        dataGridView1.AllowUserToAddRows = False

        Dim dt_All As DataTable = Nothing
        Dim sShowColumn As String = String.Empty
        ' Each pass reads one show-flags column from the first settings row, building a table of
        ' enabled parameter types for that column.
        For i As Integer = 0 To 2
            Select Case i
                Case 0
                    sShowColumn = "MPShow"
                Case 1
                    sShowColumn = "BPShow"
                Case 2
                    sShowColumn = "IRTShow"
            End Select


            Dim dt As New DataTable
            Dim iBitPos As Integer = 0
            ' The column's integer becomes a binary string; for a value of 5 this is "101", so bit
            ' positions 0 and 2 are enabled and position 1 is skipped.
            Dim sBits As String = Convert.ToString(Convert.ToInt32(PublicFunction.dt_SoftSetting.Rows(0).Item(sShowColumn).ToString), 2)
            dt.Columns.Add("Display", GetType(String))
            dt.Columns.Add("Value", GetType(String))
            ' This reads the rightmost character first, so iBitPos always equals the bit position
            ' being tested.
            While sBits.Length > 0
                Dim sLastBit As String = sBits.Substring(sBits.Length - 1, 1)
                If sLastBit = "1" Then
                    Dim dr As DataRow = dt.NewRow
                    ' A flag bit becomes a row only when DB2LocalResource returns a non-empty name
                    ' for that column and bit position; the row's Value is the measure type number
                    ' that AddItems later uses.
                    Dim ret As GetDBData.Meter_Measure = PublicFunction.DB2LocalResource(sShowColumn, iBitPos)
                    If ret.Name IsNot Nothing AndAlso ret.Name <> String.Empty Then
                        dr("Display") = ret.Name
                        dr("Value") = CInt(ret.measureType)
                        dt.Rows.Add(dr)
                    End If
                End If
                sBits = sBits.Substring(0, sBits.Length - 1)
                iBitPos += 1
            End While
            ' The first pass's table becomes dt_All and the other two are merged into it; these
            ' tables have no primary key, so Merge appends their rows in column order MPShow,
            ' BPShow, IRTShow.
            If i = 0 Then
                dt_All = dt
            Else
                dt_All.Merge(dt)
            End If

        Next

        ' Rows for parameter types with no supported units are dropped inside AddItems.
        AddItems(dt_All)
    End Sub
    ''' <summary>
    ''' Rebuilds dataGridView1 from the unit table PublicFunction.getMeterUnitShow returns for one
    ''' meter ID. The second column is a text column here, but AddItems still puts a combo cell into
    ''' each row it adds.
    ''' </summary>
    Private Sub getMeterUnit(ByVal sSeleMeterID As String, ByVal bMultiUser As Boolean)
        dataGridView1.Columns.Clear()
        dataGridView1.DataSource = Nothing
        dataGridView1.Rows.Clear()
        Dim dgtext As System.Windows.Forms.DataGridViewColumn = New DataGridViewTextBoxColumn
        dgtext.HeaderText = "Unit_item"
        dgtext.ReadOnly = True
        dgtext.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dataGridView1.Columns.Add(dgtext)
        Dim dgCombo As System.Windows.Forms.DataGridViewColumn = New DataGridViewTextBoxColumn
        dgCombo.HeaderText = MainForm.Default.rm.GetString("UserProfile_Unit")
        dgCombo.AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        dataGridView1.Columns.Add(dgCombo)
        dataGridView1.AutoResizeColumns()
        dataGridView1.RowHeadersVisible = False
        dataGridView1.AllowUserToAddRows = False
        Dim dt As DataTable = PublicFunction.getMeterUnitShow(sSeleMeterID)
        AddItems(dt)
    End Sub
#End Region

    ''' <summary>
    ''' Builds a two-row choice table with localized labels for a wired connection (value "1") and a
    ''' wireless one (value "2").
    ''' </summary>
    Private Function getConway() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("Dispaly", GetType(String))
        dt.Columns.Add("Value", GetType(String))
        dt.Rows.Add(New String() {MainForm.Default.rm.GetString("Conway_Wired"), "1"})
        dt.Rows.Add(New String() {MainForm.Default.rm.GetString("Conway_Wireless"), "2"})
        Return dt
    End Function
    ''' <summary>
    ''' Collects every setting to save as Name/Value rows: the current user number, the personal
    ''' grid values by fixed row position, one row per measure type found in the unit grid, and then
    ''' the meter control's own table merged on.
    ''' </summary>
    Private Function getUserProfileParameters() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("Name", GetType(String))
        dt.Columns.Add("Value", GetType(String))
        dt.Rows.Add(New Object() {"UserNo", PublicFunction.dr_Now_UserProfile("UserNo")})
        ' Cell values here are the combo ValueMember values, which the CellValueChanged handler
        ' puts back after an edit.
        dt.Rows.Add(New Object() {"LanguageNo", DGV_personal.Rows(0).Cells(1).Value.ToString})
        dt.Rows.Add(New Object() {"HeightUnit", DGV_personal.Rows(1).Cells(1).Value.ToString})
        dt.Rows.Add(New Object() {"WeightUnit", DGV_personal.Rows(2).Cells(1).Value.ToString})
        If Convert.ToInt32(PublicFunction.dt_SoftSetting.Rows(0)("DBVersion")) >= 108 Then
            dt.Rows.Add(New Object() {"Date_Format", DGV_personal.Rows(3).Cells(1).Value.ToString})
        End If
        ' Each i from 0 to 8 is matched against MeasureType members to name its setting, and
        ' findNowUnit looks for a unit row tagged with i; an i with no such row adds nothing.
        For i As Integer = 0 To 8
            Dim sID As String = String.Empty
            Select Case i
                Case GetDBData.MeasureType.Glucose
                    sID = "GlucoseUnit"
                Case GetDBData.MeasureType.Ketone
                    sID = "KetoneUnit"
                Case GetDBData.MeasureType.CHOL
                    sID = "CHOLUnit"
                Case GetDBData.MeasureType.UA
                    sID = "UAUnit"
                Case GetDBData.MeasureType.Lactate
                    sID = "LactateUnit"
                Case GetDBData.MeasureType.Hb
                    sID = "HbUnit"
                Case GetDBData.MeasureType.HCT
                    sID = "HCTUnit"
                Case GetDBData.MeasureType.BP
                    sID = "BPUnit"
                Case GetDBData.MeasureType.Thermo
                    sID = "IrtUnit"
            End Select
            Dim sNowUnit As String = findNowUnit(i)
            If sNowUnit <> "-1" Then
                dt.Rows.Add(New Object() {sID, sNowUnit})
            End If
        Next
        ' The meter control returns Nothing when it has no table to give; the whole result is then
        ' Nothing and PB_Save_Click stops without saving.
        Dim dtMeter As DataTable = uc_Meter.getParameter
        If dtMeter Is Nothing Then Return Nothing
        dt.Merge(dtMeter)
        Return dt
    End Function
    ''' <summary>
    ''' This returns the unit value of the row whose Tag equals iMeasureType, or "-1" if there is none.
    ''' </summary>
    Private Function findNowUnit(ByVal iMeasureType As Integer) As String
        ' Each row AddItems adds has its Tag set, so every row can be compared; the first matching
        ' row's stored unit value is returned.
        findNowUnit = "-1"
        For i As Integer = 0 To dataGridView1.Rows.Count - 1
            If dataGridView1.Rows(i).Cells(0).Tag.ToString = iMeasureType.ToString Then
                Return dataGridView1.Rows(i).Cells(1).Value.ToString
            End If
        Next
    End Function
    ''' <summary>
    ''' Hover image; MouseLeave puts back the plain image.
    ''' </summary>
    Private Sub PB_Save_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PB_Save.MouseEnter
        PB_Save.Image = My.Resources.Button_Save_Select
    End Sub

    Private Sub PB_Save_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_Save.MouseDown
        PB_Save.Image = My.Resources.Button_Save_Enter
    End Sub

    ''' <summary>
    ''' If a click was handled before this release, the plain image is shown; otherwise the hover
    ''' image is kept, since the pointer is still over the button.
    ''' </summary>
    Private Sub PB_Save_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_Save.MouseUp
        If bChangeIMG Then
            PB_Save.Image = My.Resources.Button_Save
        Else
            PB_Save.Image = My.Resources.Button_Save_Select
        End If
        bChangeIMG = False
    End Sub

    Private Sub PB_Save_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PB_Save.MouseLeave
        PB_Save.Image = My.Resources.Button_Save
    End Sub

    ''' <summary>
    ''' Checks the meter control first, then builds and saves the parameter table. Only after a
    ''' successful save are the values copied into My.Settings and the screen rebuilt. Every early
    ''' exit puts back the plain button image.
    ''' </summary>
    Private Sub PB_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PB_Save.Click
        bChangeIMG = True
        ' Moving the current cell ends any open combo edit, so the chosen values are in the cells
        ' before they are read. With no row in dataGridView1 there is no edit to end.
        dataGridView1.Focus()
        If dataGridView1.Rows.Count > 0 Then dataGridView1.CurrentCell = dataGridView1.Rows(0).Cells(0)
        ' Result 2 and result 1 each show their own message and stop the save; any other result
        ' goes on to collect the parameters.
        Dim iChk As Integer = uc_Meter.checkUIbySave() '0:檢查完成,ok,1:沒有輸入值,2:輸入值錯誤
        If iChk = 2 Then
            MsgBox(MainForm.Default.rm.GetString("Msg_ComError"), MsgBoxStyle.OkOnly, MainForm.APP_Title)
            PB_Save.Image = My.Resources.Button_Save
            Exit Sub
        ElseIf iChk = 1 Then
            MsgBox(MainForm.Default.rm.GetString("Msg_NotEmpty"), MsgBoxStyle.OkOnly, MainForm.APP_Title)
            PB_Save.Image = My.Resources.Button_Save
            Exit Sub
        End If

        Dim dt As DataTable = getUserProfileParameters()
        If dt Is Nothing Then
            PB_Save.Image = My.Resources.Button_Save
            Exit Sub
        End If
        ' Settings are written only after the profile save succeeds, so a failed save leaves
        ' My.Settings unchanged.
        If PublicFunction.SaveUserProfile(dt) Then
            MsgBox(MainForm.Default.rm.GetString("SoftwareSet_SaveOK"), MsgBoxStyle.OkOnly, MainForm.APP_Title)
            For i As Integer = 0 To dt.Rows.Count - 1
                Dim dr As DataRow = dt.Rows(i)
                '將設定值寫入MySetting
                Select Case dr("Name").ToString
                    Case "UserName"
                    Case "LanguageNo"
                        My.Settings.SLang = CInt(dr("Value").ToString)
                    Case "MeterNo"
                        My.Settings.SMeter = CInt(dr("Value").ToString)
                    Case "MeterUserNo"
                        ' Every non-digit is stripped before converting, so a value such as "U12"
                        ' is stored as 12.
                        My.Settings.SUserNo = CInt(System.Text.RegularExpressions.Regex.Replace(dr("Value").ToString, "[^0-9]", ""))
                    Case "ConWay"
                        My.Settings.SConWay = dr("Value").ToString
                    Case "MeterComPort"
                        My.Settings.SCom = CInt(dr("Value").ToString)

                        'My Setting with Unit
                    Case "GlucoseUnit"
                        My.Settings.GlucoseUnit = CInt(dr("Value").ToString)
                    Case "KetoneUnit"
                        My.Settings.KetoneUnit = CInt(dr("Value").ToString)
                    Case "CHOLUnit"
                        My.Settings.CHOLUnit = CInt(dr("Value").ToString)
                    Case "UAUnit"
                        My.Settings.UAUnit = CInt(dr("Value").ToString)
                    Case "LactateUnit"
                        My.Settings.LactateUnit = CInt(dr("Value").ToString)
                    Case "HbUnit"
                        My.Settings.HbUnit = CInt(dr("Value").ToString)
                    Case "HCTUnit"
                        My.Settings.HCTUnit = CInt(dr("Value").ToString)
                    Case "BPUnit"
                        My.Settings.SBPUnit = CInt(dr("Value").ToString)
                    Case "IrtUnit"
                        My.Settings.SThermoUnit = CInt(dr("Value").ToString)

                    Case "HeightUnit"
                        My.Settings.SHeightUnit = CInt(dr("Value").ToString)
                    Case "WeightUnit"
                        My.Settings.SWeightUnit = CInt(dr("Value").ToString)
                    Case "Date_Format"
                        My.Settings.DateFormat = CInt(dr("Value").ToString)
                End Select

            Next
            ' Settings are saved before the language resource is switched and the screen is
            ' rebuilt, so the rebuild reads the new values.
            My.Settings.Save()
            'save上選定的語系
            MainForm.Default.setLocalResource(My.Settings.SLang.ToString)
            ' The meter control and both grids are recreated so their text comes from the newly
            ' selected language.
            reload_UCMeter()
            getComboData()
            setToolTip()
        Else
            MsgBox(MainForm.Default.rm.GetString("SoftwareSet_SaveFail"), MsgBoxStyle.OkOnly, MainForm.APP_Title)
        End If
        PB_Save.Image = My.Resources.Button_Save
    End Sub

    ''' <summary>Mono's combo cell commits the shown text; this puts back its ValueMember value.</summary>
    Private Sub Grid_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DGV_personal.CellValueChanged, dataGridView1.CellValueChanged
        ' Header cells report an index of -1 and are ignored.
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
        Dim c As DataGridViewComboBoxCell = TryCast(CType(sender, DataGridView)(e.ColumnIndex, e.RowIndex), DataGridViewComboBoxCell)
        If c Is Nothing OrElse c.Value Is Nothing OrElse TypeOf c.DataSource IsNot DataTable Then Exit Sub
        For Each r As DataRow In CType(c.DataSource, DataTable).Rows
            ' The cell value is replaced by the ValueMember of the item whose Display text matches
            ' the committed value, and the search stops at the first match.
            If r(c.DisplayMember).ToString = c.Value.ToString Then c.Value = r(c.ValueMember) : Exit For
        Next
    End Sub

    ''' <summary>Mono's combo cell paints its value; this shows the DisplayMember text of the matching item.</summary>
    Private Sub Grid_CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs) Handles DGV_personal.CellFormatting, dataGridView1.CellFormatting
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse e.Value Is Nothing Then Exit Sub
        Dim c As DataGridViewComboBoxCell = TryCast(CType(sender, DataGridView)(e.ColumnIndex, e.RowIndex), DataGridViewComboBoxCell)
        If c Is Nothing OrElse TypeOf c.DataSource IsNot DataTable Then Exit Sub
        For Each r As DataRow In CType(c.DataSource, DataTable).Rows
            ' Only the display is changed and the cell's stored value stays as it is; a value with
            ' no matching item is shown unchanged.
            If r(c.ValueMember).ToString = e.Value.ToString Then e.Value = r(c.DisplayMember).ToString : e.FormattingApplied = True : Exit For
        Next
    End Sub

    ''' <summary>Mono's combo editor opens at its first item; this opens it at the cell's value.</summary>
    Private Sub Grid_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs) Handles DGV_personal.EditingControlShowing, dataGridView1.EditingControlShowing
        Dim cb As ComboBox = TryCast(e.Control, ComboBox)
        ' The current cell's stored value is the ValueMember, so it can be assigned straight to
        ' SelectedValue.
        If cb IsNot Nothing Then cb.SelectedValue = CType(sender, DataGridView).CurrentCell.Value
    End Sub

    ''' <summary>
    ''' This runs alongside Grid_EditingControlShowing for the personal grid. The editing combo is
    ''' reused between edits, so the handler is removed before it may be added again; without that,
    ''' each edit would attach one more copy.
    ''' </summary>
    Private Sub DGV_personal_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs) Handles DGV_personal.EditingControlShowing
        Dim cb As ComboBox = TryCast(e.Control, ComboBox)

        ' 取消LastColumnComboSelectionChanged事件訂閱
        ' 如果不這樣作, 則每次下拉控件都會快取一個新的事件處理程序
        RemoveHandler cb.SelectedIndexChanged, AddressOf LastColumnComboSelectionChanged

        ' Row 3, column 1 is the date format combo, which only exists when DBVersion is at least
        ' 108.
        If Me.DGV_personal.CurrentCell.RowIndex = 3 AndAlso Me.DGV_personal.CurrentCell.ColumnIndex = 1 Then
            ' 訂閱LastColumnComboSelectionChanged處理程序  
            AddHandler cb.SelectedIndexChanged, AddressOf LastColumnComboSelectionChanged
        End If
    End Sub

    ''' <summary>
    ''' Keeps the date sample label in step with the date format combo while it is still being
    ''' edited, before the value is committed.
    ''' </summary>
    Private Sub LastColumnComboSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim currentcombo As DataGridViewComboBoxEditingControl _
            = TryCast(sender, DataGridViewComboBoxEditingControl)
        Dim dt_1 As DataTable = PublicFunction.getSoftwareSettingSupportUnit(GetDBData.MeasureType.Date_Format)
        For i As Int32 = 0 To dt_1.Rows.Count - 1
            ' The combo's shown text is checked against the supported date formats' Display
            ' values, and the matching text itself is used as the pattern for today's date.
            If dt_1.Rows(i).Item("Display").ToString = currentcombo.EditingControlFormattedValue.ToString Then
                label1.Text = PublicFunction.DateFormat(PublicFunction.DateTime2String_Date(Date.Now), currentcombo.EditingControlFormattedValue.ToString)
                Exit For
            End If
        Next
    End Sub

End Class
