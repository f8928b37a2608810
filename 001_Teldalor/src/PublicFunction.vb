' Holds process-wide state and helpers for the meter data program. The state is the cached
' settings, user-profile and meter tables, the current user's profile row, and one GetDBData
' instance through which every database read and write here passes. Stored readings are converted
' to the units chosen in My.Settings and rounded by the mode that getMeterRound reads for each
' meter, while ValueChangeByUnit turns typed text back into stored numbers. Codes become localized
' text through MainForm.Default.rm.GetString. The report routines sort converted readings into
' above, within and below buckets and summarize each with DataTable.Compute. dt_SoftSetting,
' dt_AllMeter and dr_Now_UserProfile must be filled before the methods that index them are called.
Imports System.Text.RegularExpressions
Imports System.Resources
Imports System.Globalization
Imports TeldaLor.PcLink.Meter.Record
''' <summary>
''' Every member is Shared, so each field below exists once for the whole process and is read and
''' written by every caller of these methods.
''' </summary>
Friend NotInheritable Class PublicFunction

    ''' <summary>
    ''' dt_SoftSetting is read only at Rows(0) by getSoftwareSetting, so it needs at least one row.
    ''' dt_ALL_UserProfile is replaced as a whole by update_Now_UserProfile and scanned by
    ''' checkUserIDExist. dt_AllMeter is scanned by getMeterRound and must hold AutoNo, MPRound,
    ''' BPRound and IrtRound columns.
    ''' </summary>
    Public Shared dt_SoftSetting, dt_Lang, dt_ALL_UserProfile, dt_AllMeter As DataTable
    ''' <summary>
    ''' The current user's row. getUserProfil_TargerRange, getTarget, getUserSetting_Unit_Name,
    ''' SaveUserProfile and update_Now_UserProfile_MeterConnectInfo index it without a Nothing
    ''' check, so it must be set first; checkUserIDExist is the one method here that tolerates
    ''' Nothing.
    ''' </summary>
    Public Shared dr_Now_UserProfile As DataRow
    Public Shared showName As Boolean = True
    ''' <summary>
    ''' The single GetDBData instance behind every wrapper in this class; as a Shared field
    ''' initializer it is created before the class is first used and is shared by all callers.
    ''' </summary>
    Private Shared dbData As New GetDBData
    Public Shared WorkWidth As Short = 0
    Public Shared WorkHeight As Short = 0
    Public Shared MAX_User As Short = 5
    Public Shared rm As ResourceManager

    ''' <summary>
    ''' Values 1 to 8 are exactly the numbers findTimeSlot returns for a time of day, and Slot2Lang
    ''' maps each of them, plus All (99), to a resource string; findTimeSlot's 0 has no member here.
    ''' </summary>
    Enum SlotRange
        Morning = 1
        Before_breakfast = 2
        After_breakfast = 3
        Before_lunch = 4
        After_lunch = 5
        Before_dinner = 6
        After_dinner = 7
        Night = 8
        All = 99
    End Enum

    ''' <summary>
    ''' DateRange2Lang maps each member to a resource string; the gaps between year (4), All (99)
    ''' and Userdefine (100) mean these codes are not a contiguous range.
    ''' </summary>
    Enum DateRange
        Month_1 = 1
        Month_2 = 2
        halfyear = 3
        year = 4
        All = 99
        Userdefine = 100
    End Enum

    ''' <summary>
    ''' Codes used by MeterSlotType2Lang, MS_Color and getMSChart_MarkStyle. All (99) is the value
    ''' the getSeries_infomation_* overloads test for to build one series per combo box entry
    ''' instead of one for the selection.
    ''' </summary>
    Enum MeterSlotType
        Gen = 0
        AC = 1
        PC = 2
        QC = 3
        Exercise = 4
        BedTime = 5
        All = 99
    End Enum

    ''' <summary>
    ''' Each member is a distinct power of two. The My.Settings unit fields and the profile unit
    ''' columns hold these numbers, and getUnitString turns them into labels. For a unit setting
    ''' they have no branch for, most conversion functions return 1, ThermoValueTransfer returns 0
    ''' and ValueChangeByUnit returns "0".
    ''' </summary>
    Public Enum UnitType
        mgdL = 1 'Normal-Highest-Lowest - Glucose -6S039 LCD 符號 mg/dL
        mmolL = 2 'Normal-Highest-Lowest - Glucose-6B01 6E04 LCD 符號 mmol/L
        umolL = 4 'Uric acid - 6S039 LCD 符號 umol/L
        gdL = 8 'Uric acid&Cholesterol - 6E04 LCD 符號 g/dL
        percentage = 16 '%
        mmHg = 32 '血壓
        Kpa = 64 '血壓
        C = 128 '體溫
        F = 256 '體溫
        cm = 512
        Feet_Inch = 1024
        kg = 2048
        bounds = 4096
    End Enum

    Public Enum DB_ConWayShow
        Cable = 1
        Wireless = 2
        Both = 3
    End Enum

    ''' <summary>
    ''' Classification returned by getBGDisplay and getKetoneDisplay; setBGDisplay prints lo as "Lo"
    ''' and hi as "Hi" instead of a number.
    ''' </summary>
    Public Enum BGDisplay
        normal = 0
        lo = 1
        hi = 2
    End Enum

    ''' <summary>
    ''' Parameter codes as stored in the database. getSoftwareSetting passes a bit position to
    ''' DB2LocalResource as this code, so bit n of the stored MPShow mask stands for the member with
    ''' value n. DB_MP_Convert2_DLL maps these codes to BloodParameter2, and getTarget picks profile
    ''' columns by them.
    ''' </summary>
    Public Enum DB_MPType
        Glucose = 0
        Ketone = 1
        CHOL = 2
        UA = 3
        Lactate = 4
        HB = 5
        HCT_Primary = 6
        HCT_Subordinate = 7
        IRT = 8
        BP_Sys = 9
        BP_Dia = 10
        BP_HR = 11
    End Enum

    Public Enum UserDataType
        Name = 0
        Birthdat
        Sex
        Height
        Height1
        Height2
        Weight
    End Enum

    Public Enum TargetType
        UpperTarget = 0
        LowerTarget = 1
        UpperSysTarget = 2
        LowerSysTarget = 3
        UpperDiaTarget = 4
        LowerDiaTarget = 5
        UpperThermoTarget = 6
        LowerThermoTarget = 7
        UpperTarget_1 = 8
        LowerTarget_1 = 9
        UpperThermoTarget1 = 10
        LowerThermoTarget1 = 11
    End Enum
    ''' <summary>
    ''' MeterRound
    ''' </summary>
    ''' <remarks></remarks>
    Friend Enum MeterRound
        ''' <summary>
        ''' The member order fixes the numbers getMeterRound casts to: 0 is Round_Floor
        ''' (myRoundFloor) and 1 is Round_4To5 (Round4To5). 2 is Round_Carry, which the Select-based
        ''' transfer functions send to myRound2 through Case Else, along with any other stored
        ''' number.
        ''' </summary>
        [Round_Floor]
        [Round_4To5]
        [Round_Carry]
    End Enum

    Enum ParasType
        ''' <summary>
        ''' MP is 0, BP 1, IRT 2 and Is2in1 3. getMeterRound uses these to choose the MPRound,
        ''' BPRound or IrtRound column, and the report routines pass a row's PParasType as one of
        ''' them.
        ''' </summary>
        MP
        BP
        IRT
        Is2in1
        ''' <summary>
        ''' BG has the same value 0 as MP, so any Select case written for MP also catches BG.
        ''' </summary>
        BG = MP
    End Enum

    Enum DB_PType
        Thermo = 2
    End Enum

    Enum DateRange_Item
        All_Data = 99
    End Enum

    Enum DB_MeterSlotType
        MorningBF = 3
    End Enum

    Enum overrange_Status
        Normal
        OverMin
        OverMax
    End Enum

    ''' <summary>PMeasuredStatus of a reading.</summary>
    Enum MPMeasuredStatus
        ''' <summary>
        ''' Success is 0, the PMeasuredStatus value that MPreportValue and IRTreportValue keep; rows
        ''' with any other status are left out of their statistics.
        ''' </summary>
        Success
        Low
        Hi
    End Enum

    Enum PMeterSlotType
        empty = 3
    End Enum

    ''' <summary>Chart kinds, in the order of ChartGroupComboBox.</summary>
    Enum ParasGroup
        Value_Time_Trend
        Value_Daily_Special
        Value_Weighted_Average
    End Enum

    ''' <summary>Test types; GLU to UA are DB_MPType's values.</summary>
    Enum ParasSubType
        GLU
        KET
        CHOL
        UA
        CRE = 20
        INR = 21
        ALB = 22
    End Enum

    ''' <summary>
    ''' Each nested enum reuses a UnitType number, so a value of one of these types converts to and
    ''' from UnitType without changing its number.
    ''' </summary>
    Class HealthCareUnit
        Enum GlucoseUnit
            mg_dl = UnitType.mgdL
        End Enum
        Enum CHOLUnit
            mg_dl = UnitType.mgdL
        End Enum
        Enum UAUnit
            mg_dl = UnitType.mgdL
        End Enum
        Enum HeightUnit
            cm = UnitType.cm
        End Enum
        Enum WeightUnit
            kg = UnitType.kg
        End Enum
    End Class


    ''' <summary>
    ''' Slot轉成文字(血壓)
    ''' </summary>
    ''' <param name="iSlot"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function MeterSlotType2Lang(ByVal iSlot As Integer) As String
        ' Turns a MeterSlotType code into a localized label; a code with no case, such as 50,
        ' leaves the result as String.Empty.
        Dim str_slot As String = String.Empty
        Select Case iSlot
            Case MeterSlotType.Gen
                str_slot = MainForm.Default.rm.GetString("Gen") '"一般"
            Case MeterSlotType.AC
                str_slot = MainForm.Default.rm.GetString("AC") '"飯前"
            Case MeterSlotType.PC
                str_slot = MainForm.Default.rm.GetString("PC") '"飯後"
            ' QC has an empty body; VB Case blocks do not fall through, so QC returns String.Empty
            ' rather than the Exercise label.
            Case MeterSlotType.QC
            Case MeterSlotType.Exercise
                str_slot = MainForm.Default.rm.GetString("Exercise") '"運動"
            Case MeterSlotType.BedTime
                str_slot = MainForm.Default.rm.GetString("BedTime")
            Case MeterSlotType.All
                str_slot = MainForm.Default.rm.GetString("RAll") '"全部"
        End Select
        Return str_slot
    End Function
    ''' <summary>
    ''' 取得個人資料的範圍
    ''' </summary>
    ''' <param name="iType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function getUserProfil_TargerRange(iType As Integer, up_Low As Boolean) As String
        ' getUserProfileLoAndUp picks the column: up_Low True gives the upper (_U) column and
        ' False the lower (_L) one, and an unknown iType gives String.Empty.
        Dim ColumnName As String = getUserProfileLoAndUp(iType, up_Low)
        ' HCT and BP_HR are returned as the raw cell text with no unit conversion, matching
        ' checkUnit_Decimal, which never allows decimals for these two types.
        If iType = GetDBData.MeasureType.HCT Then
            Return dr_Now_UserProfile(ColumnName).ToString
        ElseIf iType = GetDBData.MeasureType.BP_HR Then
            Return dr_Now_UserProfile(ColumnName).ToString
        End If

        ' From here ColumnName is reused to hold the formatted value. Example: with the glucose
        ' unit set to mmol/L and TargetBG_L holding 70, 70 / 18 = 3.888..., and Round4To5 sees the
        ' hundredths digit 8 and gives 3.9, printed "3.9". In mg/dL the same cell prints "70".
        ' Single.Parse throws on an empty or non-numeric cell.
        If ColumnName <> String.Empty Then
            Select Case iType
                Case GetDBData.MeasureType.Glucose
                    ColumnName = sBGValueTransfer(Single.Parse(dr_Now_UserProfile(ColumnName).ToString), MeterRound.Round_4To5)
                Case GetDBData.MeasureType.Ketone
                    ColumnName = sKetoneValueTransfer(Single.Parse(dr_Now_UserProfile(ColumnName).ToString), MeterRound.Round_4To5)
                Case GetDBData.MeasureType.CHOL
                    ColumnName = sCHOLValueTransfer(Single.Parse(dr_Now_UserProfile(ColumnName).ToString), MeterRound.Round_4To5)
                Case GetDBData.MeasureType.UA
                    ColumnName = sUAValueTransfer(Single.Parse(dr_Now_UserProfile(ColumnName).ToString), MeterRound.Round_4To5)
                Case GetDBData.MeasureType.Lactate
                    ColumnName = sLACValueTransfer(Single.Parse(dr_Now_UserProfile(ColumnName).ToString), MeterRound.Round_4To5)
                Case GetDBData.MeasureType.Hb
                    ColumnName = sHBValueTransfer(Single.Parse(dr_Now_UserProfile(ColumnName).ToString), MeterRound.Round_4To5)
                Case GetDBData.MeasureType.Thermo
                    ColumnName = sThermoValueTransfer(Single.Parse(dr_Now_UserProfile(ColumnName).ToString), MeterRound.Round_4To5)
                Case GetDBData.MeasureType.BP_Sys, GetDBData.MeasureType.BP_Dia
                    ColumnName = sBPValueTransfer(Single.Parse(dr_Now_UserProfile(ColumnName).ToString), MeterRound.Round_4To5)
            End Select

            Return ColumnName
        End If
        Console.WriteLine()
        Return ColumnName
    End Function
    ''' <summary>
    ''' Slot轉成文字
    ''' </summary>
    ''' <param name="iSlotRange"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Slot2Lang(ByVal iSlotRange As Integer) As String
        ' Turns a SlotRange code, as returned by findTimeSlot, into a localized label; 0 or any
        ' other unlisted number yields String.Empty.
        Dim str_slot As String = String.Empty
        Select Case iSlotRange
            Case SlotRange.Morning
                str_slot = MainForm.Default.rm.GetString("UserProfile_Time1") '"起床前"
            Case SlotRange.Before_breakfast
                str_slot = MainForm.Default.rm.GetString("UserProfile_Time2") '"餐前"
            Case SlotRange.After_breakfast
                str_slot = MainForm.Default.rm.GetString("UserProfile_Time3") '"早餐後"
            Case SlotRange.Before_lunch
                str_slot = MainForm.Default.rm.GetString("UserProfile_Time4") '"午餐前"
            Case SlotRange.After_lunch
                str_slot = MainForm.Default.rm.GetString("UserProfile_Time5") '"午餐後"
            Case SlotRange.Before_dinner
                str_slot = MainForm.Default.rm.GetString("UserProfile_Time6") '"晚餐前"
            Case SlotRange.After_dinner
                str_slot = MainForm.Default.rm.GetString("UserProfile_Time7") '"晚餐後"
            Case SlotRange.Night
                str_slot = MainForm.Default.rm.GetString("UserProfile_Time8") '"睡覺前"
            Case SlotRange.All
                str_slot = MainForm.Default.rm.GetString("RAll") '"全部"
        End Select
        Return str_slot
    End Function
    ''' <summary>
    ''' 報表上面的日期顯示資料
    ''' </summary>
    ''' <param name="iDateRange"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DateRange2Lang(ByVal iDateRange As Integer) As String
        ' Localized caption for a DateRange code; unlisted codes give String.Empty.
        Dim str_range As String = String.Empty
        Select Case iDateRange
            Case DateRange.Month_1
                str_range = MainForm.Default.rm.GetString("DataRange_LastMonth") '"最近一個月"
            Case DateRange.Month_2
                str_range = MainForm.Default.rm.GetString("DataRange_Last2Month") '"前兩個月"
            Case DateRange.halfyear
                str_range = MainForm.Default.rm.GetString("DataRange_Pasthalfyear") '"最近半年"
            Case DateRange.year
                str_range = MainForm.Default.rm.GetString("DataRange_Pastyear") '"最近一年"
            Case DateRange.All
                str_range = MainForm.Default.rm.GetString("RAll") '"全部"
            Case DateRange.Userdefine
                str_range = MainForm.Default.rm.GetString("UserDefine") '"使用者自定義"
        End Select
        Return str_range
    End Function

#Region "數據轉換"

    Friend Shared Function sBGValueTransfer(ByVal value As Single, ByVal meterRound As MeterRound) As String
        ' In mg/dL the converted value is floored and printed without decimals, so 123.7 gives
        ' "123". Otherwise it is printed with one decimal in the current culture: a stored 100 in
        ' mmol/L is 5.555..., giving 5.6 with Round_4To5 or 5.5 with Round_Floor. An unsupported
        ' unit prints "1.0" after BGValueTransfer's message box.
        If My.Settings.GlucoseUnit = UnitType.mgdL Then
            Return Math.Floor(BGValueTransfer(value, meterRound)).ToString
        Else
            Return BGValueTransfer(value, meterRound).ToString("f1")
        End If
    End Function
    Friend Shared Function sKetoneValueTransfer(ByVal value As Single, ByVal meterRound As MeterRound) As String
        ' Always one decimal, whatever KetoneUnit is; for example a stored 15 under mmol/L becomes
        ' 15 / 30 = 0.5, printed "0.5".
        Return KetoneValueTransfer(value, meterRound).ToString("f1")
    End Function
    Friend Shared Function sCHOLValueTransfer(ByVal value As Single, ByVal meterRound As MeterRound) As String
        ' Same pattern as glucose: a whole number in mg/dL and one decimal otherwise. A stored 200
        ' in mmol/L gives 200 / 38.665 = 5.17..., printed "5.2" with Round_4To5.
        If My.Settings.CHOLUnit = UnitType.mgdL Then
            Return Math.Floor(CHOLValueTransfer(value, meterRound)).ToString
        Else
            Return CHOLValueTransfer(value, meterRound).ToString("f1")
        End If

    End Function
    Friend Shared Function sUAValueTransfer(ByVal value As Single, ByVal meterRound As MeterRound) As String
        ' Unlike glucose and cholesterol, the mg/dL branch uses plain ToString. The one-decimal
        ' value from UAValueTransfer therefore keeps its decimal (a stored 65 prints "6.5"), and a
        ' whole value prints with none (a stored 60 prints "6").
        If My.Settings.UAUnit = UnitType.mgdL Then
            Return UAValueTransfer(value, meterRound).ToString
        Else
            Return UAValueTransfer(value, meterRound).ToString("f1")
        End If
    End Function
    Friend Shared Function sLACValueTransfer(ByVal value As Single, ByVal meterRound As MeterRound) As String
        ' Always one decimal; LACValueTransfer handles only mmol/L, and HBValueTransfer below
        ' handles only g/dL.
        Return LACValueTransfer(value, meterRound).ToString("f1")
    End Function
    Friend Shared Function sHBValueTransfer(ByVal value As Single, ByVal meterRound As MeterRound) As String
        Return HBValueTransfer(value, meterRound).ToString("f1")
    End Function
    Friend Shared Function sThermoValueTransfer(ByVal value As Single, ByVal meterRound As MeterRound) As String
        ' Temperature always prints one decimal, so a stored 0 prints "0.0" because
        ' ThermoValueTransfer returns 0 for it.
        Return ThermoValueTransfer(value, meterRound).ToString("f1")
    End Function
    Friend Shared Function sBPValueTransfer(ByVal value As Single, ByVal meterRound As MeterRound) As String
        ' mmHg values pass through BPValueTransfer unchanged and print with plain ToString, so a
        ' stored 120 prints "120"; kPa values get one decimal, and 120 prints "16.0".
        If My.Settings.SBPUnit = UnitType.mmHg Then
            Return BPValueTransfer(value, meterRound).ToString
        Else
            Return BPValueTransfer(value, meterRound).ToString("f1")
        End If
    End Function

    Private Shared Function BGValueTransfer(ByVal IValue As Single, ByVal meterRound As MeterRound) As Single
        ' This overload is chosen over the Public Boolean one below whenever the second argument
        ' is a MeterRound. mg/dL floors the value and round-trips it through text. mmol/L divides
        ' by 18 and rounds by the mode, sending Round_Carry and unknown modes to myRound2. Any
        ' other unit shows a message box on every call and returns 1.
        If My.Settings.GlucoseUnit = UnitType.mgdL Then
            Return Single.Parse(Math.Floor(IValue).ToString)
        ElseIf My.Settings.GlucoseUnit = UnitType.mmolL Then
            Select Case meterRound
                Case MeterRound.Round_Floor
                    Return myRoundFloor(IValue / 18)
                Case MeterRound.Round_4To5
                    Return Round4To5(IValue / 18)
                Case Else
                    Return myRound2(IValue / 18)
            End Select
        Else
            MessageBox.Show("無該單位換算的公式")
            Return 1
        End If
    End Function

    Private Shared Function KetoneValueTransfer(ByVal IValue As Single, ByVal meterRound As MeterRound) As Single
        ' Under mg/dL the stored value is divided by 30 and multiplied by 10.4; under mmol/L it is
        ' only divided by 30, so a stored 15 gives 5.2 and 0.5. Only Round_4To5 uses Round4To5, so
        ' Round_Floor and Round_Carry both floor to one decimal here.
        If My.Settings.KetoneUnit = UnitType.mgdL Then

            Return If(meterRound = MeterRound.Round_4To5, Round4To5(IValue / 30 * 10.4F), myRoundFloor(IValue / 30 * 10.4F))
        ElseIf My.Settings.KetoneUnit = UnitType.mmolL Then
            Return If(meterRound = MeterRound.Round_4To5, Round4To5(IValue / 30), myRoundFloor(IValue / 30))
        Else
            MessageBox.Show("無該單位換算的公式")
            Return 1
        End If
    End Function

    Private Shared Function CHOLValueTransfer(ByVal value As Single, ByVal meterRound As MeterRound) As Single
        ' A stored 200 stays 200 in mg/dL after flooring. In mmol/L, 200 / 38.665 = 5.1726...,
        ' which Round_Floor cuts to 5.1, Round_4To5 lifts to 5.2 and myRound2 also carries to 5.2.
        If My.Settings.CHOLUnit = UnitType.mgdL Then
            Return Single.Parse(Math.Floor(value).ToString)
        ElseIf My.Settings.CHOLUnit = UnitType.mmolL Then
            Select Case meterRound
                Case MeterRound.Round_Floor
                    Return myRoundFloor(value / 38.665)
                Case MeterRound.Round_4To5
                    Return Round4To5(value / 38.665)
                Case Else
                    Return myRound2(value / 38.665)
            End Select
        Else
            MessageBox.Show("無該單位換算的公式")
            Return 1
        End If

    End Function

    Private Shared Function UAValueTransfer(ByVal value As Single, ByVal meterRound As MeterRound) As Single
        ' The stored number is ten times the mg/dL value, so a stored 65 gives 6.5 mg/dL. Under
        ' umol/L, 6.5 × 59.48 = 386.62, which Round4To5 and myRoundFloor both turn into 386.6.
        If My.Settings.UAUnit = UnitType.mgdL Then
            Select Case meterRound
                Case MeterRound.Round_Floor
                    Return myRoundFloor(value / 10)
                Case MeterRound.Round_4To5
                    Return Round4To5(value / 10)
                Case Else
                    Return myRound2(value / 10)
            End Select
        ElseIf My.Settings.UAUnit = UnitType.umolL Then
            Select Case meterRound
                Case MeterRound.Round_Floor
                    Return myRoundFloor(value / 10 * 59.48)
                Case MeterRound.Round_4To5
                    Return Round4To5(value / 10 * 59.48)
                Case Else
                    Return myRound2(value / 10 * 59.48)
            End Select
        Else
            MessageBox.Show("無該單位換算的公式")
            Return 1
        End If
    End Function

    Private Shared Function LACValueTransfer(ByVal value As Single, ByVal meterRound As MeterRound) As Single
        ' Only mmol/L is supported; a stored 90.08 gives 90.08 / 9.008 = 10.0. Round_Floor and
        ' Round_Carry both floor.
        If My.Settings.LactateUnit = UnitType.mmolL Then
            Return If(meterRound = MeterRound.Round_4To5, Round4To5(value / 9.008), myRoundFloor(value / 9.008))
        Else
            MessageBox.Show("無該單位換算的公式")
            Return 1
        End If
    End Function

    Private Shared Function HBValueTransfer(ByVal value As Single, ByVal meterRound As MeterRound) As Single
        ' Only g/dL is supported; the stored number is divided by 10, so 135 gives 13.5.
        If My.Settings.HbUnit = UnitType.gdL Then
            Return If(meterRound = MeterRound.Round_4To5, Round4To5(value / 10), myRoundFloor(value / 10))
        Else
            MessageBox.Show("無該單位換算的公式")
            Return 1
        End If
    End Function

    Friend Shared Function ThermoValueTransfer(ByVal IValue As Single, ByVal meterRound As MeterRound) As Single
        Dim Num As Single = 0.0

        ' Returning 0 before converting keeps a zero reading at 0 under UnitType.F, instead of the
        ' 32 that the x × 9 / 5 + 32 step would give.
        If IValue = 0.0 Then
            Return 0.0
        End If

        ' Under UnitType.C the stored number is divided by 10, so 365 gives 36.5. Under UnitType.F
        ' that result goes through x × 9 / 5 + 32, so 365 gives 97.7. Any other unit setting
        ' leaves Num at 0 with no message box, unlike the other transfer functions.
        If My.Settings.SThermoUnit = UnitType.C Then
            Select Case meterRound
                Case MeterRound.Round_Floor
                    Num = myRoundFloor(IValue / 10)
                Case MeterRound.Round_4To5
                    Num = Round4To5(IValue / 10)
                Case Else
                    Num = myRound2(IValue / 10)
            End Select
        ElseIf My.Settings.SThermoUnit = UnitType.F Then
            Select Case meterRound
                Case MeterRound.Round_Floor
                    Num = myRoundFloor(((IValue / 10) * 9 / 5) + 32)
                Case MeterRound.Round_4To5
                    Num = Round4To5(((IValue / 10) * 9 / 5) + 32)
                Case Else
                    Num = myRound2(((IValue / 10) * 9 / 5) + 32)
            End Select
        End If

        Return Num
    End Function

    Friend Shared Function BPValueTransfer(ByVal IValue As Single, ByVal meterRound As MeterRound) As Single
        ' mmHg returns the input untouched, so no rounding mode applies. kPa divides by 7.5 and
        ' rounds: 120 gives 16.0, and 125 gives 16.666..., which is 16.7 with Round_4To5 and 16.6
        ' with Round_Floor.
        If My.Settings.SBPUnit = UnitType.mmHg Then
            Return IValue
        ElseIf My.Settings.SBPUnit = UnitType.Kpa Then
            If meterRound = MeterRound.Round_4To5 Then
                Return Round4To5(Convert.ToSingle(IValue / 7.5))
            ElseIf meterRound = MeterRound.Round_Floor Then
                Return myRoundFloor(Convert.ToSingle(IValue / 7.5))
            Else
                Return myRound2(Convert.ToSingle(IValue / 7.5))
            End If
        Else
            MessageBox.Show("無該單位換算的公式")
            Return 1
        End If
    End Function

#End Region

    Friend Shared Function getSoftwareSetting_ALL() As DataTable
        ' These wrappers return GetDBData's results as they are; none of them stores the result in
        ' the shared tables above.
        Return dbData.getSoftwareSettingALL
    End Function

    Friend Shared Function getLanguageName_ALL() As DataTable
        Return dbData.getLanguageNameALL
    End Function

    Friend Shared Function getUserProfile_ALL() As DataTable
        Return dbData.getUserProfileALL
    End Function

    Friend Shared Function getSoftwareSettingSupportUnit(Type As GetDBData.MeasureType) As DataTable
        Return dbData.getSoftwareSupportUnit(Type)
    End Function

    Friend Shared Function getMeterInfo_ALL() As DataTable
        Return dbData.getMeterInfo
    End Function

    Friend Shared Function getMeterUnitShow(sMeterID As String) As DataTable
        Return dbData.getMeterInfo_UnitShow(sMeterID)
    End Function


    Friend Shared Function SaveUserProfile(DT As DataTable) As Boolean
        ' Writes DT through EditUserProfile and, only when that returns True, reloads the cached
        ' profile data for the current row's UserNo, so dr_Now_UserProfile must already be set.
        ' The result is False when EditUserProfile returns False or when the reload finds no row.
        Dim tmp As Boolean = dbData.EditUserProfile(DT)
        If tmp Then
            tmp = update_Now_UserProfile(dr_Now_UserProfile("UserNo").ToString)
        End If
        Return tmp
    End Function

    Friend Shared Function update_Now_UserProfile(UserNo As String) As Boolean
        ' The whole profile table is reloaded first, even when the user lookup below finds
        ' nothing, so dt_ALL_UserProfile is refreshed either way.
        dt_ALL_UserProfile = getUserProfile_ALL()
        Dim dr As DataRow
        dr = dbData.getUserProfile(UserNo)
        ' When getUserProfile returns Nothing, the cached row stays as it was and the method
        ' returns False; otherwise the row from a second getUserProfile call becomes the current
        ' one.
        If Not dr Is Nothing Then
            dr_Now_UserProfile = dbData.getUserProfile(UserNo)
            Return True
        End If
        Return False
    End Function

    Friend Shared Function getUserProfileLoAndUp(iType As Integer, loORup As Boolean) As String
        ' False selects lower-bound (_L) column names and True upper-bound (_U) ones. An iType
        ' with no case leaves the inner Select without returning and ends at String.Empty.
        Select Case loORup
            Case False
                Select Case iType
                    Case GetDBData.MeasureType.Glucose : Return "TargetBG_L"
                    Case GetDBData.MeasureType.Ketone : Return "TargetKetone_L"
                    Case GetDBData.MeasureType.CHOL : Return "TargetCHOL_L"
                    Case GetDBData.MeasureType.UA : Return "TargetUA_L"
                    Case GetDBData.MeasureType.Lactate : Return "TargetLAC_L"
                    Case GetDBData.MeasureType.Hb : Return "TargetHb_L"
                    Case GetDBData.MeasureType.HCT : Return "TargetHCT_L"
                    Case GetDBData.MeasureType.Thermo : Return "TargetIRT_L"
                    Case GetDBData.MeasureType.BP_Sys : Return "TargetSys_L"
                    Case GetDBData.MeasureType.BP_Dia : Return "TargetDia_L"
                    Case GetDBData.MeasureType.BP_HR : Return "TargetHR_L"
                End Select
                Exit Select
            Case True
                Select Case iType
                    Case GetDBData.MeasureType.Glucose : Return "TargetBG_U"
                    Case GetDBData.MeasureType.Ketone : Return "TargetKetone_U"
                    Case GetDBData.MeasureType.CHOL : Return "TargetCHOL_U"
                    Case GetDBData.MeasureType.UA : Return "TargetUA_U"
                    Case GetDBData.MeasureType.Lactate : Return "TargetLAC_U"
                    Case GetDBData.MeasureType.Hb : Return "TargetHb_U"
                    Case GetDBData.MeasureType.HCT : Return "TargetHCT_U"
                    Case GetDBData.MeasureType.Thermo : Return "TargetIRT_U"
                    Case GetDBData.MeasureType.BP_Sys : Return "TargetSys_U"
                    Case GetDBData.MeasureType.BP_Dia : Return "TargetDia_U"
                    Case GetDBData.MeasureType.BP_HR : Return "TargetHR_U"
                End Select
                Exit Select
        End Select
        Return String.Empty
    End Function

    Friend Shared Function getUserProfile_Parameter_Range(UserID As String, iNo As Integer, p As Boolean) As String
        Return dbData.getUserProfile_Parameter_Range(UserID, iNo, p)
    End Function

    Friend Shared Function getProfileTypeName_BP(iType As Integer) As String
        ' Only the three BP measure types get a label; any other type gives String.Empty.
        Dim str_name As String = String.Empty
        Select Case CType(iType, GetDBData.MeasureType)
            Case GetDBData.MeasureType.BP_Sys
                str_name = MainForm.Default.rm.GetString("DataGridView_Sys") '"收縮壓"
            Case GetDBData.MeasureType.BP_Dia
                str_name = MainForm.Default.rm.GetString("DataGridView_Dia") '"舒張壓"
            Case GetDBData.MeasureType.BP_HR
                str_name = MainForm.Default.rm.GetString("UserProfile_Heartrate") '"心跳"
        End Select
        Return str_name
    End Function

    Friend Shared Function getSoftwareSetting(ByVal dataName As String) As DataTable
        Dim dt As New DataTable
        Dim iType As Integer = 0
        ' The stored setting is an integer bit mask written out as a base-2 string, so 11 becomes
        ' "1011". Non-numeric text throws, and dt_SoftSetting must have a row 0 with a column
        ' named dataName.
        Dim sBits As String = Convert.ToString(Convert.ToInt32(dt_SoftSetting.Rows(0).Item(dataName).ToString()), 2)
        dt.Columns.Add("Display", GetType(System.String))
        dt.Columns.Add("Value", GetType(System.String))

        ' Bits are read from the right, so iType is the bit position. For "1011", bits 0, 1 and 3
        ' are set, which under MPShow add Glucose, Ketone and UA rows in that order. A mask of 0
        ' becomes "0" and yields an empty table.
        While sBits.Length > 0
            Dim sRight As String = sBits.Substring(sBits.Length - 1, 1)
            If sRight = "1" Then
                Dim dr As DataRow = dt.NewRow
                Dim m_resource As GetDBData.Meter_Measure = DB2LocalResource(dataName, iType)


                ' DB2LocalResource leaves Name empty for positions it has no case for, such as bit
                ' 7, so those bits add nothing. For BPShow and IRTShow the position is ignored, so
                ' each set bit adds another row with the same name.
                If Not m_resource.Name Is Nothing AndAlso m_resource.Name <> String.Empty Then
                    dr("Display") = m_resource.Name
                    ' Value holds the GetDBData.MeasureType number rather than the bit position.
                    dr("Value") = CInt(m_resource.measureType)
                    dt.Rows.Add(dr)
                End If

            End If
            ' Dropping the rightmost character and increasing iType moves one bit per pass until
            ' the string is empty.
            sBits = sBits.Substring(0, sBits.Length - 1)
            iType += 1
        End While

        Return dt
    End Function

    Friend Shared Function getUserSetting_Unit_Name(type As Integer) As String
        Dim iUnit As Integer

        ' Heart rate has no unit column here; it always gets the BPM resource string.
        If type = GetDBData.MeasureType.BP_HR Then
            Return MainForm.Default.rm.GetString("BPM")
        End If

        ' getUnitDBName gives the profile column that holds this type's UnitType number;
        ' getUnitString returns String.Empty for a number it has no case for.
        Dim fieldName As String = dbData.getUnitDBName(type)

        iUnit = Convert.ToInt32(dr_Now_UserProfile(fieldName).ToString)
        Return getUnitString(iUnit)
    End Function

    Friend Shared Function checkUserIDExist(UserID As String, add As Boolean) As Boolean
        Dim bl_Exist As Boolean = False
        ' When adding, the check runs only if a current profile exists; with dr_Now_UserProfile
        ' Nothing it returns False without looking at dt_ALL_UserProfile.
        If add Then
            If Not dr_Now_UserProfile Is Nothing Then
                For Each dr As DataRow In dt_ALL_UserProfile.Rows
                    If dr("UserID").ToString = UserID Then
                        bl_Exist = True
                        Exit For
                    End If
                Next
            End If

        Else
            ' When editing, the current user's own row is skipped by UserNo, so keeping one's own
            ' UserID is not a duplicate. With no current profile the UserNo to skip is
            ' String.Empty, so only rows with an empty UserNo are skipped.
            Dim str_TempUserNo As String = String.Empty
            If Not dr_Now_UserProfile Is Nothing Then
                str_TempUserNo = dr_Now_UserProfile("UserNo").ToString
            End If

            For Each dr As DataRow In dt_ALL_UserProfile.Rows
                If dr("UserID").ToString = UserID AndAlso dr("UserNo").ToString <> str_TempUserNo Then
                    bl_Exist = True
                    Exit For
                End If
            Next
        End If
        Return bl_Exist
    End Function

    Friend Shared Function addUserProfile(DT As DataTable) As Boolean

        Return dbData.InsertUserProfile(DT)
    End Function

    '更新記錄註解
    Friend Shared Function UpdateMResult(ByVal AutoNo As String, ByVal Note As String) As Boolean
        Return dbData.UpdateMResult(AutoNo, Note)
    End Function


    '[名稱]IsFloat
    '[功能]判別輸入字串是否為一個有效的浮點數(Float)
    '[備註]
    '當輸入String無值/輸入String為空白時會回傳「False」
    Public Shared Function IsNumeric(InputString As String) As Boolean
        ' Inside this class this Shared method is used in place of Visual Basic's own IsNumeric.
        ' Nothing and "" both return False, since Nothing = String.Empty is True in VB.
        Dim blnResult As Boolean = False
        Dim dblTest As Double
        Dim strPattern As String = ""

        Try
            ' For the SLang numbers listed, the comma is the only allowed separator; for all
            ' others it is the period. The pattern rejects signs, spaces and the other separator,
            ' so "-3" and "1,000" fail under the period setting. Text that passes must also parse
            ' as a Double in the current culture.
            If My.Settings.SLang = 3 OrElse My.Settings.SLang = 4 OrElse _
                My.Settings.SLang = 5 OrElse My.Settings.SLang = 6 OrElse _
                My.Settings.SLang = 9 OrElse My.Settings.SLang = 10 OrElse _
                My.Settings.SLang = 11 OrElse My.Settings.SLang = 12 OrElse _
                My.Settings.SLang = 13 OrElse My.Settings.SLang = 14 OrElse _
                My.Settings.SLang = 15 OrElse My.Settings.SLang = 16 OrElse _
                My.Settings.SLang = 17 OrElse My.Settings.SLang = 18 OrElse _
                My.Settings.SLang = 19 OrElse My.Settings.SLang = 20 Then
                strPattern = "[^0-9,]"
            Else
                strPattern = "[^0-9.]"
            End If

            If Not InputString = String.Empty AndAlso Not Regex.IsMatch(InputString, strPattern) AndAlso Double.TryParse(InputString, NumberStyles.Any, NumberFormatInfo.CurrentInfo, dblTest) Then
                blnResult = True
            End If
            Return blnResult
        Catch
            Return False
        End Try

    End Function

    '[名稱]IsInt
    '[功能]判別輸入字串是否為一個有效的整數(Int)
    '[備註]
    '當輸入字串含有浮點數並且該浮點數小數有值時，回傳「False」
    Public Shared Function IsWholeNumber(InputString As String) As Boolean
        Dim blnResult As Boolean = False
        Dim dblTest As Double

        ' Accepts only digits: "007" passes, while "-1", "1.0" and " 1" fail the pattern. Because
        ' the text is parsed as a Double, a digit string too large for Integer or Long still
        ' returns True.
        If Not InputString = String.Empty AndAlso Not Regex.IsMatch(InputString, "[^0-9]") AndAlso Double.TryParse(InputString, NumberStyles.Integer, NumberFormatInfo.InvariantInfo, dblTest) Then
            blnResult = True
        End If
        Return blnResult
    End Function

    ''' <summary>
    ''' Disposes every control that parent holds, which also takes each out of parent.Controls.
    ''' </summary>
    Friend Shared Sub DisposeChildControls(ByVal parent As Control)
        ' ToList copies the children first. Disposing removes each control from parent.Controls,
        ' so looping over the live collection would change it while the For Each runs.
        For Each c As Control In parent.Controls.OfType(Of Control).ToList
            c.Dispose()
        Next
    End Sub

    Public Shared Function GetFormControlByName(ByVal srcPanel As TableLayoutPanel, ByVal strName As String) As DateTimePicker
        Dim i As Integer = 0
        ' Only direct children of srcPanel are searched, and the first Name match wins. The result
        ' is returned as a DateTimePicker, so a matching control of another type throws
        ' InvalidCastException, and no match returns Nothing.
        For i = 0 To srcPanel.Controls.Count - 1
            If srcPanel.Controls.Item(i).Name = strName Then
                Return srcPanel.Controls.Item(i)
            End If
        Next i

        Return Nothing
    End Function

    Public Shared Function IfOfferUpdateTime(ByVal MeterID As String) As Boolean
        Dim bolResult As Boolean = False
        ' The three listed meter IDs return False; every other ID, including an empty one, returns
        ' True. The whole ID must match a listed value.
        Select Case MeterID
            Case "TD3018"
                bolResult = False
            Case "TD4222B"
                bolResult = False
            Case "TD4209A"
                bolResult = False
            Case Else
                bolResult = True
        End Select

        Return bolResult
    End Function

    Public Shared Function IfOfferClearData(ByVal MeterID As String) As Boolean
        Dim bolResult As Boolean = False
        ' Only the two listed IDs return False; all others return True.
        Select Case MeterID
            Case "TD3232", "TD3252"
                bolResult = False
            Case Else
                bolResult = True
        End Select

        Return bolResult
    End Function

    Public Shared Function BGValueTransfer(ByVal IValue As Single, ByVal roundstatus As Boolean) As Single
        ' This Public overload is picked when the second argument is a Boolean, as from
        ' getRoundStatus. True rounds half up and False floors, both to one decimal after dividing
        ' by 18. Unlike the MeterRound overload, mg/dL returns the value unfloored, and an unknown
        ' unit returns 1 with no message box.
        If My.Settings.GlucoseUnit = UnitType.mgdL Then
            Return IValue
        ElseIf My.Settings.GlucoseUnit = UnitType.mmolL Then
            If roundstatus = True Then
                Return Round4To5(IValue / 18)
            Else
                Return myRoundFloor(IValue / 18)
            End If
        Else
            Return 1
        End If
    End Function

    Public Shared Function chFormValue_Weight(ByVal IValue As Single) As Single

        ' Converts stored kilograms to the chosen weight unit. Pounds divide by 0.45359, so 70 kg
        ' gives about 154.3; any other unit setting gives 1.
        If My.Settings.SWeightUnit = UnitType.kg Then
            Return IValue
        ElseIf My.Settings.SWeightUnit = UnitType.bounds Then
            Return Convert.ToSingle(IValue / 0.45359)
        Else
            Return 1
        End If
    End Function

    Public Shared Function chDBValue_Weight(ByVal IValue As Single) As Single

        ' The reverse of chFormValue_Weight. Kilograms are rounded to one decimal with Round4To5,
        ' while pounds are multiplied by 0.45359 with no rounding, so 154.3 gives about 69.99.
        If My.Settings.SWeightUnit = UnitType.kg Then
            Return Round4To5(IValue)
        ElseIf My.Settings.SWeightUnit = UnitType.bounds Then
            Return Convert.ToSingle(IValue * 0.45359)
        Else
            Return 1
        End If
    End Function
    Public Shared Function chFormValue_Height_Feet(ByVal IValue As Single) As Single
        ' Whole feet from stored centimetres: 175 cm / 2.54 = 68.90 in, / 12 = 5.74, which
        ' my_NON_FLOAT_Round floors to 5. In cm mode it returns the centimetres with the fraction
        ' dropped the same way.
        If My.Settings.SHeightUnit = UnitType.cm Then
            Return my_NON_FLOAT_Round(IValue)
        ElseIf My.Settings.SHeightUnit = UnitType.Feet_Inch Then
            Return my_NON_FLOAT_Round(Convert.ToSingle(IValue / 2.54) / 12)
        Else
            Return 1
        End If
    End Function
    Public Shared Function chFormValue_Height_Inch(ByVal IValue As Single) As Single
        ' In VB, / binds tighter than Mod, so this is (cm / 2.54) Mod 12. 175 cm gives 68.90 Mod
        ' 12 = 8.90, which my_NON_FLOAT_Round floors to 8 inches; together with the feet function,
        ' 175 cm shows as 5 ft 8 in.
        If My.Settings.SHeightUnit = UnitType.cm Then
            Return my_NON_FLOAT_Round(IValue)
        ElseIf My.Settings.SHeightUnit = UnitType.Feet_Inch Then
            Return my_NON_FLOAT_Round(Convert.ToSingle(IValue / 2.54 Mod 12))
        Else
            Return 1
        End If
    End Function
    Public Shared Function chDBValue_Height(ByVal IValue As Single, ByVal IValue2 As Single) As Single
        ' Feet and inches back to centimetres: 5 ft 8 in gives 5 × 12 × 2.54 + 8 × 2.54 = 172.72.
        ' A 175 cm height that is shown and then saved again therefore comes back as 172.72.
        ' IValue2 is not used in cm mode.
        If My.Settings.SHeightUnit = UnitType.cm Then
            Return IValue
        ElseIf My.Settings.SHeightUnit = UnitType.Feet_Inch Then
            Return Convert.ToSingle(IValue * 12 * 2.54 + (IValue2 * 2.54))
        Else
            Return 1
        End If
    End Function

    Public Shared Function my_NON_FLOAT_Round(ByVal m As Single) As Single
        Dim m2, m3, m4 As Single
        ' Rounds to tenths using the hundredths digit, then Math.Floor drops every decimal, so
        ' only a carry can change the integer. 5.94 gives m2 594, m3 59 and m5 4, hence 5.9 and
        ' then 5. 5.96 gives m5 6, hence 6.0 and then 6.
        m2 = Fix(m * 100)                                                           '取四位數
        m3 = Fix(m * 10)                                                            '取三位數
        m4 = m3 * 10                                                                '取四位數
        Dim m5 As Single = m2 - m4
        Dim m6 As Single
        If m5 > 4 Then

            m6 = (m3 + 1) / 10                                                      '尾數進位第二位數
        Else
            m6 = m3 / 10                                                            '取第二位數
        End If
        Return Convert.ToSingle(Math.Floor(m6))
    End Function

    Public Shared Function myRound(ByVal m As Single) As Single
        Dim m3, m4 As Single
        ' Truncates toward zero to one decimal: 3.79 gives 3.7 and -3.79 gives -3.7.
        m3 = Fix(m * 10)                                                            '取三位數
        m4 = m3 / 10                                                                '取第二位數
        Return m4
    End Function

    Public Shared Function myRoundFloor(ByVal m As Single) As Single 'decimal (小數位數) 無條件捨去
        ' Works in Decimal, so the ×10 step adds no binary error once the Single is converted.
        ' Math.Floor moves toward negative infinity, so 3.79 gives 3.7 but -3.71 gives -3.8.
        Dim X As Decimal = CDec(m)
        X = X * 10
        X = Math.Floor(X)
        X = X / 10
        Return X
    End Function

    Public Shared Function myRound2(ByVal m As Single) As Single
        Dim m2, m3, m4 As Single
        ' This is the path reached for Round_Carry. The value is first rounded to hundredths, then
        ' any non-zero hundredths digit carries the tenths up. 2.34 gives 234 with remainder 4, so
        ' Fix(23.4 + 1) / 10 = 2.4; 2.30 gives 230 with remainder 0, so Fix(23.0) / 10 = 2.3.
        m2 = Round4To5(m * 100)
        If m2 Mod 10 = 0 Then
            m3 = Fix(m * 10)                                                        '取三位數-無條件捨去
            m4 = m3 / 10                                                            '取第二位數
        Else

            m3 = Fix(m * 10 + 1)
            m4 = m3 / 10
        End If
        Return m4
    End Function

    Public Shared Function Round4To5(ByVal m As Single) As Single
        ' Convert.ToDecimal keeps at most seven significant digits of the Single, which turns a
        ' float such as 5.5999999 into 5.6 before the digits are examined.
        Dim m1 As Decimal = Convert.ToDecimal(m)
        Dim m2, m3, m4 As Decimal
        ' Only the hundredths digit decides. 2.449 gives m2 244, m3 24 and m5 4, so 2.4, and the
        ' thousandths 9 is ignored. 2.45 gives m5 5, so 2.5. For negatives m5 is never above 4, so
        ' -2.46 truncates to -2.4.
        m2 = Decimal.Truncate(m1 * 100)                                                           '取四位數
        m3 = Decimal.Truncate(m1 * 10)                                                            '取三位數
        m4 = m3 * 10                                                                '取四位數
        Dim m5 As Decimal = m2 - m4
        Dim m6 As Decimal
        If m5 > 4 Then

            m6 = (m3 + 1) / 10                                                      '尾數進位第二位數
        Else
            m6 = m3 / 10                                                            '取第二位數
        End If

        Return CSng(m6)
    End Function

    Public Shared Function getUserCount() As Integer
        Return dbData.getUserCount()
    End Function

    Public Shared Function objMetter(ByVal MNo As Short) As Short
        Return MNo
    End Function

    Public Shared Function CheckTypeAndRange2(ByVal strContent As String, ByVal MinV As Single, ByVal MaxV As Single) As Boolean
        Dim Value4Check As Single
        ' Convert.ToSingle uses the current culture and throws FormatException for non-numeric
        ' text, while Nothing converts to 0. Both bounds are inclusive.
        Value4Check = Convert.ToSingle(strContent)

        If Value4Check >= MinV AndAlso Value4Check <= MaxV Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function getBGDisplay(ByVal value As Single) As BGDisplay
        ' Thresholds are in stored units and inclusive on the normal side: 20 and 600 are normal,
        ' 19.9 is lo and 600.1 is hi.
        If value < 20 Then
            Return BGDisplay.lo
        ElseIf value > 600 Then
            Return BGDisplay.hi
        Else
            Return BGDisplay.normal
        End If
    End Function

    Public Shared Function getKetoneDisplay(ByVal value As Single) As BGDisplay
        ' Same shape for ketone, with 3 and 240 as the inclusive normal bounds.
        If value < 3 Then
            Return BGDisplay.lo
        ElseIf value > 240 Then
            Return BGDisplay.hi
        Else
            Return BGDisplay.normal
        End If
    End Function

    Public Shared Function setBGDisplay(ByVal value As Single, ByVal roundstatus As Boolean) As String
        ' The range test uses the stored value before unit conversion, so Lo and Hi trigger at the
        ' same readings whatever GlucoseUnit is. Only normal values go through the Boolean
        ' BGValueTransfer overload and are printed with plain ToString.
        Dim BGDisplay As BGDisplay = getBGDisplay(value)
        Select Case BGDisplay
            Case BGDisplay.lo
                Return "Lo"
            Case BGDisplay.hi
                Return "Hi"
            Case Else
                Return BGValueTransfer(value, roundstatus).ToString
        End Select
    End Function

    Public Shared Function getRoundStatus(ByVal meterID As String) As Boolean
        Try
            ' Only the first six characters are compared after upper-casing, so a longer ID with
            ' that prefix also returns True. An ID shorter than six characters, or Nothing, throws
            ' inside the Try and returns False.
            If meterID.Substring(0, 6).ToUpper = "TD3261" Then
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    Public Shared Function chFormValue_BG(ByVal IValue As Single, ByVal roundstatus As Boolean) As Single

        ' Same arithmetic as the Public BGValueTransfer overload: unchanged in mg/dL, divided by
        ' 18 and then rounded or floored to one decimal in mmol/L, and 1 for any other unit.
        If My.Settings.GlucoseUnit = UnitType.mgdL Then
            Return IValue
        ElseIf My.Settings.GlucoseUnit = UnitType.mmolL Then
            If roundstatus = True Then
                Return Round4To5(IValue / 18)
            Else
                Return myRoundFloor(IValue / 18)
            End If
        Else
            Return 1
        End If
    End Function


    Public Shared Function getBGUnit() As Integer
        Return My.Settings.GlucoseUnit
    End Function

#Region "統計數值"
    ''' <summary>
    ''' Statistics
    ''' </summary>
    ''' <remarks></remarks>
    Structure Statistics
        Dim AVG As Single
        Dim MAX As Single
        Dim MIN As Single
        ''' <summary>
        ''' Count is a Single, filled from list.Count by calStatistics.
        ''' </summary>
        Dim Count As Single
        Dim STD As Single
    End Structure

    ''' <summary>
    ''' 計算Min Max AVG Count STD
    ''' </summary>
    ''' <param name="list"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function calStatistics(ByVal list As List(Of Single)) As Statistics
        ' An empty list gives all zeros. The Catch returns the same zeros for a Nothing list,
        ' since the fields are only filled at the end.
        Dim m_Statistics As New Statistics

        Dim sum As Single = 0
        Dim temp2 As Double = 0
        Dim ave As Single = 0
        m_Statistics.AVG = 0
        m_Statistics.Count = 0
        m_Statistics.MAX = 0
        m_Statistics.MIN = 0
        m_Statistics.STD = 0
        Dim SumSQ As Single = 0

        Try
            If list.Count > 0 Then
                ' Sort works on the caller's List in place, so the caller sees it sorted
                ' afterwards; after sorting, MIN and MAX are read from the two ends.
                list.Sort()

                For Each var As Single In list
                    sum = sum + var
                    SumSQ = SumSQ + var
                    ' The running sum is rounded to one decimal after every addition, so the
                    ' average comes from rounded partial sums. 1.26 + 1.26 goes to 1.3 and then
                    ' 2.6, giving an average of 1.3 instead of 1.26.
                    sum = Round4To5(sum)
                Next

                ' The average divides the rounded sum by the count and is not rounded itself.
                ave = sum / list.Count

                ' Sample standard deviation with n - 1; a single value leaves STD at 0. For 1, 2
                ' and 4 the mean is 2.333..., and the squared deviations add up to 4.667. Divided
                ' by 2 and square-rooted, that is about 1.528.
                If list.Count > 1 Then
                    For Each var As Single In list
                        temp2 = temp2 + Math.Pow(var - ave, 2)
                    Next
                    temp2 = Math.Sqrt(temp2 / (list.Count - 1))
                End If


                m_Statistics.AVG = ave
                m_Statistics.MAX = list(list.Count - 1)
                m_Statistics.MIN = list(0)
                m_Statistics.Count = list.Count
                m_Statistics.STD = Convert.ToSingle(temp2)
            End If
            Return m_Statistics
        Catch
            Return m_Statistics
        End Try

    End Function

    '取得test type
    Friend Shared Function getParasTypeName(ParaseType As Integer, Lib_Parameter2 As Integer) As String
        ' Here Lib_Parameter2 is compared with BloodParameter2 codes, while getParasTypeName2
        ' compares it with DB_MPType codes, so the caller must pass the matching code set;
        ' DB_MP_Convert2_DLL converts between them. An MP code with no case gets the generic MP
        ' label, Is2in1 gets the glucose label, and a ParasType with no case gives "".
        Dim str_name As String = ""
        Select Case ParaseType
            Case ParasType.MP
                Select Case Lib_Parameter2
                    Case BloodParameter2.Glucose
                        str_name = MainForm.Default.rm.GetString("MPShow_Glucose")
                    Case BloodParameter2.HCT
                        str_name = MainForm.Default.rm.GetString("MPShow_HCT")
                    Case BloodParameter2.Ketone
                        str_name = MainForm.Default.rm.GetString("MPShow_Ketone")
                    Case BloodParameter2.UA
                        str_name = MainForm.Default.rm.GetString("MPShow_UA")
                    Case BloodParameter2.CHOL
                        str_name = MainForm.Default.rm.GetString("MPShow_CHOL")
                    Case BloodParameter2.HB
                        str_name = MainForm.Default.rm.GetString("MPShow_Hb")
                    Case BloodParameter2.Lactate
                        str_name = MainForm.Default.rm.GetString("MPShow_LAC")
                    Case Else
                        str_name = MainForm.Default.rm.GetString("MP") 'MP
                End Select
            Case ParasType.BP
                str_name = MainForm.Default.rm.GetString("BP") 'BP
            Case ParasType.IRT
                str_name = MainForm.Default.rm.GetString("Thermo") 'IRT
            Case ParasType.Is2in1
                str_name = MainForm.Default.rm.GetString("MPShow_Glucose")
        End Select
        Return str_name
    End Function
    '取得test type,會回傳2in1
    Friend Shared Function getParasTypeName2(ParaseType As Integer, Lib_Parameter2 As Integer) As String
        ' Same mapping keyed by DB_MPType. Is2in1 returns the literal "2in1" rather than a
        ' resource string, and HCT_Subordinate falls to the MP label.
        Dim str_name As String = ""
        Select Case ParaseType
            Case ParasType.MP
                Select Case Lib_Parameter2
                    Case DB_MPType.Glucose
                        str_name = MainForm.Default.rm.GetString("MPShow_Glucose")
                    Case DB_MPType.HCT_Primary
                        str_name = MainForm.Default.rm.GetString("MPShow_HCT")
                    Case DB_MPType.Ketone
                        str_name = MainForm.Default.rm.GetString("MPShow_Ketone")
                    Case DB_MPType.UA
                        str_name = MainForm.Default.rm.GetString("MPShow_UA")
                    Case DB_MPType.CHOL
                        str_name = MainForm.Default.rm.GetString("MPShow_CHOL")
                    Case DB_MPType.HB
                        str_name = MainForm.Default.rm.GetString("MPShow_Hb")
                    Case DB_MPType.Lactate
                        str_name = MainForm.Default.rm.GetString("MPShow_LAC")
                    Case Else
                        str_name = MainForm.Default.rm.GetString("MP") 'MP
                End Select
            Case ParasType.BP
                str_name = MainForm.Default.rm.GetString("BP") 'BP
            Case ParasType.IRT
                str_name = MainForm.Default.rm.GetString("Thermo") 'IRT
            Case ParasType.Is2in1
                str_name = "2in1"
        End Select
        Return str_name
    End Function

    Friend Shared Function getMeterRound(sMeterNo As String, MeterType As ParasType) As MeterRound
        ' Defaults to 0, which is Round_Floor, when no meter row has this AutoNo. The loop does
        ' not stop at a match, so if several rows share an AutoNo the last one wins. Is2in1 and
        ' any other ParasType read MPRound.
        Dim IntRound As Integer = 0 'MeterRound.Round_Floor


        ' dt_AllMeter must be loaded before this is called; Nothing throws NullReferenceException
        ' here.
        For Each dr As DataRow In dt_AllMeter.Rows
            If dr("AutoNo").ToString() = sMeterNo Then


                Select Case MeterType
                    Case ParasType.MP
                        IntRound = Convert.ToInt32(dr("MPRound").ToString())
                    Case ParasType.BP
                        IntRound = Convert.ToInt32(dr("BPRound").ToString())
                    Case ParasType.IRT
                        IntRound = Convert.ToInt32(dr("IrtRound").ToString())
                    Case Else
                        IntRound = Convert.ToInt32(dr("MPRound").ToString())
                End Select


            End If
        Next
        ' CType does not range-check an Integer, so a stored 5 becomes MeterRound 5. The
        ' Select-based transfer functions treat that like Round_Carry, and the If-based ones treat
        ' it like Round_Floor.
        Return CType(IntRound, MeterRound)
    End Function

    '檢查MeasureResult資料庫-是否有資料
    Friend Shared Function ifDataExist(item As DataRow, UserNo As String, MeterNo As String) As Boolean
        Return dbData.ifDataExist(item, UserNo, MeterNo)
    End Function


    Friend Shared Function getMeterNo(sMeterID As String) As String
        ' Returns the AutoNo of the first row that getMeterInfoByMeterID yields, or "" when there
        ' is none.
        Dim MeterNo As String = ""
        Dim Meter As DataTable
        Meter = dbData.getMeterInfoByMeterID(sMeterID)

        For Each dr As DataRow In Meter.Rows
            MeterNo = dr("AutoNo").ToString
            Exit For
        Next

        Return MeterNo
    End Function

    '整理資料，加入資料庫
    Friend Shared Function AddRecoed2DB(item As DataRow, UserNo As String, MeterNo As String, sNowTime As String) As Boolean
        ' The caller's row is changed in place before the insert and stays changed even when
        ' Insert2DB returns False.
        item("UserNo") = UserNo
        item("MeterNo") = MeterNo
        item("SaveDTime") = sNowTime

        Return dbData.Insert2DB(item)
    End Function

    '找出Slot Range
    Friend Shared Function findTimeSlot(ByVal sTime As String) As Short
        Dim aTimeSlice() As String
        Dim aSourceTime As Date
        Dim aTimeSlot() As Date
        ' Expects text with exactly one colon, in the hour:minute form that DateTime2String_Time
        ' produces. Anything else returns 0, and non-numeric parts throw FormatException.
        aTimeSlice = sTime.Split(":")


        If aTimeSlice.Length = 2 Then
            ' The reading is placed on today's date, as are the boundaries below, because
            ' Convert.ToDateTime gives a time-only string today's date. An hour of 24 or more
            ' moves into tomorrow and ends up past 23:59, so the method returns 0.
            aSourceTime = Date.Today.AddHours(Convert.ToInt32(aTimeSlice(0))).AddMinutes(Convert.ToInt32(aTimeSlice(1)))

            ' Index 0 is fixed at midnight and index 8 at 23:59. The seven slot settings must be
            ' ascending for each slot to be reachable.
            ReDim aTimeSlot(8)
            aTimeSlot(0) = Convert.ToDateTime("00:00")
            aTimeSlot(1) = Convert.ToDateTime(My.Settings.SlotTime1)
            aTimeSlot(2) = Convert.ToDateTime(My.Settings.SlotTime2)
            aTimeSlot(3) = Convert.ToDateTime(My.Settings.SlotTime3)
            aTimeSlot(4) = Convert.ToDateTime(My.Settings.SlotTime4)
            aTimeSlot(5) = Convert.ToDateTime(My.Settings.SlotTime5)
            aTimeSlot(6) = Convert.ToDateTime(My.Settings.SlotTime6)
            aTimeSlot(7) = Convert.ToDateTime(My.Settings.SlotTime7)
            aTimeSlot(8) = Convert.ToDateTime("23:59")

            ' Each slot includes its upper boundary: with SlotTime1 at 06:00, a reading at 06:00
            ' is slot 1 and a reading at 06:01 is slot 2. The results 1 to 8 match SlotRange; 0
            ' means no slot matched.
            If aSourceTime >= aTimeSlot(0) AndAlso aSourceTime <= aTimeSlot(1) Then
                Return 1
            ElseIf aSourceTime > aTimeSlot(1) AndAlso aSourceTime <= aTimeSlot(2) Then
                Return 2
            ElseIf aSourceTime > aTimeSlot(2) AndAlso aSourceTime <= aTimeSlot(3) Then
                Return 3
            ElseIf aSourceTime > aTimeSlot(3) AndAlso aSourceTime <= aTimeSlot(4) Then
                Return 4
            ElseIf aSourceTime > aTimeSlot(4) AndAlso aSourceTime <= aTimeSlot(5) Then
                Return 5
            ElseIf aSourceTime > aTimeSlot(5) AndAlso aSourceTime <= aTimeSlot(6) Then
                Return 6
            ElseIf aSourceTime > aTimeSlot(6) AndAlso aSourceTime <= aTimeSlot(7) Then
                Return 7
            ElseIf aSourceTime > aTimeSlot(7) AndAlso aSourceTime <= aTimeSlot(8) Then
                Return 8
            Else
                Return 0
            End If
        Else
            Return 0
        End If
    End Function


    Friend Shared Function getUnitString(i As Integer) As String
        ' Unit label for a UnitType number. Feet_Inch joins two resource strings with "/", and an
        ' unlisted number returns String.Empty.
        Dim ResultStr As String = String.Empty
        Select Case i
            Case UnitType.mgdL
                ResultStr = MainForm.Default.rm.GetString("BGUnit_mgdl") '"mg/dL"
            Case UnitType.mmolL
                ResultStr = MainForm.Default.rm.GetString("BGUnit_mmol") '"mmol/L"
            Case UnitType.umolL
                ResultStr = MainForm.Default.rm.GetString("BGUnit_umol") '"umol/L"
            Case UnitType.gdL
                ResultStr = MainForm.Default.rm.GetString("BGUnit_gdl") '"g/dL"
            Case UnitType.percentage
                ResultStr = MainForm.Default.rm.GetString("BGUnit_percent") '"%"
            Case UnitType.mmHg
                ResultStr = MainForm.Default.rm.GetString("BPUnit_mmhg") '"mmHg"
            Case UnitType.Kpa
                ResultStr = MainForm.Default.rm.GetString("BPUnit_kpa") '"Kpa"
            Case UnitType.C
                ResultStr = MainForm.Default.rm.GetString("Thermo_C") '"℃"
            Case UnitType.F
                ResultStr = MainForm.Default.rm.GetString("Thermo_F") '"°F"
            Case UnitType.cm
                ResultStr = MainForm.Default.rm.GetString("HeightUnit_cm") '"cm"
            Case UnitType.Feet_Inch
                ResultStr = MainForm.Default.rm.GetString("UserProfile_feet") & "/" & MainForm.Default.rm.GetString("UserProfile_inch") '"feet/inch"
            Case UnitType.kg
                ResultStr = MainForm.Default.rm.GetString("WeightUnit_kg") '"kg"
            Case UnitType.bounds
                ResultStr = MainForm.Default.rm.GetString("WeightUnit_pound") '"bounds"
        End Select
        Return ResultStr
    End Function


    Friend Shared Function MP_Value(sMeterNo As String, sBloodParameter2 As String, value As Object, MeterType As ParasType) As String
        ' sBloodParameter2 must be numeric text, since Convert.ToInt16 parses it and throws
        ' otherwise. Glucose, UA and CHOL use the meter's rounding mode from getMeterRound, while
        ' Ketone, Hb and Lactate always use Round_Floor. The value and unit label are joined by
        ' one space: a stored glucose 100 under mmol/L with Round_4To5 gives "5.6 " followed by
        ' the unit label. A parameter with no case gives "".
        Dim resultStr As String = String.Empty
        Select Case Convert.ToInt16(sBloodParameter2.ToString)
            Case BloodParameter2.Glucose
                resultStr += sBGValueTransfer(Convert.ToSingle(value), getMeterRound(sMeterNo, MeterType))
                resultStr += " "
                resultStr += getUnitString(My.Settings.GlucoseUnit)
            Case BloodParameter2.HCT
                ' HCT is shown as stored, with no conversion or rounding.
                resultStr = String.Concat(resultStr, value)
                resultStr += " "
                resultStr += getUnitString(My.Settings.HCTUnit)
            Case BloodParameter2.Ketone
                resultStr += sKetoneValueTransfer(Convert.ToSingle(value), MeterRound.Round_Floor)
                resultStr += " "
                resultStr += getUnitString(My.Settings.KetoneUnit)
            Case BloodParameter2.UA
                resultStr += sUAValueTransfer(Convert.ToSingle(value), getMeterRound(sMeterNo, MeterType))
                resultStr += " "
                resultStr += getUnitString(My.Settings.UAUnit)
            Case BloodParameter2.CHOL
                resultStr += sCHOLValueTransfer(Convert.ToSingle(value), getMeterRound(sMeterNo, MeterType))
                resultStr += " "
                resultStr += getUnitString(My.Settings.CHOLUnit)
            Case BloodParameter2.HB
                resultStr += sHBValueTransfer(Convert.ToSingle(value), MeterRound.Round_Floor)
                resultStr += " "
                resultStr += getUnitString(My.Settings.HbUnit)
            Case BloodParameter2.Lactate
                resultStr += sLACValueTransfer(Convert.ToSingle(value), MeterRound.Round_Floor)
                resultStr += " "
                resultStr += getUnitString(My.Settings.LactateUnit)
        End Select

        Return resultStr
    End Function

    Friend Shared Sub MP_Value(sMeterNo As String, sBloodParameter2 As String, value As Object, MeterType As ParasType, ByRef refValue As Single, ByRef refUnit As String)
        ' This ByRef version formats exactly like the string version and then parses the text back
        ' with Convert.ToSingle in the current culture. refValue therefore carries the display
        ' rounding, 5.6 rather than 5.555.... A parameter with no case leaves refValue and refUnit
        ' as they were.
        Select Case Convert.ToInt16(sBloodParameter2.ToString)
            Case BloodParameter2.Glucose
                refValue = Convert.ToSingle(sBGValueTransfer(Convert.ToSingle(value), getMeterRound(sMeterNo, MeterType)))
                refUnit = getUnitString(My.Settings.GlucoseUnit)
            Case BloodParameter2.HCT
                refValue = Convert.ToSingle(value)
                refUnit = getUnitString(My.Settings.HCTUnit)
            Case BloodParameter2.Ketone
                refValue = Convert.ToSingle(sKetoneValueTransfer(Convert.ToSingle(value), MeterRound.Round_Floor))
                refUnit = getUnitString(My.Settings.KetoneUnit)
            Case BloodParameter2.UA
                refValue = Convert.ToSingle(sUAValueTransfer(Convert.ToSingle(value), getMeterRound(sMeterNo, MeterType)))
                refUnit = getUnitString(My.Settings.UAUnit)
            Case BloodParameter2.CHOL
                refValue = Convert.ToSingle(sCHOLValueTransfer(Convert.ToSingle(value), getMeterRound(sMeterNo, MeterType)))
                refUnit = getUnitString(My.Settings.CHOLUnit)
            Case BloodParameter2.HB
                refValue = Convert.ToSingle(sHBValueTransfer(Convert.ToSingle(value), MeterRound.Round_Floor))
                refUnit = getUnitString(My.Settings.HbUnit)
            Case BloodParameter2.Lactate
                refValue = Convert.ToSingle(sLACValueTransfer(Convert.ToSingle(value), MeterRound.Round_Floor))
                refUnit = getUnitString(My.Settings.LactateUnit)
        End Select
    End Sub

    ''' <summary>
    ''' 找出檔案分別為哪一種test type
    ''' </summary>
    ''' <param name="keyword"></param>
    ''' <returns></returns>
    Friend Shared Function DB2LocalResource(keyword As String, i As Integer) As GetDBData.Meter_Measure
        ' Unmatched keywords, and MPShow positions without a case such as HCT_Subordinate, return
        ' the Meter_Measure without setting Name. getSoftwareSetting relies on that empty Name to
        ' skip the position. BPShow and IRTShow ignore i.
        Dim result As New GetDBData.Meter_Measure
        Select Case keyword
            Case "MPShow" 'Meter Parameters Show Name
                Select Case i
                    Case DB_MPType.Glucose
                        result.Name = MainForm.Default.rm.GetString("MPShow_Glucose") '"血糖"
                        result.measureType = GetDBData.MeasureType.Glucose
                    Case DB_MPType.Ketone
                        result.Name = MainForm.Default.rm.GetString("MPShow_Ketone") '"酮體"
                        result.measureType = GetDBData.MeasureType.Ketone
                    Case DB_MPType.CHOL
                        result.Name = MainForm.Default.rm.GetString("MPShow_CHOL") '"總膽固醇"
                        result.measureType = GetDBData.MeasureType.CHOL
                    Case DB_MPType.UA
                        result.Name = MainForm.Default.rm.GetString("MPShow_UA")  '"尿酸" 
                        result.measureType = GetDBData.MeasureType.UA
                    Case DB_MPType.Lactate
                        result.Name = MainForm.Default.rm.GetString("MPShow_LAC") '"血乳酸"
                        result.measureType = GetDBData.MeasureType.Lactate
                    Case DB_MPType.HB
                        result.Name = MainForm.Default.rm.GetString("MPShow_Hb") '"血紅素 "
                        result.measureType = GetDBData.MeasureType.Hb
                    Case DB_MPType.HCT_Primary
                        result.Name = MainForm.Default.rm.GetString("MPShow_HCT") '"血球容積比"
                        result.measureType = GetDBData.MeasureType.HCT
                End Select
            Case "BPShow" 'Blood Pressure Show Name 
                result.Name = MainForm.Default.rm.GetString("BP")
                result.measureType = GetDBData.MeasureType.BP
            Case "IRTShow" 'Infrared Thermometer Show Name 
                result.Name = MainForm.Default.rm.GetString("Thermo")
                result.measureType = GetDBData.MeasureType.Thermo
        End Select
        Return result
    End Function

    ''' <summary>
    ''' 找出MP的所有資料
    ''' </summary>
    ''' <returns></returns>
    Friend Shared Function findData_MResult(scmd As String) As DataTable
        Return dbData.findData_MResult(scmd)
    End Function

    ''' <summary>
    ''' 從資料庫的數值 轉成 dll要用的數值
    ''' </summary>
    ''' <param name="p"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function DB_MP_Convert2_DLL(p As Integer) As Integer
        ' Codes without a case, such as HCT_Subordinate or the BP and IRT codes, return 0.
        Dim i As Integer = 0
        Select Case p
            Case DB_MPType.Glucose
                i = BloodParameter2.Glucose
            Case DB_MPType.Ketone
                i = BloodParameter2.Ketone
            Case DB_MPType.CHOL
                i = BloodParameter2.CHOL
            Case DB_MPType.UA
                i = BloodParameter2.UA
            Case DB_MPType.Lactate
                i = BloodParameter2.Lactate
            Case DB_MPType.HB
                i = BloodParameter2.HB
            Case DB_MPType.HCT_Primary
                i = BloodParameter2.HCT
        End Select
        Return i
    End Function

    ''' <summary>
    ''' 檢查數值
    ''' </summary>
    ''' <param name="sValue"></param>
    ''' <param name="iType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function checkUnit_Decimal(sValue As String, iType As Integer) As Boolean
        ' A result of True means the current unit allows decimals for this type. Glucose and
        ' cholesterol allow them only outside mg/dL, and blood pressure only outside mmHg. Ketone,
        ' UA, lactate, Hb and temperature always allow them, HCT and heart rate never do, and an
        ' unknown type also ends with result False.
        Dim result As Boolean = False
        Select Case iType
            Case GetDBData.MeasureType.Glucose
                If My.Settings.GlucoseUnit <> UnitType.mgdL Then
                    result = True
                End If
            Case GetDBData.MeasureType.Ketone, GetDBData.MeasureType.UA, GetDBData.MeasureType.Lactate, GetDBData.MeasureType.Hb, GetDBData.MeasureType.Thermo
                result = True
            Case GetDBData.MeasureType.CHOL
                If My.Settings.CHOLUnit <> UnitType.mgdL Then
                    result = True
                End If
            Case GetDBData.MeasureType.HCT, GetDBData.MeasureType.BP_HR
                result = False
            Case GetDBData.MeasureType.BP_Sys, GetDBData.MeasureType.BP_Dia
                If My.Settings.SBPUnit <> UnitType.mmHg Then
                    result = True
                End If
        End Select

        ' When decimals are not allowed, either separator fails: "5.5" for glucose in mg/dL
        ' returns False and "120" returns True. When decimals are allowed the text is not
        ' examined, so this method checks only the separator, not that the text is a number.
        If Not result Then  'mg/dL 數值不能有小數點 
            If sValue.IndexOf("."c) <> -1 OrElse sValue.IndexOf(","c) <> -1 Then
                Return False
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' 數值轉換(這是要傳給dll的)-攤平_心跳 
    ''' </summary>
    ''' <param name="iType"></param>
    ''' <param name="Value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function ValueChangeByUnit(iType As Integer, Value As String) As String
        ' The inverse of the display conversions: turns text typed in the current display unit
        ' into the stored number, as text. It returns "0" when the type has no case or the unit
        ' setting matches no branch. Single.Parse and Double.Parse use the current culture and
        ' throw on text they reject.
        Dim s_Result As String = "0"

        Select Case iType

            Case GetDBData.MeasureType.Glucose
                If My.Settings.GlucoseUnit = UnitType.mgdL Then
                    s_Result = Value
                ElseIf My.Settings.GlucoseUnit = UnitType.mmolL Then
                    Dim iValue As Single
                    ' Converts mmol/L back to the stored number, so "5.5" gives 99.
                    iValue = Single.Parse(Value) * 18
                    s_Result = iValue.ToString
                End If
            Case GetDBData.MeasureType.Ketone
                Dim iValue As Single
                ' Multiplied by 30 whatever KetoneUnit is, so "0.5" gives 15.
                iValue = Single.Parse(Value) * 30
                s_Result = iValue.ToString

            Case GetDBData.MeasureType.CHOL
                If My.Settings.CHOLUnit = UnitType.mgdL Then
                    s_Result = Value
                ElseIf My.Settings.CHOLUnit = UnitType.mmolL Then
                    Dim iValue As Double
                    Dim Ratio As Double = 38.665 '(mmol/l to mg/dl) 
                    ' "5.2" in mmol/L gives 5.2 × 38.665 = 201.058. This branch computes in
                    ' Double, while the others use Single.
                    iValue = Double.Parse(Value) * Ratio  '(mmol/l to mg/dl) 
                    s_Result = iValue.ToString
                End If
            Case GetDBData.MeasureType.UA
                If My.Settings.UAUnit = UnitType.mgdL Then
                    Dim iValue As Single
                    iValue = Single.Parse(Value) * 10
                    s_Result = iValue.ToString
                ElseIf My.Settings.UAUnit = UnitType.umolL Then
                    Dim iValue As Single
                    ' umol/L goes back by × 10 / 59.48, so "386.6" gives about 65.0, the stored
                    ' number that UAValueTransfer showed as 386.6.
                    iValue = Single.Parse(Value) * 10 / 59.48F
                    s_Result = iValue.ToString
                End If

            Case GetDBData.MeasureType.Lactate
                Dim iValue As Single
                iValue = Single.Parse(Value) * 9.008F
                s_Result = iValue.ToString
            Case GetDBData.MeasureType.Hb
                Dim iValue As Single
                iValue = Single.Parse(Value) * 10
                s_Result = iValue.ToString
            Case GetDBData.MeasureType.HCT
                s_Result = Value

            Case GetDBData.MeasureType.Thermo
                If My.Settings.SThermoUnit = UnitType.C Then
                    Dim iValue As Single
                    iValue = Single.Parse(Value) * 10
                    s_Result = iValue.ToString
                ElseIf My.Settings.SThermoUnit = UnitType.F Then
                    Dim iValue As Single
                    ' UnitType.F reverses x × 9 / 5 + 32 and then scales by 10: "97.7" gives (65.7
                    ' × 5 / 9) × 10, about 365.
                    iValue = ((Single.Parse(Value) - 32) * 5 / 9) * 10
                    s_Result = iValue.ToString
                End If
            Case GetDBData.MeasureType.BP_Dia, GetDBData.MeasureType.BP_Sys
                ' Two separate Ifs: mmHg passes the text unchanged, and kPa multiplies by 7.5, so
                ' "16" gives 120. Any other unit leaves "0".
                If My.Settings.SBPUnit = UnitType.mmHg Then
                    s_Result = Value
                End If

                If My.Settings.SBPUnit = UnitType.Kpa Then
                    Dim iValue As Single
                    iValue = Single.Parse(Value) * 7.5F
                    s_Result = iValue.ToString
                End If

            Case GetDBData.MeasureType.BP_HR
                ' Heart rate is passed through unchanged.
                s_Result = Value
        End Select

        Return s_Result
    End Function
#End Region

    Friend Shared Sub delMResultbyUserNo(UserNo As String)
        dbData.delMResultbyUserNo(UserNo)
    End Sub

    Friend Shared Sub delUserProfile(UserNo As String)
        dbData.delUserProfile(UserNo)
    End Sub

    Friend Shared Sub update_Now_UserProfile_MeterConnectInfo(Minfo As UC_Step12.SelectMeterConnectInfo)
        ' The cached row and My.Settings are updated before the database write, and they stay
        ' updated even if EditUserProfile returns False. Convert.ToInt32 throws if sMeter_AutoNo
        ' is not numeric, and by then MeterNo has already been written to the row.
        dr_Now_UserProfile("MeterNo") = Minfo.sMeter_AutoNo
        My.Settings.SMeter = Convert.ToInt32(Minfo.sMeter_AutoNo)
        ' ConWay is "0" for a cable connection and "1" otherwise, in both the row and
        ' My.Settings.SConWay.
        If Minfo.bisCable Then
            dr_Now_UserProfile("ConWay") = "0"
            My.Settings.SConWay = "0"
        Else
            dr_Now_UserProfile("ConWay") = "1"
            My.Settings.SConWay = "1"
        End If
        dr_Now_UserProfile("MeterComPort") = Minfo.iCOM_Port.ToString
        My.Settings.SCom = Minfo.iCOM_Port
        dr_Now_UserProfile("MeterUserNo") = Minfo.iMeterUserNo.ToString

        ' EditUserProfile receives a Name/Value table listing UserNo followed by the four changed
        ' fields. After a successful write the cached profile is reloaded through
        ' update_Now_UserProfile, as in SaveUserProfile.
        Dim dt As New DataTable
        dt.Columns.Add("Name", GetType(System.String))
        dt.Columns.Add("Value", GetType(System.String))
        Dim bl_Result As Boolean
        dt.Rows.Add("UserNo", dr_Now_UserProfile("UserNo").ToString)
        dt.Rows.Add("MeterNo", dr_Now_UserProfile("MeterNo").ToString)
        dt.Rows.Add("MeterUserNo", dr_Now_UserProfile("MeterUserNo").ToString)
        dt.Rows.Add("ConWay", dr_Now_UserProfile("ConWay").ToString)
        dt.Rows.Add("MeterComPort", dr_Now_UserProfile("MeterComPort").ToString)

        bl_Result = dbData.EditUserProfile(dt)
        If bl_Result Then
            bl_Result = update_Now_UserProfile(dr_Now_UserProfile("UserNo").ToString)
        End If
    End Sub

    Friend Shared Sub getTarget(ByRef fTargetU As Single, ByRef fTargetL As Single, iMP As Short)
        ' Reads the current profile's upper and lower targets for a DB_MPType code and converts
        ' them to the display unit with Round_4To5; a glucose upper target of 180 becomes 10.0 in
        ' mmol/L. HCT and heart rate stay raw. HCT_Subordinate, or any code without a case, leaves
        ' both ByRef values as the caller passed them.
        Select Case iMP
            Case DB_MPType.Glucose
                ' Convert.ToSingle on the cell text throws FormatException for an empty cell.
                fTargetU = Convert.ToSingle(dr_Now_UserProfile("TargetBG_U").ToString)
                fTargetL = Convert.ToSingle(dr_Now_UserProfile("TargetBG_L").ToString)
                fTargetU = BGValueTransfer(fTargetU, MeterRound.Round_4To5)
                fTargetL = BGValueTransfer(fTargetL, MeterRound.Round_4To5)
            Case DB_MPType.Ketone
                fTargetU = Convert.ToSingle(dr_Now_UserProfile("TargetKetone_U").ToString)
                fTargetL = Convert.ToSingle(dr_Now_UserProfile("TargetKetone_L").ToString)
                fTargetU = KetoneValueTransfer(fTargetU, MeterRound.Round_4To5)
                fTargetL = KetoneValueTransfer(fTargetL, MeterRound.Round_4To5)
            Case DB_MPType.CHOL
                fTargetU = Convert.ToSingle(dr_Now_UserProfile("TargetCHOL_U").ToString)
                fTargetL = Convert.ToSingle(dr_Now_UserProfile("TargetCHOL_L").ToString)
                fTargetU = CHOLValueTransfer(fTargetU, MeterRound.Round_4To5)
                fTargetL = CHOLValueTransfer(fTargetL, MeterRound.Round_4To5)
            Case DB_MPType.UA
                fTargetU = Convert.ToSingle(dr_Now_UserProfile("TargetUA_U").ToString)
                fTargetL = Convert.ToSingle(dr_Now_UserProfile("TargetUA_L").ToString)
                fTargetU = UAValueTransfer(fTargetU, MeterRound.Round_4To5)
                fTargetL = UAValueTransfer(fTargetL, MeterRound.Round_4To5)
            Case DB_MPType.Lactate
                fTargetU = Convert.ToSingle(dr_Now_UserProfile("TargetLAC_U").ToString)
                fTargetL = Convert.ToSingle(dr_Now_UserProfile("TargetLAC_L").ToString)
                fTargetU = LACValueTransfer(fTargetU, MeterRound.Round_4To5)
                fTargetL = LACValueTransfer(fTargetL, MeterRound.Round_4To5)
            Case DB_MPType.HB
                fTargetU = Convert.ToSingle(dr_Now_UserProfile("TargetHb_U").ToString)
                fTargetL = Convert.ToSingle(dr_Now_UserProfile("TargetHb_L").ToString)
                fTargetU = HBValueTransfer(fTargetU, MeterRound.Round_4To5)
                fTargetL = HBValueTransfer(fTargetL, MeterRound.Round_4To5)
            Case DB_MPType.HCT_Primary
                fTargetU = Convert.ToSingle(dr_Now_UserProfile("TargetHCT_U").ToString)
                fTargetL = Convert.ToSingle(dr_Now_UserProfile("TargetHCT_L").ToString)
            Case DB_MPType.HCT_Subordinate
            Case DB_MPType.IRT
                fTargetU = Convert.ToSingle(dr_Now_UserProfile("TargetIRT_U").ToString)
                fTargetL = Convert.ToSingle(dr_Now_UserProfile("TargetIRT_L").ToString)
                fTargetU = ThermoValueTransfer(fTargetU, MeterRound.Round_4To5)
                fTargetL = ThermoValueTransfer(fTargetL, MeterRound.Round_4To5)
            Case DB_MPType.BP_Sys
                fTargetU = Convert.ToSingle(dr_Now_UserProfile("TargetSys_U").ToString)
                fTargetL = Convert.ToSingle(dr_Now_UserProfile("TargetSys_L").ToString)
                fTargetU = BPValueTransfer(fTargetU, MeterRound.Round_4To5)
                fTargetL = BPValueTransfer(fTargetL, MeterRound.Round_4To5)
            Case DB_MPType.BP_Dia
                fTargetU = Convert.ToSingle(dr_Now_UserProfile("TargetDia_U").ToString)
                fTargetL = Convert.ToSingle(dr_Now_UserProfile("TargetDia_L").ToString)
                fTargetU = BPValueTransfer(fTargetU, MeterRound.Round_4To5)
                fTargetL = BPValueTransfer(fTargetL, MeterRound.Round_4To5)
            Case DB_MPType.BP_HR
                fTargetU = Convert.ToSingle(dr_Now_UserProfile("TargetHR_U").ToString)
                fTargetL = Convert.ToSingle(dr_Now_UserProfile("TargetHR_L").ToString)
        End Select
    End Sub

#Region "Report 報表 - 計算、表格顯示"

    Friend Shared Sub MPreportValue(ReportTable As DataTable, UT As Double, LT As Double, _
                                             ByRef sCount_ALL As String, _
                                             ByRef sAVG_ALL As String, _
                                             ByRef sMax_ALL As String, _
                                             ByRef sMin_ALL As String, _
                                             ByRef sVSD_ALL As String, _
                                             ByRef sCount_Above As String, _
                                             ByRef sAVG_Above As String, _
                                             ByRef sMax_Above As String, _
                                             ByRef sMin_Above As String, _
                                             ByRef sVSD_Above As String, _
                                             ByRef sCount_Within As String, _
                                             ByRef sAVG_Within As String, _
                                             ByRef sMax_Within As String, _
                                             ByRef sMin_Within As String, _
                                             ByRef sVSD_Within As String, _
                                             ByRef sCount_Below As String, _
                                             ByRef sAVG_Below As String, _
                                             ByRef sMax_Below As String, _
                                             ByRef sMin_Below As String, _
                                             ByRef sVSD_Below As String)

        ' Four single-column tables collect the converted values so that DataTable.Compute can
        ' give the average, maximum, minimum and sample standard deviation for all readings and
        ' for each bucket.
        Dim dtALL, dtAbove, dtWithin, dtBelow As DataTable
        Dim value As Single = 0.0
        Dim value2 As String = String.Empty
        dtALL = New DataTable
        dtAbove = New DataTable
        dtWithin = New DataTable
        dtBelow = New DataTable

        dtALL.Columns.Add("MR_Value", GetType(System.Single))
        dtAbove.Columns.Add("MR_Value", GetType(System.Single))
        dtWithin.Columns.Add("MR_Value", GetType(System.Single))
        dtBelow.Columns.Add("MR_Value", GetType(System.Single))
        Try
            For Each row As DataRow In ReportTable.Rows
                ' Only rows whose PMeasuredStatus is 0 (MPMeasuredStatus.Success) count; rows with
                ' other statuses are left out of every bucket and every count.
                If Convert.ToInt16(row("PMeasuredStatus")) = 0 Then '正常值
                    ' The ByRef MP_Value supplies the display value with the meter's rounding, so
                    ' the buckets and statistics are in display units, the same units UT and LT
                    ' are compared in.
                    MP_Value(row("MeterNo").ToString, row("PParasSubType").ToString, row("PValue1"), Convert.ToInt16(row("PParasType").ToString), value, value2)

                    ' The Decimal(Single) constructor keeps at most seven significant digits, so
                    ' 5.6 is compared as 5.6 and not 5.5999999; a reading equal to UT therefore
                    ' counts as within.
                    Dim value_decimal As Decimal = New Decimal(value)
                    Dim value_Double As Double = CType(value_decimal, Double)

                    Dim aRow As DataRow = dtALL.NewRow
                    aRow("MR_Value") = value
                    dtALL.Rows.Add(aRow)

                    ' The buckets are value > UT, UT ≥ value ≥ LT, and value < LT, so each value
                    ' lands in exactly one bucket when LT ≤ UT. With UT 5 and LT 10, a value of 7
                    ' would count as both above and below.
                    If value_Double > New Decimal(UT) Then
                        Dim ARowA As DataRow = dtAbove.NewRow
                        ARowA("MR_Value") = value
                        dtAbove.Rows.Add(ARowA)
                    End If

                    If value_Double <= New Decimal(UT) AndAlso value_Double >= New Decimal(LT) Then
                        Dim ARowW As DataRow = dtWithin.NewRow
                        ARowW("MR_Value") = value
                        dtWithin.Rows.Add(ARowW)
                    End If

                    If value_Double < New Decimal(LT) Then
                        Dim ARowB As DataRow = dtBelow.NewRow
                        ARowB("MR_Value") = value
                        dtBelow.Rows.Add(ARowB)
                    End If

                End If

            Next

            'ALL
            sCount_ALL = dtALL.Rows.Count.ToString
            sAVG_ALL = dtALL.Compute("AVG(MR_Value)", String.Empty).ToString
            ' Compute returns DBNull for an empty table, and its text is "", so an empty bucket
            ' reports "0.00". Otherwise Compute runs a second time, and the result is printed with
            ' two decimals and a period in every culture.
            If sAVG_ALL = String.Empty Then
                sAVG_ALL = "0.00"
            Else
                sAVG_ALL = Convert.ToDouble(dtALL.Compute("AVG(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sMax_ALL = dtALL.Compute("Max(MR_Value)", String.Empty).ToString()
            If sMax_ALL = String.Empty Then
                sMax_ALL = "0.00"
            Else
                sMax_ALL = Convert.ToDouble(dtALL.Compute("Max(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sMin_ALL = dtALL.Compute("Min(MR_Value)", String.Empty).ToString()
            If sMin_ALL = String.Empty Then
                sMin_ALL = "0.00"
            Else
                sMin_ALL = Convert.ToDouble(dtALL.Compute("Min(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sVSD_ALL = dtALL.Compute("Stdev(MR_Value)", String.Empty).ToString()
            If sVSD_ALL = String.Empty Then
                sVSD_ALL = "0.00"
            Else
                sVSD_ALL = Convert.ToDouble(dtALL.Compute("Stdev(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If

            'Above
            sCount_Above = dtAbove.Rows.Count.ToString
            sAVG_Above = dtAbove.Compute("AVG(MR_Value)", String.Empty).ToString
            If sAVG_Above = String.Empty Then
                sAVG_Above = "0.00"
            Else
                sAVG_Above = Convert.ToDouble(dtAbove.Compute("AVG(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If

            sMax_Above = dtAbove.Compute("Max(MR_Value)", String.Empty).ToString()
            If sMax_Above = String.Empty Then
                sMax_Above = "0.00"
            Else
                sMax_Above = Convert.ToDouble(dtAbove.Compute("Max(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If

            sMin_Above = dtAbove.Compute("Min(MR_Value)", String.Empty).ToString()
            If sMin_Above = String.Empty Then
                sMin_Above = "0.00"
            Else
                sMin_Above = Convert.ToDouble(dtAbove.Compute("Min(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If

            sVSD_Above = dtAbove.Compute("Stdev(MR_Value)", String.Empty).ToString()
            If sVSD_Above = String.Empty Then
                sVSD_Above = "0.00"
            Else
                sVSD_Above = Convert.ToDouble(dtAbove.Compute("Stdev(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If


            'Within
            sCount_Within = dtWithin.Rows.Count.ToString
            sAVG_Within = dtWithin.Compute("AVG(MR_Value)", String.Empty).ToString
            If sAVG_Within = String.Empty Then
                sAVG_Within = "0.00"
            Else
                sAVG_Within = Convert.ToDouble(dtWithin.Compute("AVG(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If

            sMax_Within = dtWithin.Compute("Max(MR_Value)", String.Empty).ToString()
            If sMax_Within = String.Empty Then
                sMax_Within = "0.00"
            Else
                sMax_Within = Convert.ToDouble(dtWithin.Compute("Max(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If

            sMin_Within = dtWithin.Compute("Min(MR_Value)", String.Empty).ToString()
            If sMin_Within = String.Empty Then
                sMin_Within = "0.00"
            Else
                sMin_Within = Convert.ToDouble(dtWithin.Compute("Min(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If

            sVSD_Within = dtWithin.Compute("Stdev(MR_Value)", String.Empty).ToString()
            If sVSD_Within = String.Empty Then
                sVSD_Within = "0.00"
            Else
                sVSD_Within = Convert.ToDouble(dtWithin.Compute("Stdev(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If

            'Below
            sCount_Below = dtBelow.Rows.Count.ToString
            sAVG_Below = dtBelow.Compute("AVG(MR_Value)", String.Empty).ToString
            If sAVG_Below = String.Empty Then
                sAVG_Below = "0.00"
            Else
                sAVG_Below = Convert.ToDouble(dtBelow.Compute("AVG(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sMax_Below = dtBelow.Compute("Max(MR_Value)", String.Empty).ToString()
            If sMax_Below = String.Empty Then
                sMax_Below = "0.00"
            Else
                sMax_Below = Convert.ToDouble(dtBelow.Compute("Max(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sMin_Below = dtBelow.Compute("Min(MR_Value)", String.Empty).ToString()
            If sMin_Below = String.Empty Then
                sMin_Below = "0.00"
            Else
                sMin_Below = Convert.ToDouble(dtBelow.Compute("Min(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sVSD_Below = dtBelow.Compute("Stdev(MR_Value)", String.Empty).ToString()
            If sVSD_Below = String.Empty Then
                sVSD_Below = "0.00"
            Else
                sVSD_Below = Convert.ToDouble(dtBelow.Compute("Stdev(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If


        Catch ex As Exception
            ' Any exception shows its message and sets every output to "", which differs from the
            ' "0.00" of an empty bucket.
            MessageBox.Show(ex.Message)
            sCount_ALL = "" : sCount_Above = "" : sCount_Within = "" : sCount_Below = ""
            sAVG_ALL = "" : sAVG_Above = "" : sAVG_Within = "" : sAVG_Below = ""
            sMax_ALL = "" : sMax_Above = "" : sMax_Within = "" : sMax_Below = ""
            sMin_ALL = "" : sMin_Above = "" : sMin_Within = "" : sMin_Below = ""
            sVSD_ALL = "" : sVSD_Above = "" : sVSD_Within = "" : sVSD_Below = ""
        End Try
    End Sub

    ''' <summary>
    ''' Gives N2 as a percentage of N1 with two decimals in the current culture, so 3 of 8 gives
    ''' "37.50". An N1 of 0 gives a formatted 0 instead of dividing by zero.
    ''' </summary>
    Friend Shared Function PercentValue(N1 As Integer, N2 As Integer) As String
        If N1 = 0 Then
            Return String.Format("{0:F2}", 0)
        Else
            Dim dPercent As Double = CDbl(N2) / CDbl(N1) * 100
            Return String.Format("{0:F2}", dPercent)
        End If
    End Function

    Friend Shared Sub BPreportValue(PV As Integer, ReportTable As DataTable, UT As Double, LT As Double, _
                                             ByRef sCount_ALL As String, _
                                             ByRef sAVG_ALL As String, _
                                             ByRef sMax_ALL As String, _
                                             ByRef sMin_ALL As String, _
                                             ByRef sVSD_ALL As String, _
                                             ByRef sCount_Above As String, _
                                             ByRef sAVG_Above As String, _
                                             ByRef sMax_Above As String, _
                                             ByRef sMin_Above As String, _
                                             ByRef sVSD_Above As String, _
                                             ByRef sCount_Within As String, _
                                             ByRef sAVG_Within As String, _
                                             ByRef sMax_Within As String, _
                                             ByRef sMin_Within As String, _
                                             ByRef sVSD_Within As String, _
                                             ByRef sCount_Below As String, _
                                             ByRef sAVG_Below As String, _
                                             ByRef sMax_Below As String, _
                                             ByRef sMin_Below As String, _
                                             ByRef sVSD_Below As String)

        Dim dtALL, dtAbove, dtWithin, dtBelow As DataTable
        Dim value As Single = 0.0
        Dim value2 As String = String.Empty
        dtALL = New DataTable
        dtAbove = New DataTable
        dtWithin = New DataTable
        dtBelow = New DataTable

        dtALL.Columns.Add("MR_Value", GetType(System.Single))
        dtAbove.Columns.Add("MR_Value", GetType(System.Single))
        dtWithin.Columns.Add("MR_Value", GetType(System.Single))
        dtBelow.Columns.Add("MR_Value", GetType(System.Single))
        ' PV is appended to "PValue" to pick the column. PV 3 is read without BPValueTransfer,
        ' while any other PV is converted with the meter's rounding mode.
        Dim ColumnName As String = "PValue" & PV
        Try
            ' Unlike the MP and IRT reports, every row is used here, with no PMeasuredStatus
            ' filter. A DBNull cell makes Convert.ToSingle throw, which ends in the Catch with all
            ' outputs blank.
            For Each row As DataRow In ReportTable.Rows

                If PV <> 3 Then
                    ' getMeterRound receives the row's PParasType, so a BP row reads BPRound; in
                    ' mmHg BPValueTransfer returns the value unchanged whatever the mode.
                    value = BPValueTransfer(Convert.ToSingle(row(ColumnName)), getMeterRound(row("MeterNo").ToString, Convert.ToInt16(row("PParasType").ToString)))
                Else
                    value = Convert.ToSingle(row(ColumnName))
                End If

                Dim value_decimal As Decimal = New Decimal(value)
                Dim value_Double As Double = CType(value_decimal, Double)

                Dim aRow As DataRow = dtALL.NewRow
                aRow("MR_Value") = value
                dtALL.Rows.Add(aRow)

                ' Same three buckets and the same Decimal comparison as MPreportValue.
                If value_Double > New Decimal(UT) Then
                    Dim ARowA As DataRow = dtAbove.NewRow
                    ARowA("MR_Value") = value
                    dtAbove.Rows.Add(ARowA)
                End If

                If value_Double <= New Decimal(UT) AndAlso value_Double >= New Decimal(LT) Then
                    Dim ARowW As DataRow = dtWithin.NewRow
                    ARowW("MR_Value") = value
                    dtWithin.Rows.Add(ARowW)
                End If

                If value_Double < New Decimal(LT) Then
                    Dim ARowB As DataRow = dtBelow.NewRow
                    ARowB("MR_Value") = value
                    dtBelow.Rows.Add(ARowB)
                End If
            Next

            'ALL
            sCount_ALL = dtALL.Rows.Count.ToString
            ' Every statistic below follows MPreportValue's rules: "0.00" for an empty bucket,
            ' otherwise two decimals with a period.
            sAVG_ALL = dtALL.Compute("AVG(MR_Value)", String.Empty).ToString
            If sAVG_ALL = String.Empty Then
                sAVG_ALL = "0.00"
            Else
                sAVG_ALL = Convert.ToDouble(dtALL.Compute("AVG(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sMax_ALL = dtALL.Compute("Max(MR_Value)", String.Empty).ToString()
            If sMax_ALL = String.Empty Then
                sMax_ALL = "0.00"
            Else
                sMax_ALL = Convert.ToDouble(dtALL.Compute("Max(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sMin_ALL = dtALL.Compute("Min(MR_Value)", String.Empty).ToString()
            If sMin_ALL = String.Empty Then
                sMin_ALL = "0.00"
            Else
                sMin_ALL = Convert.ToDouble(dtALL.Compute("Min(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sVSD_ALL = dtALL.Compute("Stdev(MR_Value)", String.Empty).ToString()
            If sVSD_ALL = String.Empty Then
                sVSD_ALL = "0.00"
            Else
                sVSD_ALL = Convert.ToDouble(dtALL.Compute("Stdev(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If

            'Above
            sCount_Above = dtAbove.Rows.Count.ToString
            sAVG_Above = dtAbove.Compute("AVG(MR_Value)", String.Empty).ToString
            If sAVG_Above = String.Empty Then
                sAVG_Above = "0.00"
            Else
                sAVG_Above = Convert.ToDouble(dtAbove.Compute("AVG(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sMax_Above = dtAbove.Compute("Max(MR_Value)", String.Empty).ToString()
            If sMax_Above = String.Empty Then
                sMax_Above = "0.00"
            Else
                sMax_Above = Convert.ToDouble(dtAbove.Compute("Max(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sMin_Above = dtAbove.Compute("Min(MR_Value)", String.Empty).ToString()
            If sMin_Above = String.Empty Then
                sMin_Above = "0.00"
            Else
                sMin_Above = Convert.ToDouble(dtAbove.Compute("Min(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sVSD_Above = dtAbove.Compute("Stdev(MR_Value)", String.Empty).ToString()
            If sVSD_Above = String.Empty Then
                sVSD_Above = "0.00"
            Else
                sVSD_Above = Convert.ToDouble(dtAbove.Compute("Stdev(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If

            'Within
            sCount_Within = dtWithin.Rows.Count.ToString
            sAVG_Within = dtWithin.Compute("AVG(MR_Value)", String.Empty).ToString
            If sAVG_Within = String.Empty Then
                sAVG_Within = "0.00"
            Else
                sAVG_Within = Convert.ToDouble(dtWithin.Compute("AVG(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sMax_Within = dtWithin.Compute("Max(MR_Value)", String.Empty).ToString()
            If sMax_Within = String.Empty Then
                sMax_Within = "0.00"
            Else
                sMax_Within = Convert.ToDouble(dtWithin.Compute("Max(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sMin_Within = dtWithin.Compute("Min(MR_Value)", String.Empty).ToString()
            If sMin_Within = String.Empty Then
                sMin_Within = "0.00"
            Else
                sMin_Within = Convert.ToDouble(dtWithin.Compute("Min(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sVSD_Within = dtWithin.Compute("Stdev(MR_Value)", String.Empty).ToString()
            If sVSD_Within = String.Empty Then
                sVSD_Within = "0.00"
            Else
                sVSD_Within = Convert.ToDouble(dtWithin.Compute("Stdev(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If

            'Below
            sCount_Below = dtBelow.Rows.Count.ToString
            sAVG_Below = dtBelow.Compute("AVG(MR_Value)", String.Empty).ToString
            If sAVG_Below = String.Empty Then
                sAVG_Below = "0.00"
            Else
                sAVG_Below = Convert.ToDouble(dtBelow.Compute("AVG(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sMax_Below = dtBelow.Compute("Max(MR_Value)", String.Empty).ToString()
            If sMax_Below = String.Empty Then
                sMax_Below = "0.00"
            Else
                sMax_Below = Convert.ToDouble(dtBelow.Compute("Max(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sMin_Below = dtBelow.Compute("Min(MR_Value)", String.Empty).ToString()
            If sMin_Below = String.Empty Then
                sMin_Below = "0.00"
            Else
                sMin_Below = Convert.ToDouble(dtBelow.Compute("Min(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sVSD_Below = dtBelow.Compute("Stdev(MR_Value)", String.Empty).ToString()
            If sVSD_Below = String.Empty Then
                sVSD_Below = "0.00"
            Else
                sVSD_Below = Convert.ToDouble(dtBelow.Compute("Stdev(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message)
            sCount_ALL = "" : sCount_Above = "" : sCount_Within = "" : sCount_Below = ""
            sAVG_ALL = "" : sAVG_Above = "" : sAVG_Within = "" : sAVG_Below = ""
            sMax_ALL = "" : sMax_Above = "" : sMax_Within = "" : sMax_Below = ""
            sMin_ALL = "" : sMin_Above = "" : sMin_Within = "" : sMin_Below = ""
            sVSD_ALL = "" : sVSD_Above = "" : sVSD_Within = "" : sVSD_Below = ""
        End Try
    End Sub

    Friend Shared Sub IRTreportValue(ReportTable As DataTable, UT As Double, LT As Double, _
                                         ByRef sCount_ALL As String, _
                                         ByRef sAVG_ALL As String, _
                                         ByRef sMax_ALL As String, _
                                         ByRef sMin_ALL As String, _
                                         ByRef sVSD_ALL As String, _
                                         ByRef sCount_Above As String, _
                                         ByRef sAVG_Above As String, _
                                         ByRef sMax_Above As String, _
                                         ByRef sMin_Above As String, _
                                         ByRef sVSD_Above As String, _
                                         ByRef sCount_Within As String, _
                                         ByRef sAVG_Within As String, _
                                         ByRef sMax_Within As String, _
                                         ByRef sMin_Within As String, _
                                         ByRef sVSD_Within As String, _
                                         ByRef sCount_Below As String, _
                                         ByRef sAVG_Below As String, _
                                         ByRef sMax_Below As String, _
                                         ByRef sMin_Below As String, _
                                         ByRef sVSD_Below As String)


        Dim dtALL, dtAbove, dtWithin, dtBelow As DataTable
        Dim value As Single = 0.0
        Dim value2 As String = String.Empty
        dtALL = New DataTable
        dtAbove = New DataTable
        dtWithin = New DataTable
        dtBelow = New DataTable

        dtALL.Columns.Add("MR_Value", GetType(System.Single))
        dtAbove.Columns.Add("MR_Value", GetType(System.Single))
        dtWithin.Columns.Add("MR_Value", GetType(System.Single))
        dtBelow.Columns.Add("MR_Value", GetType(System.Single))
        Try

            For Each row As DataRow In ReportTable.Rows
                ' Only rows with PMeasuredStatus 0 count, as in MPreportValue.
                If Convert.ToInt16(row("PMeasuredStatus")) = 0 Then '正常值

                    ' ThermoValueTransfer uses the rounding mode for the row's PParasType, which
                    ' is IrtRound for an IRT row. A stored 0 stays 0 and lands in the below bucket
                    ' whenever LT is above 0.
                    value = ThermoValueTransfer(Convert.ToSingle(row("PValue1")), getMeterRound(row("MeterNo").ToString, Convert.ToInt16(row("PParasType").ToString)))
                    Dim value_decimal As Decimal = New Decimal(value)
                    Dim value_Double As Double = CType(value_decimal, Double)

                    Dim aRow As DataRow = dtALL.NewRow
                    aRow("MR_Value") = value
                    dtALL.Rows.Add(aRow)

                    If value_Double > New Decimal(UT) Then
                        Dim ARowA As DataRow = dtAbove.NewRow
                        ARowA("MR_Value") = value
                        dtAbove.Rows.Add(ARowA)
                    End If

                    If value_Double <= New Decimal(UT) AndAlso value_Double >= New Decimal(LT) Then
                        Dim ARowW As DataRow = dtWithin.NewRow
                        ARowW("MR_Value") = value
                        dtWithin.Rows.Add(ARowW)
                    End If

                    If value_Double < New Decimal(LT) Then
                        Dim ARowB As DataRow = dtBelow.NewRow
                        ARowB("MR_Value") = value
                        dtBelow.Rows.Add(ARowB)
                    End If

                End If
            Next

            'ALL
            sCount_ALL = dtALL.Rows.Count.ToString
            sAVG_ALL = dtALL.Compute("AVG(MR_Value)", String.Empty).ToString
            If sAVG_ALL = String.Empty Then
                sAVG_ALL = "0.00"
            Else
                sAVG_ALL = Convert.ToDouble(dtALL.Compute("AVG(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sMax_ALL = dtALL.Compute("Max(MR_Value)", String.Empty).ToString()
            If sMax_ALL = String.Empty Then
                sMax_ALL = "0.00"
            Else
                sMax_ALL = Convert.ToDouble(dtALL.Compute("Max(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sMin_ALL = dtALL.Compute("Min(MR_Value)", String.Empty).ToString()
            If sMin_ALL = String.Empty Then
                sMin_ALL = "0.00"
            Else
                sMin_ALL = Convert.ToDouble(dtALL.Compute("Min(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sVSD_ALL = dtALL.Compute("Stdev(MR_Value)", String.Empty).ToString()
            If sVSD_ALL = String.Empty Then
                sVSD_ALL = "0.00"
            Else
                sVSD_ALL = Convert.ToDouble(dtALL.Compute("Stdev(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If

            'Above
            sCount_Above = dtAbove.Rows.Count.ToString
            sAVG_Above = dtAbove.Compute("AVG(MR_Value)", String.Empty).ToString
            If sAVG_Above = String.Empty Then
                sAVG_Above = "0.00"
            Else
                sAVG_Above = Convert.ToDouble(dtAbove.Compute("AVG(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sMax_Above = dtAbove.Compute("Max(MR_Value)", String.Empty).ToString()
            If sMax_Above = String.Empty Then
                sMax_Above = "0.00"
            Else
                sMax_Above = Convert.ToDouble(dtAbove.Compute("Max(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sMin_Above = dtAbove.Compute("Min(MR_Value)", String.Empty).ToString()
            If sMin_Above = String.Empty Then
                sMin_Above = "0.00"
            Else
                sMin_Above = Convert.ToDouble(dtAbove.Compute("Min(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sVSD_Above = dtAbove.Compute("Stdev(MR_Value)", String.Empty).ToString()
            If sVSD_Above = String.Empty Then
                sVSD_Above = "0.00"
            Else
                sVSD_Above = Convert.ToDouble(dtAbove.Compute("Stdev(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If

            'Within
            sCount_Within = dtWithin.Rows.Count.ToString
            sAVG_Within = dtWithin.Compute("AVG(MR_Value)", String.Empty).ToString
            If sAVG_Within = String.Empty Then
                sAVG_Within = "0.00"
            Else
                sAVG_Within = Convert.ToDouble(dtWithin.Compute("AVG(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sMax_Within = dtWithin.Compute("Max(MR_Value)", String.Empty).ToString()
            If sMax_Within = String.Empty Then
                sMax_Within = "0.00"
            Else
                sMax_Within = Convert.ToDouble(dtWithin.Compute("Max(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sMin_Within = dtWithin.Compute("Min(MR_Value)", String.Empty).ToString()
            If sMin_Within = String.Empty Then
                sMin_Within = "0.00"
            Else
                sMin_Within = Convert.ToDouble(dtWithin.Compute("Min(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sVSD_Within = dtWithin.Compute("Stdev(MR_Value)", String.Empty).ToString()
            If sVSD_Within = String.Empty Then
                sVSD_Within = "0.00"
            Else
                sVSD_Within = Convert.ToDouble(dtWithin.Compute("Stdev(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If

            'Below
            sCount_Below = dtBelow.Rows.Count.ToString
            sAVG_Below = dtBelow.Compute("AVG(MR_Value)", String.Empty).ToString
            If sAVG_Below = String.Empty Then
                sAVG_Below = "0.00"
            Else
                sAVG_Below = Convert.ToDouble(dtBelow.Compute("AVG(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sMax_Below = dtBelow.Compute("Max(MR_Value)", String.Empty).ToString()
            If sMax_Below = String.Empty Then
                sMax_Below = "0.00"
            Else
                sMax_Below = Convert.ToDouble(dtBelow.Compute("Max(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sMin_Below = dtBelow.Compute("Min(MR_Value)", String.Empty).ToString()
            If sMin_Below = String.Empty Then
                sMin_Below = "0.00"
            Else
                sMin_Below = Convert.ToDouble(dtBelow.Compute("Min(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If
            sVSD_Below = dtBelow.Compute("Stdev(MR_Value)", String.Empty).ToString()
            If sVSD_Below = String.Empty Then
                sVSD_Below = "0.00"
            Else
                sVSD_Below = Convert.ToDouble(dtBelow.Compute("Stdev(MR_Value)", String.Empty)).ToString("F", System.Globalization.CultureInfo.InvariantCulture)
            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message)
            sCount_ALL = "" : sCount_Above = "" : sCount_Within = "" : sCount_Below = ""
            sAVG_ALL = "" : sAVG_Above = "" : sAVG_Within = "" : sAVG_Below = ""
            sMax_ALL = "" : sMax_Above = "" : sMax_Within = "" : sMax_Below = ""
            sMin_ALL = "" : sMin_Above = "" : sMin_Within = "" : sMin_Below = ""
            sVSD_ALL = "" : sVSD_Above = "" : sVSD_Within = "" : sVSD_Below = ""
        End Try
    End Sub

#End Region


    Friend Shared Function checkTimeRange(t1 As DateTime, t2 As DateTime) As Boolean
        ' True when t1 is earlier than or equal to t2, so equal start and end times pass.
        If DateTime.Compare(t1, t2) > 0 Then
            Return False
        End If
        Return True
    End Function


    Friend Shared Function IsInteger(InputString As String, ByRef [integer] As Boolean) As Boolean
        ' Returns True when the text holds only digits and the one separator chosen by SLang, as
        ' in IsNumeric, and sets [integer] to whether that separator is absent. When the method
        ' returns False, [integer] is left as the caller passed it. Only characters are checked,
        ' so "1.2.3" returns True with [integer] False, while "" and Nothing return False.
        Dim blnResult As Boolean = False
        Dim strPattern As String = ""
        Dim strPattern2 As String = ""
        Try

            If My.Settings.SLang = 3 OrElse My.Settings.SLang = 4 OrElse _
                My.Settings.SLang = 5 OrElse My.Settings.SLang = 6 OrElse _
                My.Settings.SLang = 9 OrElse My.Settings.SLang = 10 OrElse _
                My.Settings.SLang = 11 OrElse My.Settings.SLang = 12 OrElse _
                My.Settings.SLang = 13 OrElse My.Settings.SLang = 14 OrElse _
                My.Settings.SLang = 15 OrElse My.Settings.SLang = 16 OrElse _
                My.Settings.SLang = 17 OrElse My.Settings.SLang = 18 OrElse _
                My.Settings.SLang = 19 OrElse My.Settings.SLang = 20 Then
                strPattern = "[^0-9,]"
                strPattern2 = "[,]"
            Else
                strPattern = "[^0-9.]"
                strPattern2 = "[.]"
            End If

            If Not InputString = String.Empty AndAlso Not Regex.IsMatch(InputString, strPattern) Then
                If Not Regex.IsMatch(InputString, strPattern2) Then
                    [integer] = True
                Else
                    [integer] = False
                End If
                blnResult = True
            End If
            Return blnResult
        Catch
            Return False
        End Try

    End Function

    Public Shared Function string2DateTime_Date([Date] As String) As DateTime
        ' Expects year/month/day numbers separated by "/", and the result carries the time
        ' 01:01:01. A string without exactly three parts returns DateTime.Now with its time, and
        ' parts that are not numbers or not a valid date throw.
        Dim sDateSlice() As String = [Date].Split("/")
        Dim dateTime1 As DateTime
        If sDateSlice.Length <> 3 Then
            Return DateTime.Now
        Else
            dateTime1 = New DateTime(Convert.ToInt32(sDateSlice(0)), Convert.ToInt32(sDateSlice(1)), Convert.ToInt32(sDateSlice(2)), 1, 1, 1)
        End If
        Return dateTime1
    End Function

    Public Shared Function DateTime2String_Date(dateTime As DateTime) As String
        Dim str_Result As String = String.Empty
        ' Builds year/MM/dd with month and day padded to two digits and the year unpadded;
        ' string2DateTime_Date reads the same order back.
        Dim m_Array(4) As String
        m_Array(0) = dateTime.Year.ToString
        m_Array(1) = "/"
        m_Array(2) = dateTime.Month.ToString("00")
        m_Array(3) = "/"
        m_Array(4) = dateTime.Day.ToString("00")

        str_Result = String.Concat(m_Array)
        Return str_Result
    End Function

    Public Shared Function DateTime2String_Time(dt As DateTime) As String
        ' 24-hour HH:mm, the form findTimeSlot splits on ":".
        Return dt.Hour.ToString("00") + ":" + dt.Minute.ToString("00")
    End Function

    Public Shared Function DateFormat([Date] As String, sDateFormat As String) As String
        Dim str_Result As String = String.Empty

        Try
            ' The pattern is lower-cased first, so "DD/MM/YYYY" works as well as "dd/mm/yyyy". The
            ' year is padded to four digits and month and day to two. Wrong part counts or
            ' non-numeric parts return "", and any other letters in the pattern come out
            ' lower-cased.
            Dim aDate() As String = [Date].Split("/")

            If aDate.Length <> 3 Then
                Return str_Result
            Else
                str_Result = sDateFormat.ToLower
                str_Result = str_Result.Replace("yyyy", Convert.ToInt32(aDate(0)).ToString("0000"))
                str_Result = str_Result.Replace("mm", Convert.ToInt32(aDate(1)).ToString("00"))
                str_Result = str_Result.Replace("dd", Convert.ToInt32(aDate(2)).ToString("00"))

                Return str_Result
            End If
        Catch
            Return str_Result
        End Try
    End Function

    Public Shared Function TimeFormat(Time As String, sTimeFormat As String) As String
        Dim str_Result As String = String.Empty

        Try
            ' Same approach for times: "9:5" with the pattern "HH:MM" gives "09:05". Text without
            ' exactly one colon, or with non-numeric parts, gives "".
            Dim aTime() As String = Time.Split(":")
            If aTime.Length <> 2 Then
                Return str_Result
            Else
                str_Result = sTimeFormat.ToLower
                str_Result = str_Result.Replace("hh", Convert.ToInt32(aTime(0)).ToString("00"))
                str_Result = str_Result.Replace("mm", Convert.ToInt32(aTime(1)).ToString("00"))

                Return str_Result
            End If
        Catch
            Return str_Result
        End Try
    End Function

    Public Shared Function getBluetooth_COM_Port_List() As List(Of String)
        Dim com_Port_List As New List(Of String)
        Dim Retstr As String = String.Empty
        Dim Baudrate As TeldaLor.PcLink.Connection.BaudRateType = 0
        Try
            ' An exception from the detection call is swallowed and leaves Retstr empty.
            TeldaLor.PcLink.Connection.ConnectionParamUtil.DetectStollmannBTParam(Retstr, Baudrate)
        Catch

        End Try
        ' Only the digits of the detected port are kept, so it compares with the digit-only
        ' entries from getPC_All_COM_Port_List.
        Retstr = Regex.Replace(Retstr, "[^0-9]", "")

        com_Port_List = PublicFunction.getPC_All_COM_Port_List

        Dim i As Integer = 0
        While i < com_Port_List.Count
            ' Port number 1 and the detected port are removed. Setting i to -1 restarts the scan
            ' at 0 after each removal, so duplicates are removed too. With nothing detected Retstr
            ' is "", which only matches a port name that had no digits.
            If com_Port_List.Item(i) = "1" OrElse com_Port_List.Item(i) = Retstr Then
                com_Port_List.RemoveAt(i)
                i = -1
            End If
            i += 1
        End While

        Return com_Port_List
    End Function

    Public Shared Function getPC_All_COM_Port_List() As List(Of String)
        Dim com_Port_List As New List(Of String)
        ' Each name is reduced to its digits and the list is sorted as strings, so "10" comes
        ' before "2"; duplicates are kept.
        Dim portNames As String() = IO.Ports.SerialPort.GetPortNames
        For i As Integer = 0 To portNames.Length - 1
            com_Port_List.Add(Regex.Replace(portNames(i), "[^0-9]", ""))
        Next
        com_Port_List.Sort()
        Return com_Port_List
    End Function

    Public Shared Function getTeldalor_COM_Port_List() As List(Of String)
        Dim com_Port_List As New List(Of String)
        Dim Retstr As String = String.Empty
        Dim Baudrate As TeldaLor.PcLink.Connection.BaudRateType = 0
        Try
            ' Returns the detected port text as the library gives it, not reduced to digits, or an
            ' empty list when nothing is found or the call throws.
            TeldaLor.PcLink.Connection.ConnectionParamUtil.DetectStollmannBTParam(Retstr, Baudrate)
        Catch

        End Try

        If Retstr <> String.Empty Then
            com_Port_List.Add(Retstr)
        End If

        Return com_Port_List
    End Function

    Private Shared Sub MS_Color(p As Integer, ByRef Color_Line As System.Drawing.Color, ByRef Color_Avg As System.Drawing.Color)

        ' Line and average colours per MeterSlotType. QC, All and any other code get the same
        ' default pair as Gen.
        Select Case CType(p, MeterSlotType)
            Case PublicFunction.MeterSlotType.Gen
                Color_Line = PCLinkMSChart.default_COLOR.COLOR_Line1
                Color_Avg = PCLinkMSChart.default_COLOR.COLOR_Avg1
            Case PublicFunction.MeterSlotType.AC
                Color_Line = PCLinkMSChart.default_COLOR.COLOR_Line2
                Color_Avg = PCLinkMSChart.default_COLOR.COLOR_Avg2
            Case PublicFunction.MeterSlotType.PC
                Color_Line = PCLinkMSChart.default_COLOR.COLOR_Line3
                Color_Avg = PCLinkMSChart.default_COLOR.COLOR_Avg3
            Case PublicFunction.MeterSlotType.Exercise
                Color_Line = Color.FromArgb(163, 191, 2)
                Color_Avg = Color.FromArgb(186, 219, 2)
            Case PublicFunction.MeterSlotType.BedTime
                Color_Line = Color.Tan
                Color_Avg = Color.Moccasin
            Case Else
                Color_Line = PCLinkMSChart.default_COLOR.COLOR_Line1
                Color_Avg = PCLinkMSChart.default_COLOR.COLOR_Avg1
        End Select

    End Sub

    Friend Shared Function getSeries_infomation_Linear(iSlotisAll As Integer, comboBox As System.Windows.Forms.ComboBox) As List(Of PCLinkMSChart.Series_infomation_Linear)
        Dim list As New List(Of PCLinkMSChart.Series_infomation_Linear)
        If iSlotisAll = PublicFunction.MeterSlotType.All Then '選全部
            ' With All selected, every combo entry except the last becomes a series. Each item
            ' must be a DataRowView with "name" and "value" columns, and value must parse as a
            ' Short slot code.
            For i As Integer = 0 To comboBox.Items.Count - 2
                Dim sName As String = CType(comboBox.Items(i), System.Data.DataRowView)("name").ToString
                Dim item As New PCLinkMSChart.Series_infomation_Linear(sName)
                Dim Color_Line As System.Drawing.Color = Color.Black
                Dim Color_Avg As System.Drawing.Color = Color.Black
                MS_Color(Integer.Parse(CType(comboBox.Items(i), System.Data.DataRowView)("value").ToString), Color_Line, Color_Avg)

                item.Color_Line = Color_Line
                item.Color_Avg = Color_Avg
                item.PSlot = Short.Parse(CType(comboBox.Items(i), System.Data.DataRowView)("value").ToString)

                ' Colour and marker both follow the slot code, so Gen, AC, PC and Exercise series
                ' differ by marker as well as by colour.
                item.MarkStyle = getMSChart_MarkStyle(item.PSlot)

                list.Add(item)

            Next
        Else
            ' Otherwise only the selected entry is used, so SelectedItem must not be Nothing.
            Dim sName As String = CType(comboBox.SelectedItem, System.Data.DataRowView)("name").ToString
            Dim item As New PCLinkMSChart.Series_infomation_Linear(sName)
            Dim Color_Line As System.Drawing.Color = Color.Black
            Dim Color_Avg As System.Drawing.Color = Color.Black
            MS_Color(Integer.Parse(CType(comboBox.SelectedItem, System.Data.DataRowView)("value").ToString), Color_Line, Color_Avg)

            item.Color_Line = Color_Line
            item.Color_Avg = Color_Avg
            item.PSlot = Short.Parse(CType(comboBox.SelectedItem, System.Data.DataRowView)("value").ToString)

            item.MarkStyle = getMSChart_MarkStyle(item.PSlot)

            list.Add(item)
        End If
        Return list
    End Function

    Friend Shared Function getSeries_infomation_Time(iSlotisAll As Integer, comboBox As System.Windows.Forms.ComboBox) As List(Of PCLinkMSChart.Series_infomation_Time)
        Dim list As New List(Of PCLinkMSChart.Series_infomation_Time)
        If iSlotisAll = PublicFunction.MeterSlotType.All Then '選全部
            ' Same construction as getSeries_infomation_Linear, producing time series.
            For i As Integer = 0 To comboBox.Items.Count - 2
                Dim sName As String = CType(comboBox.Items(i), System.Data.DataRowView)("name").ToString
                Dim item As New PCLinkMSChart.Series_infomation_Time(sName)
                Dim Color_Line As System.Drawing.Color = Color.Black
                Dim Color_Avg As System.Drawing.Color = Color.Black
                MS_Color(Integer.Parse(CType(comboBox.Items(i), System.Data.DataRowView)("value").ToString), Color_Line, Color_Avg)

                item.Color_Line = Color_Line
                item.Color_Avg = Color_Avg
                item.PSlot = Short.Parse(CType(comboBox.Items(i), System.Data.DataRowView)("value").ToString)

                item.MarkStyle = getMSChart_MarkStyle(item.PSlot)

                list.Add(item)

            Next
        Else
            Dim sName As String = CType(comboBox.SelectedItem, System.Data.DataRowView)("name").ToString
            Dim item As New PCLinkMSChart.Series_infomation_Time(sName)
            Dim Color_Line As System.Drawing.Color = Color.Black
            Dim Color_Avg As System.Drawing.Color = Color.Black
            MS_Color(Integer.Parse(CType(comboBox.SelectedItem, System.Data.DataRowView)("value").ToString), Color_Line, Color_Avg)

            item.Color_Line = Color_Line
            item.Color_Avg = Color_Avg
            item.PSlot = Short.Parse(CType(comboBox.SelectedItem, System.Data.DataRowView)("value").ToString)

            item.MarkStyle = getMSChart_MarkStyle(item.PSlot)

            list.Add(item)
        End If
        Return list
    End Function

    Friend Shared Function getSeries_infomation_Week(iSlotisAll As Integer, comboBox As System.Windows.Forms.ComboBox) As List(Of PCLinkMSChart.Series_infomation_Week)
        Dim list As New List(Of PCLinkMSChart.Series_infomation_Week)
        If iSlotisAll = PublicFunction.MeterSlotType.All Then '選全部
            ' Same construction again, producing week series.
            For i As Integer = 0 To comboBox.Items.Count - 2
                Dim sName As String = CType(comboBox.Items(i), System.Data.DataRowView)("name").ToString
                Dim item As New PCLinkMSChart.Series_infomation_Week(sName)
                Dim Color_Line As System.Drawing.Color = Color.Black
                Dim Color_Avg As System.Drawing.Color = Color.Black
                MS_Color(Integer.Parse(CType(comboBox.Items(i), System.Data.DataRowView)("value").ToString), Color_Line, Color_Avg)

                item.Color_Line = Color_Line
                item.Color_Avg = Color_Avg
                item.PSlot = Short.Parse(CType(comboBox.Items(i), System.Data.DataRowView)("value").ToString)

                item.MarkStyle = getMSChart_MarkStyle(item.PSlot)

                list.Add(item)

            Next
        Else
            Dim sName As String = CType(comboBox.SelectedItem, System.Data.DataRowView)("name").ToString
            Dim item As New PCLinkMSChart.Series_infomation_Week(sName)
            Dim Color_Line As System.Drawing.Color = Color.Black
            Dim Color_Avg As System.Drawing.Color = Color.Black
            MS_Color(Integer.Parse(CType(comboBox.SelectedItem, System.Data.DataRowView)("value").ToString), Color_Line, Color_Avg)

            item.Color_Line = Color_Line
            item.Color_Avg = Color_Avg
            item.PSlot = Short.Parse(CType(comboBox.SelectedItem, System.Data.DataRowView)("value").ToString)

            item.MarkStyle = getMSChart_MarkStyle(item.PSlot)

            list.Add(item)
        End If
        Return list
    End Function

    Private Shared Function getMSChart_MarkStyle(meterSlotType As MeterSlotType) As PCLinkMSChart.MSchart_MarkerStyle
        Dim result As PCLinkMSChart.MSchart_MarkerStyle = PCLinkMSChart.MSchart_MarkerStyle.None
        ' Gen gets squares, AC triangles, PC crosses and Exercise dashes; BedTime, QC, All and any
        ' other code get no marker.
        Select Case meterSlotType
            Case PublicFunction.MeterSlotType.Gen
                result = PCLinkMSChart.MSchart_MarkerStyle.Square
            Case PublicFunction.MeterSlotType.AC
                result = PCLinkMSChart.MSchart_MarkerStyle.Triangle
            Case PublicFunction.MeterSlotType.PC
                result = PCLinkMSChart.MSchart_MarkerStyle.Cross
            Case PublicFunction.MeterSlotType.Exercise
                result = PCLinkMSChart.MSchart_MarkerStyle.Dash
            Case Else
                result = PCLinkMSChart.MSchart_MarkerStyle.None
        End Select
        Return result
    End Function

    Friend Shared Function getSeries_infomation_Linear(sName As String, PSlot As Short) As List(Of PCLinkMSChart.Series_infomation_Linear)
        ' Builds one series from a name and a slot only; colours and marker are left as the series
        ' type's constructor sets them.
        Dim list As New List(Of PCLinkMSChart.Series_infomation_Linear)
        Dim item As New PCLinkMSChart.Series_infomation_Linear(sName)
        item.PSlot = PSlot
        list.Add(item)
        Return list
    End Function

    Friend Shared Function getSeries_infomation_Time(sName As String, PSlot As Short) As List(Of PCLinkMSChart.Series_infomation_Time)
        Dim list As New List(Of PCLinkMSChart.Series_infomation_Time)
        Dim item As New PCLinkMSChart.Series_infomation_Time(sName)
        item.PSlot = PSlot
        list.Add(item)
        Return list
    End Function

    Friend Shared Function getSeries_infomation_Week(sName As String, PSlot As Short) As List(Of PCLinkMSChart.Series_infomation_Week)
        Dim list As New List(Of PCLinkMSChart.Series_infomation_Week)
        Dim item As New PCLinkMSChart.Series_infomation_Week(sName)
        item.PSlot = PSlot
        list.Add(item)
        Return list
    End Function

    Friend Shared Sub Legend_Convert(iCount As Integer, ByRef f_X As Single, ByRef f_Width As Single)
        ' Offsets per SLang. A single entry always gets 0 and 0. With more entries, SLang 4 gets 7
        ' and -10 and SLang 12 gets 20 and -35, while every other value, including 3 and the
        ' listed group, gets 10 and -15.
        Select Case My.Settings.SLang
            Case 3
                Select Case iCount
                    Case 1
                        f_X = 0
                        f_Width = 0
                    Case Else
                        f_X = 10
                        f_Width = -15
                End Select

            Case 4 'Accent
                Select Case iCount
                    Case 1
                        f_X = 0
                        f_Width = 0
                    Case Else
                        f_X = 7
                        f_Width = -10
                End Select


            Case 12 'Accent
                Select Case iCount
                    Case 1
                        f_X = 0
                        f_Width = 0
                    Case Else
                        f_X = 20
                        f_Width = -35
                End Select

            Case 1, 2, 5, 6, 8, 9, 11, 13 To 20
                Select Case iCount
                    Case 1
                        f_X = 0
                        f_Width = 0
                    Case Else
                        f_X = 10
                        f_Width = -15
                End Select

            Case Else
                Select Case iCount
                    Case 1
                        f_X = 0
                        f_Width = 0
                    Case Else
                        f_X = 10
                        f_Width = -15
                End Select
        End Select
    End Sub

End Class
