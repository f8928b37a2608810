' Edits the current user's profile record, held in dr_Now_UserProfile, and the user's lower and
' upper target range for each measure type shown. On load the form fills the text boxes and
' converts height and weight into the units chosen in settings. It also rebuilds a four-column
' grid of target ranges from the software settings and lays the rows out so a hidden name row
' takes no space. Grid edits are checked cell by cell in CellValidating. Saving runs every check
' again in a fixed order, then builds a Name/Value parameter table for SaveUserProfile.
' bIsShowMessageBox is set by the save click and read by the button's MouseUp handler to pick the
' button image.
Imports System.Drawing.Drawing2D

Public Class UserProfile

    ''' <summary>
    ''' Set to True on every exit from PB_Save_Click. PB_Save_MouseUp reads and clears it, so the
    ''' button returns to its plain image after a save attempt instead of keeping the hover image.
    ''' </summary>
    Private bIsShowMessageBox As Boolean

    Public Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

    End Sub

#Region "使用者介面"

    ''' <summary>
    ''' Order matters here: AdjustObj builds the grid first, then the rows are repositioned, then
    ''' the localized texts and units are applied, and only then are the record's values written
    ''' into controls whose unit layout is already set.
    ''' </summary>
    Private Sub UserProfile_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        DTP_Birthday.Format = DateTimePickerFormat.Custom
        DTP_Birthday.CustomFormat = MainForm.sDateFormat


        AdjustObj()

        ' With the name hidden, the name label and box are moved onto the user ID row, so every
        ' row chained 30 pixels below them moves up one step. For example, with Label1 at Y=20,
        ' Label2 goes to 20 and Label3 to 50 instead of 80.
        If showName = False Then
            Label2.Location = New Point(Label2.Location.X, Label1.Location.Y)
            TB_UserName.Location = New Point(TB_UserName.Location.X, TB_UserID.Location.Y)

        End If

        Label2.Visible = showName
        Label3.Location = New Point(Label3.Location.X, Label2.Location.Y + 30)
        Label4.Location = New Point(Label4.Location.X, Label3.Location.Y + 30)
        Label5.Location = New Point(Label5.Location.X, Label4.Location.Y + 30)
        ' The height unit labels Label21 and Label22 share the height row, and Label23 shares the
        ' weight row. The height inputs follow the same 30 pixel chain starting from TB_UserName.
        Label21.Location = New Point(Label21.Location.X, Label4.Location.Y + 30)
        Label22.Location = New Point(Label22.Location.X, Label4.Location.Y + 30)
        Label6.Location = New Point(Label6.Location.X, Label5.Location.Y + 30)
        Label23.Location = New Point(Label23.Location.X, Label5.Location.Y + 30)

        TB_UserName.Visible = showName
        DTP_Birthday.Location = New Point(DTP_Birthday.Location.X, TB_UserName.Location.Y + 30)
        RB_Male.Location = New Point(RB_Male.Location.X, DTP_Birthday.Location.Y + 30)
        RB_Female.Location = New Point(RB_Female.Location.X, DTP_Birthday.Location.Y + 30)

        TB_Height.Location = New Point(TB_Height.Location.X, RB_Male.Location.Y + 30)
        TB_Height1.Location = New Point(TB_Height1.Location.X, RB_Male.Location.Y + 30)
        TB_Weight.Location = New Point(TB_Weight.Location.X, TB_Height.Location.Y + 30)

        Label1.Text = MainForm.Default.rm.GetString("UserProfile_UserID")
        Label2.Text = MainForm.Default.rm.GetString("UserName")
        Label3.Text = MainForm.Default.rm.GetString("UserProfile_Birthday")
        Label4.Text = MainForm.Default.rm.GetString("UserProfile_Sex")
        Label5.Text = MainForm.Default.rm.GetString("UserProfile_Height")
        Label6.Text = MainForm.Default.rm.GetString("UserProfile_Weight")
        RB_Male.Text = MainForm.Default.rm.GetString("Sex_M")
        RB_Female.Text = MainForm.Default.rm.GetString("Sex_F")
        TabPage1.Text = MainForm.Default.rm.GetString("UserData")
        ' Only the cm and Feet_Inch values change the second height box; any other setting value
        ' leaves its visibility as designed. The inch box and its label exist only for the
        ' feet/inch split.
        If My.Settings.Default.SHeightUnit = UnitType.cm Then
            TB_Height1.Visible = False
            Label22.Visible = False
            Label21.Text = MainForm.Default.rm.GetString("HeightUnit_cm")
        ElseIf My.Settings.Default.SHeightUnit = UnitType.Feet_Inch Then
            TB_Height1.Visible = True
            Label22.Visible = True
            Label21.Text = MainForm.Default.rm.GetString("UserProfile_feet")
            Label22.Text = MainForm.Default.rm.GetString("UserProfile_inch")
        End If

        If My.Settings.Default.SWeightUnit = UnitType.bounds Then
            Label23.Text = MainForm.Default.rm.GetString("WeightUnit_pound")

        ElseIf My.Settings.Default.SWeightUnit = UnitType.kg Then
            Label23.Text = MainForm.Default.rm.GetString("WeightUnit_kg")
        End If

        TB_UserID.Text = dr_Now_UserProfile("UserID").ToString
        TB_UserName.Text = dr_Now_UserProfile("UserName").ToString

        ' Birthday is stored as text and parsed by string2DateTime_Date; getUserProfileParameters
        ' writes it back with DateTime2String_Date.
        DTP_Birthday.Value = string2DateTime_Date(dr_Now_UserProfile("Birthday").ToString)

        ' Gender "0" means male; any other value, including an empty one, selects female. The save
        ' writes '0' or '1' to match.
        If dr_Now_UserProfile("Gender").ToString = "0" Then
            RB_Male.Checked = True
            RB_Female.Checked = False
        Else
            RB_Male.Checked = False
            RB_Female.Checked = True

        End If

        ' Height is stored in a single unit. In cm mode it is shown as is with one decimal, for
        ' example 170 gives "170.0". The inch box is set to "0" so the save can still convert it
        ' to a number. Otherwise the stored value is split into feet and inches by the two
        ' chFormValue helpers.
        If My.Settings.Default.SHeightUnit = UnitType.cm Then
            TB_Height.Text = String.Format("{0:F1}", Convert.ToSingle(dr_Now_UserProfile("Height")))
            TB_Height1.Text = "0"

        Else

            TB_Height.Text = String.Format("{0:F1}", chFormValue_Height_Feet(Convert.ToSingle(dr_Now_UserProfile("Height"))))
            TB_Height1.Text = String.Format("{0:F1}", chFormValue_Height_Inch(Convert.ToSingle(dr_Now_UserProfile("Height"))))

        End If

        ' Weight is shown as stored when the unit is kg; any other unit goes through
        ' chFormValue_Weight before formatting with one decimal.
        If My.Settings.Default.SWeightUnit = UnitType.kg Then
            TB_Weight.Text = String.Format("{0:F1}", Convert.ToSingle(dr_Now_UserProfile("Weight")))
        Else
            TB_Weight.Text = String.Format("{0:F1}", chFormValue_Weight(Convert.ToSingle(dr_Now_UserProfile("Weight"))))
        End If

        setToolTip()

    End Sub

    Private Sub setToolTip()
        TT_UserProfile.SetToolTip(PB_Save, MainForm.Default.rm.GetString("Save"))
    End Sub

    ''' <summary>
    ''' Rebuilds the target-range grid from scratch. Its four columns are a read-only name, editable
    ''' lower and upper bounds, and a read-only unit. It runs on load and again after a successful
    ''' save, so the grid shows the ranges as now stored.
    ''' </summary>
    Private Sub AdjustObj()
        dataGridView1.Columns.Clear()
        dataGridView1.Rows.Clear()

        ' EditOnEnter puts a selected editable cell straight into edit mode, so typed values go
        ' through CellValidating when focus leaves the cell.
        dataGridView1.EditMode = DataGridViewEditMode.EditOnEnter
        Dim aColumn As DataGridViewColumn = New DataGridViewTextBoxColumn()
        aColumn.HeaderText = MainForm.Default.rm.GetString("UserProfile_TargetSetting")


        aColumn.ReadOnly = True
        aColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dataGridView1.Columns.Add(aColumn)
        aColumn = New DataGridViewTextBoxColumn()
        aColumn.HeaderText = MainForm.Default.rm.GetString("UserProfile_Lower")
        aColumn.ReadOnly = False
        aColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dataGridView1.Columns.Add(aColumn)

        aColumn = New DataGridViewTextBoxColumn()
        aColumn.HeaderText = MainForm.Default.rm.GetString("UserProfile_Upper")
        aColumn.ReadOnly = False
        aColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dataGridView1.Columns.Add(aColumn)

        aColumn = New DataGridViewTextBoxColumn()
        aColumn.HeaderText = MainForm.Default.rm.GetString("UserProfile_Unit")
        aColumn.ReadOnly = True
        aColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dataGridView1.Columns.Add(aColumn)
        dataGridView1.AutoResizeColumns()
        dataGridView1.RowHeadersVisible = False
        dataGridView1.AllowUserToAddRows = False


        dataGridView1.BackgroundColor = Color.White


        ' The MP, BP and IRT display settings are merged into the first table so AddItems walks a
        ' single list of measure types.
        Dim dtMPShow As DataTable = getSoftwareSetting("MPShow")
        Dim dtBPShow As DataTable = getSoftwareSetting("BPShow")
        Dim dtIRTShow As DataTable = getSoftwareSetting("IRTShow")


        dtMPShow.Merge(dtBPShow)
        dtMPShow.Merge(dtIRTShow)


        AddItems(dtMPShow)
    End Sub

    ''' <summary>
    ''' Each source row's Value column is a measure type. A BP row expands into three grid rows;
    ''' every other type gives one row. Column 0 stores the type as a string Tag, and the bound
    ''' cells store it as an integer Tag. Later code reads these tags back instead of looking up the
    ''' source table.
    ''' </summary>
    Private Sub AddItems(ByVal dtShow As DataTable)
        dataGridView1.DataSource = Nothing
        dataGridView1.Rows.Clear()

        Dim heightlimit As Integer = 0


        For Each dr As DataRow In dtShow.Rows
            ' Value must hold an integer; a non-numeric value makes Convert.ToInt32 throw.
            Dim profileType As Integer = Convert.ToInt32(dr("Value").ToString)
            Dim count As Integer = 1
            If profileType = GetDBData.MeasureType.BP Then
                count = 3
            End If

            ' For BP, i runs 0 to 2 and profileType becomes BP_Sys, BP_Sys+1 and BP_Sys+2. Because
            ' profileType is overwritten, the later branches test count rather than the type.
            For i As Integer = 0 To count - 1
                If count = 3 Then
                    profileType = i + GetDBData.MeasureType.BP_Sys
                End If

                Dim unitname As String = getUserSetting_Unit_Name(profileType)
                If count = 3 Then
                    dataGridView1.Rows.Add(New String() {getProfileTypeName_BP(profileType)})
                Else
                    dataGridView1.Rows.Add(New String() {dr("Display").ToString})
                End If

                ' This string Tag is the row's type key, read back by getUserProfileParameters and
                ' by CellValidating through Convert.ToInt32.
                dataGridView1.Rows(dataGridView1.Rows.Count - 1).Cells(0).Tag = profileType.ToString

                Dim col1Cell As DataGridViewTextBoxCell = New DataGridViewTextBoxCell()
                col1Cell.ReadOnly = False


                ' getUserProfil_TargerRange returns the lower bound when its second argument is
                ' False and the upper bound when it is True; both come back in display form.
                col1Cell.Value = getUserProfil_TargerRange(profileType, False)
                dataGridView1.Rows(dataGridView1.Rows.Count - 1).Cells(1) = col1Cell
                dataGridView1.Rows(dataGridView1.Rows.Count - 1).Cells(1).Tag = profileType
                ' For Ketone and CHOL only the lower bound is made read-only; the upper bound
                ' stays editable.
                If profileType = GetDBData.MeasureType.Ketone OrElse profileType = GetDBData.MeasureType.CHOL Then
                    dataGridView1.Rows(dataGridView1.Rows.Count - 1).Cells(1).ReadOnly = True
                End If

                Dim col2Cell As DataGridViewTextBoxCell = New DataGridViewTextBoxCell()

                col2Cell.Value = getUserProfil_TargerRange(profileType, True)
                dataGridView1.Rows(dataGridView1.Rows.Count - 1).Cells(2) = col2Cell
                dataGridView1.Rows(dataGridView1.Rows.Count - 1).Cells(2).Tag = profileType
                Dim col3Cell As DataGridViewTextBoxCell = New DataGridViewTextBoxCell()
                col3Cell.Value = unitname


                dataGridView1.Rows(dataGridView1.Rows.Count - 1).Cells(3) = col3Cell

                ' Sums the row heights so the grid can be shrunk to fit its rows below.
                heightlimit = heightlimit + dataGridView1.Rows(dataGridView1.Rows.Count - 1).Height
            Next
        Next
        ' The grid only shrinks, never grows. With a 23 pixel header and five 22 pixel rows, the
        ' target is 23 + 110 + 2 = 135. A 200 pixel grid becomes 135, while a 100 pixel grid keeps
        ' its size and scrolls.
        If dataGridView1.Height >= dataGridView1.ColumnHeadersHeight + heightlimit + 2 Then
            dataGridView1.Height = dataGridView1.ColumnHeadersHeight + heightlimit + 2
        End If
        dataGridView1.AutoResizeColumns()
    End Sub


#End Region

#Region "線化檔案相關函式"

    ''' <summary>
    ''' Builds the Name/Value pairs handed to SaveUserProfile. Text values are wrapped in single
    ''' quotes with embedded quotes doubled, so O'Neil becomes 'O''Neil'. Numbers are written
    ''' without quotes using the invariant culture.
    ''' </summary>
    Private Function getUserProfileParameters() As DataTable
        Dim dtParameters As New DataTable
        dtParameters.Columns.Add("Name", GetType(String))
        dtParameters.Columns.Add("Value", GetType(String))
        dtParameters.Rows.Add(New Object() {"UserNo", dr_Now_UserProfile("UserNo").ToString})

        dtParameters.Rows.Add(New Object() {"UserID", "'" & TB_UserID.Text.Trim.Replace("'", "''") & "'"})
        dtParameters.Rows.Add(New Object() {"UserName", "'" & TB_UserName.Text.Trim.Replace("'", "''") & "'"})

        dtParameters.Rows.Add(New Object() {"Birthday", "'" & DateTime2String_Date(DTP_Birthday.Value) & "'"})

        dtParameters.Rows.Add(New Object() {"Gender", If(RB_Male.Checked, "'0'", "'1'")})

        ' chDBValue_Height always gets both boxes; in cm mode the inch box holds the "0" set at
        ' load. Both Convert.ToSingle calls use the current culture.
        Dim dValue As Double = chDBValue_Height(Convert.ToSingle(TB_Height.Text), Convert.ToSingle(TB_Height1.Text))

        ' "F" with the invariant culture gives two decimals and a dot, so 170 is written as
        ' "170.00".
        dtParameters.Rows.Add(New Object() {"Height", dValue.ToString("F", Globalization.CultureInfo.InvariantCulture)})


        dValue = chDBValue_Weight(Convert.ToSingle(TB_Weight.Text))
        dtParameters.Rows.Add(New Object() {"Weight", dValue.ToString("F", Globalization.CultureInfo.InvariantCulture)})

        ' Each grid row adds two parameters, whose names come from getUserProfileLoAndUp with
        ' False for the lower bound and True for the upper.
        For i As Integer = 0 To dataGridView1.Rows.Count - 1
            Dim profileType As Integer = Convert.ToInt32(dataGridView1.Rows(i).Cells(0).Tag.ToString)

            ' ValueChangeByUnit converts the displayed value using the cell's integer type Tag.
            ' Commas are then turned into dots, so a result such as "5,5" from a decimal-comma
            ' culture is stored as "5.5".
            Dim tmpLow As String = ValueChangeByUnit(Convert.ToInt32(dataGridView1.Rows(i).Cells(1).Tag.ToString), dataGridView1.Rows(i).Cells(1).Value.ToString)
            tmpLow = tmpLow.Replace(","c, "."c)
            dtParameters.Rows.Add(New Object() {getUserProfileLoAndUp(profileType, False), tmpLow})

            Dim tmpUp As String = ValueChangeByUnit(Convert.ToInt32(dataGridView1.Rows(i).Cells(2).Tag.ToString), dataGridView1.Rows(i).Cells(2).Value.ToString)
            tmpUp = tmpUp.Replace(","c, "."c)
            dtParameters.Rows.Add(New Object() {getUserProfileLoAndUp(profileType, True), tmpUp.ToString})


        Next
        Return dtParameters
    End Function

#End Region

#Region "按鈕"

    Private Sub PB_Save_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PB_Save.MouseEnter

        PB_Save.Image = My.Resources.Button_Save_Select
    End Sub

    Private Sub PB_Save_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_Save.MouseDown
        PB_Save.Image = My.Resources.Button_Save_Enter
    End Sub

    ''' <summary>
    ''' Windows Forms raises Click before MouseUp, so a save attempt has already set the flag when
    ''' this runs. The plain image is shown once and the flag cleared; a normal click leaves the
    ''' hover image.
    ''' </summary>
    Private Sub PB_Save_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_Save.MouseUp
        If bIsShowMessageBox Then
            bIsShowMessageBox = False
            PB_Save.Image = My.Resources.Button_Save
        Else
            PB_Save.Image = My.Resources.Button_Save_Select
        End If
    End Sub

    Private Sub PB_Save_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PB_Save.MouseLeave
        PB_Save.Image = My.Resources.Button_Save
    End Sub

    ''' <summary>
    ''' The checks run in a fixed order, and each one stops the save at its first failure: the grid
    ''' must commit, the ID must be non-empty and unused, then height, inch (feet/inch mode only),
    ''' weight, lower not above upper, and each bound's format.
    ''' </summary>
    Private Sub PB_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PB_Save.Click

        ' Moving the current cell ends any edit in progress, so CellValidating runs on it first.
        ' If the move throws, for example when the grid has no rows, the save stops without a
        ' message.
        dataGridView1.Focus()
        Try
            dataGridView1.CurrentCell = dataGridView1.Rows(0).Cells(0)
        Catch
            bIsShowMessageBox = True
            Exit Sub
        End Try


        If TB_UserID.Text.Trim = "" Then
            MessageBox.Show(MainForm.Default.rm.GetString("Msg_NotEmpty"), MainForm.APP_Title)
            bIsShowMessageBox = True
            Exit Sub
        End If

        ' checkUserIDExist is called with False as its second argument; a True result blocks the
        ' save with the duplicate-ID message.
        If checkUserIDExist(TB_UserID.Text, False) Then
            MessageBox.Show(MainForm.Default.rm.GetString("Msg_UserIDExist"), MainForm.APP_Title)
            bIsShowMessageBox = True
            Exit Sub

        End If

        If Not Check_Height() Then
            TB_Height.Focus()
            bIsShowMessageBox = True
            Exit Sub
        End If

        ' The inch box is checked only in feet/inch mode; in cm mode it holds "0" and is not
        ' shown.
        If My.Settings.Default.SHeightUnit = UnitType.Feet_Inch AndAlso Not Check_Inch() Then
            TB_Height1.Focus()
            bIsShowMessageBox = True
            Exit Sub
        End If

        If Not Check_Weight() Then
            TB_Weight.Focus()
            bIsShowMessageBox = True
            Exit Sub
        End If

        If Not Check_TargetSetting() Then
            bIsShowMessageBox = True
            Exit Sub
        End If


        ' j covers only the lower and upper columns. The first cell that fails is selected so the
        ' user lands on it.
        For i As Integer = 0 To dataGridView1.Rows.Count - 1
            For j As Integer = 1 To 2
                If Not check_intFloat(dataGridView1.Rows(i).Cells(j).Value.ToString, Convert.ToInt32(dataGridView1.Rows(i).Cells(j).Tag.ToString)) Then
                    dataGridView1.Focus()
                    dataGridView1.CurrentCell = dataGridView1(j, i)
                    bIsShowMessageBox = True
                    Exit Sub
                End If
            Next
        Next


        Dim bOK As Boolean = False

        Dim dtParameters As DataTable = getUserProfileParameters()

        bOK = SaveUserProfile(dtParameters)
        If bOK Then

            ' Only after a successful write is the ID stored as the settings' current user. The
            ' grid is then reloaded from storage and the main form's user name refreshed.
            My.Settings.Default.SUserID = TB_UserID.Text.Trim
            MsgBox(MainForm.Default.rm.GetString("SoftwareSet_SaveOK"), , MainForm.APP_Title)

            AdjustObj()
            MainForm.Default.REflashUserName()

        Else
            MsgBox(MainForm.Default.rm.GetString("SoftwareSet_SaveFail"), , MainForm.APP_Title)


        End If
        ' Also set after a failed save, so MouseUp restores the plain image in both cases.
        bIsShowMessageBox = True
    End Sub

#End Region

#Region "檢查數值格式、範圍是否正確"
    ''' <summary>
    ''' sValue is the value and iType is its profile type. The value is rejected without a message when
    ''' IsInteger returns False. If checkUnit_Decimal rejects the value, it still passes when
    ''' IsInteger sets bInteger; otherwise the integer message is shown.
    ''' </summary>
    Private Function check_intFloat(ByVal sValue As String, ByVal iType As Integer) As Boolean
        Dim bDecimalOK As Boolean = checkUnit_Decimal(sValue, iType)

        Dim bDigitsOnly As Boolean = False
        Dim bInteger As Boolean = False
        bDigitsOnly = IsInteger(sValue, bInteger)

        If bDigitsOnly Then
            If bDecimalOK Then
                Return True
            Else
                ' This is the only case here that shows a message. When IsInteger returns False
                ' the method returns False silently, and callers such as CellValidating show their
                ' own numeric message earlier.
                If bInteger = False Then
                    MessageBox.Show(MainForm.Default.rm.GetString("MSG_Integer"), MainForm.APP_Title)
                    Return False
                End If

                Return True
            End If

        Else
            Return False
        End If


    End Function

    ''' <summary>
    ''' Equal bounds pass; only a lower value strictly above the upper one fails. For example, 80
    ''' and 70 fail, and the lower cell of that row is selected.
    ''' </summary>
    Private Function Check_TargetSetting() As Boolean
        For i As Integer = 0 To dataGridView1.Rows.Count - 1
            If Convert.ToSingle(dataGridView1.Rows(i).Cells(1).Value.ToString) > Convert.ToSingle(dataGridView1.Rows(i).Cells(2).Value.ToString) Then
                MsgBox(MainForm.Default.rm.GetString("MSG_Upper_Lower"), , MainForm.APP_Title)
                dataGridView1.Focus()
                dataGridView1.CurrentCell = dataGridView1.Rows(i).Cells(1)
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' The brush spans the whole client rectangle while only the clip rectangle is filled, so a
    ''' partial repaint keeps the same white-to-steel-blue gradient position.
    ''' </summary>
    Private Sub TabPage1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TabPage1.Paint
        Using brush As New _
           LinearGradientBrush(TabPage1.ClientRectangle, _
                               Color.White, _
                              Color.SteelBlue, _
                               LinearGradientMode.Vertical)
            e.Graphics.FillRectangle(brush, e.ClipRectangle)
        End Using
    End Sub

    ''' <summary>
    ''' Returns the upper/lower message text when low is greater than height, otherwise an empty
    ''' string.
    ''' </summary>
    Private Function Compare2Num(ByVal low As String, ByVal height As String) As String

        If Convert.ToSingle(low) > Convert.ToSingle(height) Then
            Return MainForm.Default.rm.GetString("MSG_Upper_Lower")
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Trims and rounds with Round4To5, then writes the rounded value back into the box before the
    ''' invariant parse and the 0 to 999 range check. The box therefore keeps the rounded text even
    ''' when a later check fails.
    ''' </summary>
    Private Function Check_Height() As Boolean
        TB_Height.Text = TB_Height.Text.Trim()

        If PublicFunction.IsNumeric(TB_Height.Text) Then
            TB_Height.Text = Convert.ToString(Round4To5(Convert.ToSingle(TB_Height.Text)))
            Dim k As Double
            If Double.TryParse(TB_Height.Text, Globalization.NumberStyles.Any, Globalization.NumberFormatInfo.InvariantInfo, k) = False Then
                MsgBox(MainForm.Default.rm.GetString("MSG_Numeric"), , MainForm.APP_Title)
                Return False
            End If

            If CheckTypeAndRange2(TB_Height.Text, 0, 999) = False Then
                MsgBox(MainForm.Default.rm.GetString("MSG_Value_0To999"), , MainForm.APP_Title)
                Return False
            End If
            Return True
        Else
            MsgBox(MainForm.Default.rm.GetString("MSG_Numeric"), , MainForm.APP_Title)
            Return False
        End If

    End Function
    ''' <summary>
    ''' Same steps as Check_Height, applied to the inch box.
    ''' </summary>
    Private Function Check_Inch() As Boolean
        TB_Height1.Text = TB_Height1.Text.Trim()

        If PublicFunction.IsNumeric(TB_Height1.Text) Then
            TB_Height1.Text = Convert.ToString(Round4To5(Convert.ToSingle(TB_Height1.Text)))
            Dim k As Double
            If Double.TryParse(TB_Height1.Text, Globalization.NumberStyles.Any, Globalization.NumberFormatInfo.InvariantInfo, k) = False Then
                MsgBox(MainForm.Default.rm.GetString("MSG_Numeric"), , MainForm.APP_Title)
                Return False
            End If

            If CheckTypeAndRange2(TB_Height1.Text, 0, 999) = False Then
                MsgBox(MainForm.Default.rm.GetString("MSG_Value_0To999"), , MainForm.APP_Title)
                Return False
            End If
            Return True
        Else
            MsgBox(MainForm.Default.rm.GetString("MSG_Numeric"), , MainForm.APP_Title)
            Return False
        End If

    End Function
    ''' <summary>
    ''' Same steps as Check_Height, applied to the weight box.
    ''' </summary>
    Private Function Check_Weight() As Boolean
        TB_Weight.Text = TB_Weight.Text.Trim()

        If PublicFunction.IsNumeric(TB_Weight.Text) Then
            TB_Weight.Text = Convert.ToString(Round4To5(Convert.ToSingle(TB_Weight.Text)))
            Dim k As Double
            If Double.TryParse(TB_Weight.Text, Globalization.NumberStyles.Any, Globalization.NumberFormatInfo.InvariantInfo, k) = False Then
                MsgBox(MainForm.Default.rm.GetString("MSG_Numeric"), , MainForm.APP_Title)
                Return False
            End If

            If CheckTypeAndRange2(TB_Weight.Text, 0, 999) = False Then
                MsgBox(MainForm.Default.rm.GetString("MSG_Value_0To999"), , MainForm.APP_Title)
                Return False
            End If
            Return True
        Else
            MsgBox(MainForm.Default.rm.GetString("MSG_Numeric"), , MainForm.APP_Title)
            Return False
        End If

    End Function

    ''' <summary>
    ''' Checks only the lower and upper columns. The value must be numeric, parse with the invariant
    ''' culture and lie within 0 to 999. It must also suit the row's type through check_intFloat and
    ''' keep lower not above upper against the other cell of the row. For example, with lower 70,
    ''' typing 60 as the upper bound fails because 70 &gt; 60.
    ''' </summary>
    Private Sub dataGridView1_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dataGridView1.CellValidating
        If e.ColumnIndex = 1 OrElse e.ColumnIndex = 2 Then
            Dim bOK As Boolean = True
            If dataGridView1.Rows.Count > 0 Then
                Dim newValue As String = e.FormattedValue.ToString().Trim()
                If PublicFunction.IsNumeric(newValue) Then
                    Dim k As Double
                    If Double.TryParse(newValue, Globalization.NumberStyles.Any, Globalization.NumberFormatInfo.InvariantInfo, k) = False Then
                        MessageBox.Show(MainForm.Default.rm.GetString("MSG_Numeric"), MainForm.APP_Title)
                        bOK = False
                    End If

                    If bOK Then
                        If CheckTypeAndRange2(newValue, 0, 999) = False Then
                            MessageBox.Show(MainForm.Default.rm.GetString("MSG_Value_0To999"), MainForm.APP_Title)
                            bOK = False
                        End If
                    End If

                    If bOK Then
                        ' The type comes from the column 0 Tag written by AddItems.
                        If Not check_intFloat(newValue, Convert.ToInt32(dataGridView1(0, e.RowIndex).Tag.ToString)) Then
                            bOK = False
                        End If
                    End If
                Else
                    MessageBox.Show(MainForm.Default.rm.GetString("MSG_Numeric"), MainForm.APP_Title)
                    bOK = False
                End If


                If bOK Then
                    If e.ColumnIndex = 1 Then
                        If Convert.ToSingle(newValue) > Convert.ToSingle(dataGridView1.Rows(e.RowIndex).Cells(2).Value.ToString) Then
                            bOK = False
                        End If
                    Else
                        If Convert.ToSingle(dataGridView1.Rows(e.RowIndex).Cells(1).Value.ToString) > Convert.ToSingle(newValue) Then
                            bOK = False
                        End If
                    End If


                    If bOK = False Then
                        MsgBox(MainForm.Default.rm.GetString("MSG_Upper_Lower"), , MainForm.APP_Title)
                    End If
                End If
            End If

            ' Cancel keeps focus in the cell, and CancelEdit puts back the value it had before the
            ' edit.
            If Not bOK Then
                e.Cancel = True
                dataGridView1.CancelEdit()
            End If
        End If
    End Sub


#End Region




End Class
