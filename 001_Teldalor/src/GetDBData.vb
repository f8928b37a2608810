Imports Mono.Data.Sqlite

''' <summary>
''' The data layer over the SQLite file at DBPath. A missing file is created from the embedded
''' script Teldalor.sql. Values go in as parameters; the "where" tails of findData_MResult and the
''' Name/Value literals of EditUserProfile and InsertUserProfile are SQL given by the callers.
''' </summary>
Friend Class GetDBData

    ''' <summary>
    ''' 0 to 6 and 8 equal PublicFunction.DB_MPType; 11 to 13 are the blood pressure profile rows.
    ''' </summary>
    Public Enum MeasureType
        Glucose = 0
        Ketone = 1
        CHOL = 2
        UA = 3
        Lactate = 4
        Hb = 5
        HCT = 6
        BP = 7
        Thermo = 8
        BP_Sys = 11
        BP_Dia = 12
        BP_HR = 13
        HeightUnit = 20
        WeightUnit = 21
        Date_Format = 22
    End Enum

    Public Structure Meter_Measure
        Dim Name As String
        Dim measureType As MeasureType
    End Structure

    ''' <summary>
    ''' The database file. Tests point it at a file of their own.
    ''' </summary>
    Public Shared Property DBPath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Teldalor.db3")

    Private Shared ReadOnly MResultColumns() As String = {"UserNo", "MeterNo", "MDate", "MTime", "PParasType", "PParasSubType", "PValue1", "PValue2", "PValue3",
        "PMeterSlotType", "PAPSlot", "SMPType", "SValue1", "PMeasuredStatus", "SMeasuredStatus", "Note", "SaveDTime"}

    Private Shared Function Open() As SqliteConnection
        Dim isNew As Boolean = Not IO.File.Exists(DBPath)
        Dim conn As New SqliteConnection("Data Source=" & DBPath)
        conn.Open()
        If isNew Then
            Try
                Using s As New IO.StreamReader(Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("Teldalor.Teldalor.sql")), cmd As New SqliteCommand(s.ReadToEnd(), conn)
                    cmd.ExecuteNonQuery()
                End Using
            Catch
                conn.Dispose()
                IO.File.Delete(DBPath)
                Throw
            End Try
        End If
        Return conn
    End Function

    Private Shared Function NewCommand(conn As SqliteConnection, sql As String, args() As Object) As SqliteCommand
        Dim cmd As New SqliteCommand(sql, conn)
        For i As Integer = 0 To args.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, args(i))
        Next
        Return cmd
    End Function

    Private Shared Function Query(sql As String, ParamArray args() As Object) As DataTable
        Dim dt As New DataTable
        Using conn As SqliteConnection = Open(), cmd As SqliteCommand = NewCommand(conn, sql, args), da As New SqliteDataAdapter(cmd)
            da.Fill(dt)
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Returns the number of rows changed, or -1 when the statement fails.
    ''' </summary>
    Private Shared Function Exec(sql As String, ParamArray args() As Object) As Integer
        Try
            Using conn As SqliteConnection = Open(), cmd As SqliteCommand = NewCommand(conn, sql, args)
                Return cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Return -1
        End Try
    End Function

    Public Function getSoftwareSettingALL() As DataTable
        Return Query("select * from SoftwareSetting")
    End Function

    Public Function getLanguageNameALL() As DataTable
        Return Query("select AutoNo, LangResName from Language order by AutoNo")
    End Function

    Public Function getUserProfileALL() As DataTable
        Return Query("select * from UserProfile order by UserNo")
    End Function

    Public Function getUserProfile(UserNo As String) As DataRow
        Dim dt As DataTable = Query("select * from UserProfile where UserNo = @p0", UserNo)
        Return If(dt.Rows.Count > 0, dt.Rows(0), Nothing)
    End Function

    ''' <summary>
    ''' DT holds Name/Value rows; the UserNo row picks the profile and every other row is set as
    ''' Name = Value, the value being a ready SQL literal.
    ''' </summary>
    Public Function EditUserProfile(DT As DataTable) As Boolean
        Dim sets As New List(Of String)
        Dim userNo As Object = Nothing
        For Each r As DataRow In DT.Rows
            If r("Name").ToString = "UserNo" Then userNo = r("Value") Else sets.Add(r("Name").ToString & " = " & r("Value").ToString)
        Next
        If sets.Count = 0 Then Return userNo IsNot Nothing AndAlso getUserProfile(userNo.ToString) IsNot Nothing
        Return Exec("update UserProfile set " & String.Join(", ", sets) & " where UserNo = @p0", userNo) > 0
    End Function

    ''' <summary>
    ''' DT holds Name/Value rows as for EditUserProfile; columns not given take the schema's
    ''' defaults, and UserNo is generated when not given.
    ''' </summary>
    Public Function InsertUserProfile(DT As DataTable) As Boolean
        Dim names As New List(Of String), values As New List(Of String)
        For Each r As DataRow In DT.Rows
            names.Add(r("Name").ToString)
            values.Add(r("Value").ToString)
        Next
        Return Exec("insert into UserProfile (" & String.Join(", ", names) & ") values (" & String.Join(", ", values) & ")") > 0
    End Function

    Public Function getUserCount() As Integer
        Return CInt(Query("select count(*) from UserProfile").Rows(0)(0))
    End Function

    ''' <summary>
    ''' The upper (p True) or lower target of type iNo for the profile with this UserID, as text;
    ''' empty when there is none.
    ''' </summary>
    Public Function getUserProfile_Parameter_Range(UserID As String, iNo As Integer, p As Boolean) As String
        Dim col As String = PublicFunction.getUserProfileLoAndUp(iNo, p)
        If col = String.Empty Then Return String.Empty
        Dim dt As DataTable = Query("select " & col & " from UserProfile where UserID = @p0", UserID)
        Return If(dt.Rows.Count > 0, dt.Rows(0)(0).ToString, String.Empty)
    End Function

    ''' <summary>
    ''' The UserProfile column that keeps the unit of a measure type; empty for a type without one.
    ''' </summary>
    Public Function getUnitDBName(type As Integer) As String
        Select Case type
            Case MeasureType.Glucose : Return "GlucoseUnit"
            Case MeasureType.Ketone : Return "KetoneUnit"
            Case MeasureType.CHOL : Return "CHOLUnit"
            Case MeasureType.UA : Return "UAUnit"
            Case MeasureType.Lactate : Return "LactateUnit"
            Case MeasureType.Hb : Return "HbUnit"
            Case MeasureType.HCT : Return "HCTUnit"
            Case MeasureType.BP, MeasureType.BP_Sys, MeasureType.BP_Dia : Return "BPUnit"
            Case MeasureType.Thermo : Return "IrtUnit"
            Case MeasureType.HeightUnit : Return "HeightUnit"
            Case MeasureType.WeightUnit : Return "WeightUnit"
            Case MeasureType.Date_Format : Return "Date_Format"
        End Select
        Return String.Empty
    End Function

    Public Function getSoftwareSupportUnit(type As MeasureType) As DataTable
        Return Query("select Display, Value from SupportUnit where MeasureType = @p0 order by rowid", CInt(type))
    End Function

    Public Function getMeterInfo() As DataTable
        Return Query("select * from Meter order by AutoNo")
    End Function

    Public Function getMeterInfo_UnitShow(MeterID As String) As DataTable
        Return Query("select Display, Value from MeterUnitShow where MeterID = @p0 order by rowid", MeterID)
    End Function

    Public Function getMeterInfoByMeterID(MeterID As String) As DataTable
        Return Query("select * from Meter where MeterID = @p0", MeterID)
    End Function

    ''' <summary>
    ''' True when this user already has the reading from this meter: same date, time, type and
    ''' values.
    ''' </summary>
    Public Function ifDataExist(row As DataRow, UserNo As String, MeterNo As String) As Boolean
        Return CInt(Query("select count(*) from MeasureResult where UserNo = @p0 and MeterNo = @p1 and MDate = @p2 and MTime = @p3 and PParasType = @p4" &
                     " and PParasSubType = @p5 and PValue1 = @p6 and PValue2 = @p7 and PValue3 = @p8", UserNo, MeterNo, row("MDate"), row("MTime"),
                     row("PParasType"), row("PParasSubType"), row("PValue1"), row("PValue2"), row("PValue3")).Rows(0)(0)) > 0
    End Function

    ''' <summary>
    ''' Inserts the row's MeasureResult columns; empty cells take the schema's defaults and AutoNo
    ''' is generated.
    ''' </summary>
    Public Function Insert2DB(row As DataRow) As Boolean
        Dim cols() As String = MResultColumns.Where(Function(c) row.Table.Columns.Contains(c) AndAlso Not IsDBNull(row(c))).ToArray()
        Dim marks() As String = Enumerable.Range(0, cols.Length).Select(Function(i) "@p" & i).ToArray()
        Return Exec("insert into MeasureResult (" & String.Join(", ", cols) & ") values (" & String.Join(", ", marks) & ")",
                    cols.Select(Function(c) row(c)).ToArray()) > 0
    End Function

    ''' <summary>
    ''' scmd is the caller's " where ... Order by ..." tail.
    ''' </summary>
    Public Function findData_MResult(scmd As String) As DataTable
        Return Query("select * from MeasureResult" & scmd)
    End Function

    Public Function UpdateMResult(AutoNo As String, Note As String) As Boolean
        Return Exec("update MeasureResult set Note = @p0 where AutoNo = @p1", Note, AutoNo) > 0
    End Function

    Public Sub delMResultbyUserNo(UserNo As String)
        Exec("delete from MeasureResult where UserNo = @p0", UserNo)
    End Sub

    Public Sub delUserProfile(UserNo As String)
        Exec("delete from UserProfile where UserNo = @p0", UserNo)
    End Sub

End Class
