' Links a meter to the program over a HID cable link or a serial port, picks a driver object from
' a four-character meter ID, and then runs one operation: a probe, clearing records, setting the
' clock, or downloading records into a DataTable. Each operation first calls ConnectMeter, which
' leaves the chosen driver in myMeter and the link in myConn or myRSConn; the operation then uses
' them and ends with disConnect. Serial links are found in two phases: connectRS232 finds a port
' and baud rate that answer, then ConnectByRS232 opens the driver on that port. The cached baud
' rate and both link objects are Shared, so they carry over between instances and calls.
' Downloaded records become one row each in a fixed set of text columns, and some same-minute
' pairs of records are merged or counted specially.
Imports TeldaLor.PcLink
Imports TeldaLor.PcLink.Meter
Imports TeldaLor.PcLink.Meter.Record
Imports TeldaLor.PcLink.Connection


''' <summary>
''' The fields below are set by the connect path and read by the later operations. ClearRecord
''' relies on an earlier call having set MeterID and iComPort.
''' </summary>
Class PCLinkLib_Connect

    ''' <summary>
    ''' USB vendor and product IDs for SiliconLabHIDConnection. The _ST pair below is used only for
    ''' ST_HIDConnection.
    ''' </summary>
    Private Const MeterVID As UInt16 = 4292
    Private Const MeterPID As UInt16 = 60032
    Private Const MeterVID_ST As UInt16 = 9562
    Private Const MeterPID_ST As UInt16 = 20479
    ''' <summary>
    ''' Holds characters 2 to 5 of the ID passed to ConnectMeter, so "AB4243XY" gives "4243". If a
    ''' later ID is shorter than 6 characters, the previous value stays.
    ''' </summary>
    Dim MeterID As String
    ''' <summary>
    ''' Set to the caller's port, then replaced by the port the serial path settles on. After a HID
    ''' success it keeps the caller's value of 0 or less, so later calls again try HID or an auto
    ''' search.
    ''' </summary>
    Dim iComPort As Integer
    ''' <summary>
    ''' Shared across instances. disConnect closes this HID link; it does not touch myRSConn.
    ''' </summary>
    Private Shared myConn As SiliconLabHIDConnection
    ''' <summary>
    ''' Shared serial link. connectRS232 sets it to Nothing after probing, and ConnectByRS232 then
    ''' replaces it with the link the driver really uses.
    ''' </summary>
    Private Shared myRSConn As RS232Connection
    Dim myMeter As AbstractMeter
    ''' <summary>
    ''' Because this is Shared, a baud rate found by one instance is reused by the next one. It
    ''' stays cached until a connect at that rate fails.
    ''' </summary>
    Private Shared connectBaudRateType As BaudRateType

    ''' <summary>
    ''' True means the HID path may be tried and the cable port list is searched. False means only
    ''' the Bluetooth port list is searched. Only Connect2Meter changes it, so later operations
    ''' reuse the last value.
    ''' </summary>
    Dim bIsCable As Boolean = True
    ''' <summary>
    ''' Retry count passed to the serial-path driver constructors. The HID path uses its own literal
    ''' counts.
    ''' </summary>
    Dim iretry As Integer = 3

    ''' <summary>
    ''' Probe only: it reports whether the meter answers and always disconnects afterwards. On the
    ''' serial path Successful_Port receives the port that answered; after a HID success it is left
    ''' as the caller passed it.
    ''' </summary>
    Friend Function Connect2Meter(ByVal ComPort As Integer, ByVal Meter_ID As String, ByVal IsCable As Boolean, ByRef Successful_Port As Integer) As Boolean
        bIsCable = IsCable
        ' Besides the result, this updates MeterID and iComPort, which ClearRecord and the other
        ' operations use later.
        Dim b As Boolean = ConnectMeter(ComPort, Meter_ID, Successful_Port)

        Me.disConnect()
        Return b
    End Function

    ''' <summary>
    ''' Shared entry point for every operation. It tries HID first only when the cable mode is on
    ''' and no port is fixed. Otherwise, or when HID fails, it falls back to the serial path.
    ''' </summary>
    Private Function ConnectMeter(ByVal ComPort As Integer, ByVal Meter_ID As String, ByRef Successful_Port As Integer) As Boolean
        iComPort = ComPort
        ' Substring(2, 4) needs at least 6 characters. A shorter ID is ignored and the old MeterID
        ' stays.
        If Meter_ID.Length >= 6 Then
            MeterID = Meter_ID.Substring(2, 4)
        End If

        ' A positive port skips HID even in cable mode, so a fixed COM port always goes straight
        ' to serial.
        If bIsCable AndAlso ComPort <= 0 Then
            If ConnectByHID() Then
                Return True
            End If
        End If
        ' When HID fails, iComPort is still 0 or less here, so the serial path does an auto
        ' search.
        Dim bIsRS232 As Boolean = ConnectByRS232(iComPort, Successful_Port)
        ' If the search finds nothing, Successful_Port keeps the caller's initial value, which is
        ' 0 in the internal callers. A later call therefore searches again.
        iComPort = Successful_Port
        Return bIsRS232

    End Function

    ''' <summary>
    ''' Phase one finds a port where connectRS232 gets an answer; that probe closes its link. Phase
    ''' two builds the driver named by MeterID on that port and connects it. Most drivers other than
    ''' Td3018_527, Td4222 and Td4243 are then checked against the meter's project number.
    ''' </summary>
    Private Function ConnectByRS232(ByVal ComPort As Integer, ByRef Successful_Port As Integer) As Boolean
        connectByRS232 = False

        ' After an auto search this is overwritten by each tried port, so on success it names the
        ' port that answered, and phase two uses it.
        Dim portName As String = "COM" & ComPort

        If ComPort <= 0 Then
            '*-------------Auto search the correct serial port

            Dim portList As New List(Of String)

            If bIsCable Then
                ' Both lists come from PublicFunction as port names. Only the digits in each name
                ' are used below.
                portList = PublicFunction.getTeldalor_COM_Port_List()
            Else
                portList = PublicFunction.getBluetooth_COM_Port_List()
            End If

            Dim iPort As Integer = 0
            Dim portNumbers As New List(Of Short)
            Dim strNo As String


            For Each element As String In portList
                ' Strips every non-digit, so "COM12" becomes "12". A name with no digits gives "",
                ' TryParse fails and sets iPort to 0, and the name is skipped.
                strNo = System.Text.RegularExpressions.Regex.Replace(element, "[^0-9]", "")
                Int32.TryParse(strNo, iPort)
                If iPort > 0 Then
                    portNumbers.Add(CShort(iPort))
                End If
            Next
            ' Numeric sort, so COM3 is tried before COM12, and the lowest port that answers wins.
            portNumbers.Sort()


            If bIsCable Then

                ' Cable mode takes the first answering port with no time limit.
                For i As Integer = 0 To portNumbers.Count - 1

                    portName = "COM" & portNumbers(i)

                    If connectRS232(portName, MeterID) Then
                        Successful_Port = portNumbers(i)
                        connectByRS232 = True
                        Exit For
                    End If

                Next
            Else
                ' Bluetooth mode times each probe. A port that answers only after 60 seconds or
                ' more is not accepted, and the search moves on to the next port.
                Dim sw As New Stopwatch
                For i As Integer = 0 To portNumbers.Count - 1
                    portName = "COM" & portNumbers(i)
                    sw.Reset()
                    sw.Start()
                    If connectRS232(portName, MeterID) Then
                        sw.Stop()
                        If sw.ElapsedMilliseconds < 60000 Then
                            Successful_Port = portNumbers(i)
                            connectByRS232 = True
                            Exit For
                        End If
                    End If
                Next


            End If

        Else
            ' A fixed port is probed alone and reported as the port used even when the probe
            ' fails.
            Successful_Port = ComPort
            connectByRS232 = connectRS232(portName, MeterID)
        End If

        ' Phase two runs only after a probe succeeded, so connectBaudRateType now holds the rate
        ' that answered.
        If connectByRS232 = True Then

            Try
                ' Each case builds a new link and driver. Cases with a fallback try a second rate
                ' or driver when the first attempt returns False or throws.
                Select Case MeterID

                    Case "4243"
                        ' Uses the baud rate cached by connectRS232, not a fixed rate.
                        myRSConn = New RS232Connection(portName, connectBaudRateType)
                        myMeter = New Td4243(myRSConn, 7, 50, 500, iretry)
                        connectByRS232 = myMeter.Connect()
                    Case "4231"
                        ' Set only when automatic detection at 9600 succeeds. It decides whether
                        ' the 19200 detection below is skipped.
                        Dim bIsv1 As Boolean = False
                        myRSConn = ConnectionManager.CreateRS232Connection(portName, BaudRateType.BaudRate9600)
                        Try
                            myMeter = MeterManager.GetConnectedMeter(myRSConn)
                            bIsv1 = True
                        Catch

                            connectByRS232 = False
                            myRSConn.DisconnectMeter()
                        End Try
                        If bIsv1 Then
                            Try
                                ' A fixed command is sent only to check that the link responds.
                                ' The reply is not examined; success means SendAndReceive did not
                                ' throw.
                                Dim cmd() As Byte = {81, 36, 0, 0, 0, 0, 163}
                                myRSConn.SendAndReceive(cmd, 8)
                                connectByRS232 = True
                            Catch
                                connectByRS232 = False
                                myRSConn.DisconnectMeter()
                            End Try
                        End If
                        ' Runs only when detection at 9600 threw. It retries detection at 19200.
                        If Not connectByRS232 AndAlso Not bIsv1 Then
                            myRSConn = ConnectionManager.CreateRS232Connection(portName, BaudRateType.BaudRate19200)
                            Try
                                myMeter = MeterManager.GetConnectedMeter(myRSConn)
                                connectByRS232 = True
                            Catch
                                connectByRS232 = False
                                myRSConn.DisconnectMeter()
                            End Try
                        End If
                        ' Last attempt for this ID: a Td4243 driver at 9600. Its Connect result
                        ' decides the outcome.
                        If Not connectByRS232 Then
                            myRSConn = New RS232Connection(portName, BaudRateType.BaudRate9600)
                            Try
                                myMeter = New Td4243(myRSConn, 7, 50, 500, iretry)
                                connectByRS232 = myMeter.Connect()
                            Catch
                                connectByRS232 = False
                                myRSConn.DisconnectMeter()
                            End Try
                        End If
                    Case "4223" ' TD-4223
                        myRSConn = New RS232Connection(portName, BaudRateType.BaudRate9600)
                        myMeter = New Td4243(myRSConn, 7, 50, 500, iretry)
                        connectByRS232 = myMeter.Connect()
                    ' Tries GenBgmMeter at 19200 first. If that fails, it tries Td4222 at 9600.
                    Case "4225"
                        myRSConn = New RS232Connection(portName, BaudRateType.BaudRate19200)
                        Try
                            myMeter = New GenBgmMeter(myRSConn)
                            connectByRS232 = myMeter.Connect()
                        Catch
                            myMeter.Disconnect()
                            connectByRS232 = False
                        End Try
                        If Not connectByRS232 Then
                            myRSConn = New RS232Connection(portName, BaudRateType.BaudRate9600)
                            myMeter = New Td4222(myRSConn, 1, 50, 1000, iretry)
                            Try
                                connectByRS232 = myMeter.Connect()
                                ' Here success means only that Connect did not throw, because its
                                ' return value is overwritten with True.
                                connectByRS232 = True
                            Catch
                                connectByRS232 = False
                                myRSConn.DisconnectMeter()
                            End Try
                        End If
                    Case "4227"
                        myRSConn = New RS232Connection(portName, BaudRateType.BaudRate9600)
                        myMeter = New Td4227(myRSConn, 7, 50, 500, iretry)
                        connectByRS232 = myMeter.Connect()
                    ' These three IDs share one driver and one set of settings.
                    Case "4222", "4209", "4207"
                        myRSConn = New RS232Connection(portName, BaudRateType.BaudRate9600)
                        myMeter = New Td4222(myRSConn, 1, 50, 1000, iretry)
                        connectByRS232 = myMeter.Connect()
                    Case "4238", "4253", "4255"
                        myRSConn = New RS232Connection(portName, BaudRateType.BaudRate19200)
                        myMeter = New GenBgmMeter(myRSConn, 1, 50, 500, iretry)
                        connectByRS232 = myMeter.Connect()

                    ' Opens a ST_HIDConnection even on the serial path, so portName is not used
                    ' for this ID.
                    Case "4261"
                        Dim st_hidConn As ST_HIDConnection
                        st_hidConn = New ST_HIDConnection(MeterVID_ST, MeterPID_ST)
                        myMeter = New GenBgmMeter(st_hidConn, 1, 50, 500, iretry)
                        connectByRS232 = myMeter.Connect()
                    ' Same driver tried at 19200, then at 9600.
                    Case "3213", "3215"
                        myRSConn = New RS232Connection(portName, BaudRateType.BaudRate19200)
                        Try
                            myMeter = New Td3213(myRSConn, 7, 50, 500, iretry)
                            connectByRS232 = myMeter.Connect()
                        Catch
                            connectByRS232 = False
                            myRSConn.DisconnectMeter()
                        End Try
                        If Not connectByRS232 Then
                            myRSConn = New RS232Connection(portName, BaudRateType.BaudRate9600)
                            Try
                                myMeter = New Td3213(myRSConn, 7, 50, 500, iretry)
                                connectByRS232 = myMeter.Connect()
                            Catch
                                connectByRS232 = False
                                myRSConn.DisconnectMeter()
                            End Try
                        End If
                    Case "3128"
                        myRSConn = New RS232Connection(portName, BaudRateType.BaudRate19200)
                        myMeter = New GenBpmMeter(myRSConn)
                        connectByRS232 = myMeter.Connect()
                    ' Tries GenBpmMeter at 19200, then Td3018_527 at 9600. For the second driver,
                    ' a GetMemoryData(0, 0) call that throws counts as failure.
                    Case "3022", "3018", "3026"
                        myRSConn = ConnectionManager.CreateRS232Connection(portName, BaudRateType.BaudRate19200)
                        Try
                            myMeter = New GenBpmMeter(myRSConn)
                            connectByRS232 = myMeter.Connect()
                        Catch
                            myMeter.Disconnect()
                            connectByRS232 = False
                        End Try
                        If Not connectByRS232 Then
                            myRSConn = New RS232Connection(portName, BaudRateType.BaudRate9600)
                            myMeter = New Td3018_527(myRSConn, 10, 50, 500, iretry)
                            Try
                                connectByRS232 = myMeter.Connect()
                                myMeter.GetMemoryData(0, 0)
                            Catch
                                connectByRS232 = False
                                myRSConn.DisconnectMeter()
                            End Try
                        End If
                    Case Else

                        ' Unknown IDs let MeterManager detect the driver at the cached rate. An
                        ' exception from GetConnectedMeter reaches the outer Catch and returns
                        ' False.
                        myRSConn = ConnectionManager.CreateRS232Connection(portName, connectBaudRateType)
                        If Not myRSConn Is Nothing Then
                            myMeter = MeterManager.GetConnectedMeter(myRSConn)
                            connectByRS232 = True
                        End If

                End Select


                ' Project-number check for drivers other than these three. A ProjectNo of 6 or
                ' more characters yields characters 2 to 5, so "AB3128" gives "3128"; a shorter
                ' one yields its first 4. A ProjectNo under 4 characters throws and ends as False.
                If Not TypeOf myMeter Is Td3018_527 AndAlso Not TypeOf myMeter Is Td4222 AndAlso Not TypeOf myMeter Is Td4243 Then
                    If connectByRS232 = True Then
                        Dim info As MeterInfo = myMeter.GetMeterInfo()
                        Dim sProjectNumber = ""
                        If info.ProjectNo.Length >= 6 Then
                            sProjectNumber = info.ProjectNo.Substring(2, 4)
                        Else
                            sProjectNumber = info.ProjectNo.Substring(0, 4)
                        End If

                        ' Both values go to the console before the case-insensitive comparison.
                        Console.WriteLine(sProjectNumber.ToLower)
                        Console.WriteLine(MeterID.ToLower)
                        If sProjectNumber.ToLower = MeterID.ToLower Then

                            connectByRS232 = True
                        Else
                            connectByRS232 = False
                            ' A meter of a different model is disconnected and reported as not
                            ' connected.
                            disConnect()
                        End If
                    End If
                End If


            Catch
                ' Any exception from building or connecting a driver ends as False. No disconnect
                ' is done here.
                connectByRS232 = False
            End Try


        End If
    End Function

    ''' <summary>
    ''' Probe only. It reports whether a raw link at some baud rate answers and always closes and
    ''' clears myRSConn on the way out, so the caller must open its own link. Its side effect is the
    ''' Shared baud-rate cache.
    ''' </summary>
    Private Function connectRS232(ByVal portName As String, ByVal sMeterID As String) As Boolean
        connectRS232 = False

        Try
            ' connectBaudRateType is Shared and caches the last rate that worked; BaudNone
            ' means unknown. "3261" tries only index 2 (115200). Every other ID tries index
            ' 0 then index 1 (19200, then 9600).
            If connectBaudRateType = BaudRateType.BaudNone Then
                Dim targetBaudRate As BaudRateType = BaudRateType.BaudNone
                Dim startIndex As Integer = 0, endIndex As Integer = 0

                ' A Nothing ID throws here, and the Catch reports False.
                Select Case sMeterID.ToUpper
                    Case "3261" '--4chip power on
                        startIndex = 2
                        endIndex = 2
                    Case Else '--3chips power on
                        startIndex = 0
                        endIndex = 1
                End Select

                For i As Integer = startIndex To endIndex
                    If i = 0 Then
                        targetBaudRate = BaudRateType.BaudRate19200
                    ElseIf i = 1 Then
                        targetBaudRate = BaudRateType.BaudRate9600
                    ElseIf i = 2 Then
                        targetBaudRate = BaudRateType.BaudRate115200
                    ElseIf i = 3 Then
                        targetBaudRate = BaudRateType.BaudRate38400
                    ElseIf i = 4 Then
                        targetBaudRate = BaudRateType.BaudRate57600
                    ElseIf i = 5 Then
                        targetBaudRate = BaudRateType.BaudNone
                    End If
                    myRSConn = ConnectionManager.CreateRS232Connection(portName, targetBaudRate)
                    ' If ConnectionManager returns no link, the next rate in the range is tried.
                    If myRSConn Is Nothing Then
                        connectRS232 = False
                    Else
                        connectRS232 = myRSConn.ConnectMeter()
                        If connectRS232 Then
                            ' Caches the rate that answered for later calls and for phase two of
                            ' ConnectByRS232.
                            connectBaudRateType = targetBaudRate
                            Exit For
                        End If
                    End If
                Next
            Else
                ' A cached rate is tried once with no fallback. On failure the cache is reset, so
                ' the next call searches again. For example, if 19200 is cached and the meter now
                ' uses 9600, one call fails and the next one finds 9600.
                myRSConn = ConnectionManager.CreateRS232Connection(portName, connectBaudRateType)
                If myRSConn Is Nothing Then
                    connectRS232 = False
                Else
                    connectRS232 = myRSConn.ConnectMeter()
                    If Not connectRS232 Then
                        connectBaudRateType = BaudRateType.BaudNone
                    End If
                End If
            End If
        Catch ex As Exception
            connectRS232 = False
            If myRSConn IsNot Nothing Then myRSConn.DisconnectMeter()
            myRSConn = Nothing
        End Try

        ' Runs on both the success and the failure path, so the probe never leaves a link open.
        If myRSConn IsNot Nothing Then myRSConn.DisconnectMeter()
        myRSConn = Nothing
    End Function

    ''' <summary>
    ''' Same driver choice per ID as the serial phase two, but over the SiliconLab HID link. There
    ''' is no port search or probe first, and the retry counts are literal. Unlike the serial path,
    ''' any exception here also calls disConnect.
    ''' </summary>
    Private Function ConnectByHID() As Boolean
        ConnectByHID = False
        Try
            Select Case MeterID
                Case "4243"
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.BaudRate9600)
                    myMeter = New Td4243(myConn, 7, 50, 500, 3)
                    ConnectByHID = myMeter.Connect()
                Case "4231"
                    Dim bIsv1 As Boolean = False
                    ' Detection at 9600 sets bIsv1. A fixed command then checks the link, and
                    ' 19200 detection and a Td4243 fallback follow, as on the serial path.
                    myConn = ConnectionManager.CreateSiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.BaudRate9600)
                    Try
                        myMeter = MeterManager.GetConnectedMeter(myConn)
                        bIsv1 = True
                    Catch
                        ConnectByHID = False
                        myConn.DisconnectMeter()
                    End Try
                    If bIsv1 Then
                        Try
                            Dim cmd() As Byte = {81, 36, 0, 0, 0, 0, 163}
                            myConn.SendAndReceive(cmd, 8)
                            ConnectByHID = True
                        Catch
                            ConnectByHID = False
                            myConn.DisconnectMeter()
                        End Try
                    End If
                    If Not ConnectByHID AndAlso Not bIsv1 Then
                        myConn = ConnectionManager.CreateSiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.BaudRate19200)
                        Try
                            myMeter = MeterManager.GetConnectedMeter(myConn)
                            ConnectByHID = True
                        Catch
                            ConnectByHID = False
                            myConn.DisconnectMeter()
                        End Try
                    End If
                    If Not ConnectByHID Then
                        myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.BaudRate9600)
                        Try
                            myMeter = New Td4243(myConn, 7, 50, 500, 3)
                            ConnectByHID = myMeter.Connect()
                        Catch
                            ConnectByHID = False
                            myConn.DisconnectMeter()
                        End Try
                    End If

                Case "4223" ' TD-4223
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.BaudRate9600)
                    myMeter = New Td4243(myConn, 7, 50, 500, 3)
                    ConnectByHID = myMeter.Connect()
                ' GenBgmMeter at 19200, then Td4222 at 9600. In the fallback, success means only
                ' that Connect did not throw.
                Case "4225"
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.BaudRate19200)
                    Try
                        myMeter = New GenBgmMeter(myConn)
                        ConnectByHID = myMeter.Connect()
                    Catch
                        myMeter.Disconnect()
                        ConnectByHID = False
                    End Try
                    If Not ConnectByHID Then
                        myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.BaudRate9600)
                        myMeter = New Td4222(myConn, 1, 50, 1000, 1)
                        Try
                            ConnectByHID = myMeter.Connect()
                            ConnectByHID = True
                        Catch
                            ConnectByHID = False
                            myConn.DisconnectMeter()
                        End Try
                    End If
                Case "4227"
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.BaudRate9600)
                    myMeter = New Td4227(myConn, 7, 50, 500, 3)
                    ConnectByHID = myMeter.Connect()
                Case "4222", "4209", "4207"
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.BaudRate9600)
                    myMeter = New Td4222(myConn, 1, 50, 1000, 1)
                    ConnectByHID = myMeter.Connect()
                Case "4238", "4253", "4255"
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.BaudRate19200)
                    ' GenBgmMeter here gets a retry count of 2, while the other HID drivers use 1
                    ' or 3.
                    myMeter = New GenBgmMeter(myConn, 1, 50, 500, 2)
                    ConnectByHID = myMeter.Connect()
                ' Uses the ST vendor and product pair rather than the SiliconLab one.
                Case "4261"
                    Dim st_hidConn As ST_HIDConnection
                    st_hidConn = New ST_HIDConnection(MeterVID_ST, MeterPID_ST)
                    myMeter = New GenBgmMeter(st_hidConn, 1, 50, 500, 3)
                    ConnectByHID = myMeter.Connect()

                Case "3213", "3215"
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.BaudRate19200)
                    Try
                        myMeter = New Td3213(myConn, 7, 50, 500, 3)
                        ConnectByHID = myMeter.Connect()
                    Catch
                        ConnectByHID = False
                        myConn.DisconnectMeter()
                    End Try
                    If Not ConnectByHID Then
                        myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.BaudRate9600)
                        Try
                            myMeter = New Td3213(myConn, 7, 50, 500, 3)
                            ConnectByHID = myMeter.Connect()
                        Catch
                            ConnectByHID = False
                            myConn.DisconnectMeter()
                        End Try
                    End If

                Case "3128"
                    myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.BaudRate19200)
                    myMeter = New GenBpmMeter(myConn)
                    ConnectByHID = myMeter.Connect()
                ' GenBpmMeter at 19200, then Td3018_527 at 9600. In the fallback, success means
                ' Connect and a GetMemoryData(0, 0) probe both returned without throwing, whatever
                ' Connect returned.
                Case "3022", "3018", "3026"
                    myConn = ConnectionManager.CreateSiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.BaudRate19200)
                    Try
                        myMeter = New GenBpmMeter(myConn)
                        ConnectByHID = myMeter.Connect()
                    Catch
                        myMeter.Disconnect()
                        ConnectByHID = False
                    End Try
                    If Not ConnectByHID Then
                        myConn = New SiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.BaudRate9600)
                        myMeter = New Td3018_527(myConn, 10, 50, 500, 1)
                        Try
                            ConnectByHID = myMeter.Connect()
                            myMeter.GetMemoryData(0, 0)
                            ConnectByHID = True
                        Catch
                            ConnectByHID = False
                            myConn.DisconnectMeter()
                        End Try
                    End If

                Case Else

                    ' Unknown IDs let MeterManager detect the driver over HID at 19200. An
                    ' exception goes to the Catch, which disconnects.
                    myConn = ConnectionManager.CreateSiliconLabHIDConnection(MeterVID, MeterPID, BaudRateType.BaudRate19200)
                    If Not myConn Is Nothing Then
                        myMeter = MeterManager.GetConnectedMeter(myConn)
                        ConnectByHID = True
                    End If


            End Select


            ' Same project-number check as the serial path: characters 2 to 5 of a long ProjectNo,
            ' or the first 4 of a short one, compared case-insensitively with MeterID.
            If Not TypeOf myMeter Is Td3018_527 AndAlso Not TypeOf myMeter Is Td4222 AndAlso Not TypeOf myMeter Is Td4243 Then
                If ConnectByHID = True Then
                    Dim info As MeterInfo = myMeter.GetMeterInfo()
                    Dim sProjectNumber = ""
                    If info.ProjectNo.Length >= 6 Then
                        sProjectNumber = info.ProjectNo.Substring(2, 4)
                    Else
                        sProjectNumber = info.ProjectNo.Substring(0, 4)
                    End If

                    Console.WriteLine(sProjectNumber.ToLower)
                    Console.WriteLine(MeterID.ToLower)
                    If sProjectNumber.ToLower = MeterID.ToLower Then

                        ConnectByHID = True
                    Else
                        ConnectByHID = False
                        disConnect()
                    End If
                End If
            End If
        Catch
            ' Any exception, including a ProjectNo under 4 characters, disconnects and reports
            ' False.
            ConnectByHID = False
            disConnect()
        End Try
    End Function

    ''' <summary>
    ''' Public way for callers outside the class to close the current driver and HID link.
    ''' </summary>
    Public Sub DisConnect2Meter()
        disConnect()
    End Sub

    ''' <summary>
    ''' Closes the driver first, then the HID link. Errors are swallowed so it can be called
    ''' repeatedly and from Catch blocks. Neither field is set to Nothing, and myRSConn is not
    ''' closed here.
    ''' </summary>
    Private Sub disConnect()
        Try
            If myMeter IsNot Nothing Then
                myMeter.Disconnect()
            End If
            If myConn IsNot Nothing Then
                myConn.DisconnectMeter()
            End If

        Catch

        End Try


    End Sub

    ''' <summary>
    ''' Reconnects using the port and MeterID stored by an earlier call, clears records, then
    ''' disconnects. Multi-user mode always clears user 1; otherwise user 0 is passed.
    ''' </summary>
    Friend Function ClearRecord(ByVal bMultiUser As Boolean) As Boolean
        Dim bDelete As Boolean = False
        Dim Successful_Port As Integer = 0
        If ConnectMeter(iComPort, MeterID, Successful_Port) = False Then
            disConnect()
            Return False
        End If

        If bMultiUser Then
            ' The user number is saved to application settings, so it stays 1 for later runs.
            My.Settings.Default.SUserNo = 1
            My.Settings.Default.Save()
            bDelete = clearMemory(Convert.ToByte(My.Settings.Default.SUserNo))
            disConnect()

        Else
            bDelete = clearMemory(0)
            disConnect()

        End If

        Return bDelete
    End Function

    ''' <summary>
    ''' UserNo is converted to MeterUserNo by implicit enum conversion. A meter reporting ProjectNo
    ''' "3261" with SubModel "E" has both User1 and User2 cleared, whatever UserNo was. Any
    ''' exception disconnects and returns False.
    ''' </summary>
    Private Function clearMemory(ByVal UserNo As Byte) As Boolean
        Try
            Dim meterUser As MeterUserNo
            meterUser = UserNo
            Dim info As MeterInfo = myMeter.GetMeterInfo()
            If info.ProjectNo = "3261" AndAlso info.SubModel.ToUpper = "E" Then
                myMeter.ClearAllRecords(MeterUserNo.User1)
                myMeter.ClearAllRecords(MeterUserNo.User2)
            Else
                myMeter.ClearAllRecords(meterUser)
            End If

            Return True
        Catch
            disConnect()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Connects with the given ID, which also replaces MeterID. It writes the clock, reads it back,
    ''' and reports success only if year through minute match, so seconds are ignored. For example,
    ''' writing 10:15:59 and reading 10:15:02 succeeds, but reading 10:16:00 fails.
    ''' </summary>
    Friend Function setTime(ByVal dateTime As System.DateTime, ByVal sMeterID As String) As Boolean
        Dim bSetTime As Boolean = False
        Dim Successful_Port As Integer = 0

        bSetTime = ConnectMeter(iComPort, sMeterID, Successful_Port)
        If bSetTime Then
            Try
                myMeter.SetDateTime(dateTime)
                Dim MeterTime As DateTime
                MeterTime = myMeter.GetDateTime()
                If dateTime.Year = MeterTime.Year AndAlso _
                    dateTime.Month = MeterTime.Month AndAlso _
                    dateTime.Day = MeterTime.Day AndAlso _
                    dateTime.Hour = MeterTime.Hour AndAlso _
                    dateTime.Minute = MeterTime.Minute Then
                    bSetTime = True
                Else
                    bSetTime = False
                End If
            Catch
                bSetTime = False
            End Try
        End If
        disConnect()
        Return bSetTime
    End Function

    ''' <summary>
    ''' Connects, then fills DT from getLastNRecord. Nothing from it, which covers no data and read
    ''' errors, gives False. A connection failure shows a message instead. It disconnects in every
    ''' case.
    ''' </summary>
    Friend Function DownLoad(ByVal UserNo As Byte, ByVal DataNum As Integer, ByRef DT As DataTable, ByVal MeterID As String) As Boolean
        Dim bDownLoad As Boolean = False
        Dim Successful_Port As Integer = 0
        bDownLoad = ConnectMeter(iComPort, MeterID, Successful_Port)
        If bDownLoad Then
            DT = getLastNRecord(DataNum, UserNo)
            If DT Is Nothing Then
                bDownLoad = False
            End If
        Else
            MessageBox.Show(MainForm.rm.GetString("Msg_ComError"), MainForm.APP_Title)
        End If

        disConnect()
        Return bDownLoad
    End Function

    ''' <summary>
    ''' formate data 
    ''' </summary>
    ''' <param name="N"></param>
    ''' <param name="userNo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getLastNRecord(ByVal N As Short, ByVal userNo As Short) As DataTable
        ' Once False, it stays False, and the next record is reported as unreadable and ends the
        ' loop.
        Dim bSuccess As Boolean = True
        ' Progress window created per call and closed before returning.
        Dim DownLoadForm As New DownLoadState


        Dim MDate As DateTime
        ' The Short is converted to the MeterUserNo enum and passed to the single-user reads.
        Dim meterUser As MeterUserNo = userNo
        Dim bis3261E As Boolean = False

        '
        ' formate DataTable
        '
        Dim dt As New DataTable
        ' Columns added by name only are String columns, so numbers stored below become text. That
        ' is why later checks compare against "3" and "6".
        dt.Columns.Add("UserNo")
        dt.Columns.Add("MDate")
        dt.Columns.Add("MTime")
        dt.Columns.Add("PParasType")
        dt.Columns.Add("PParasSubType")
        dt.Columns.Add("PValue1")
        dt.Columns.Add("PValue2")
        dt.Columns.Add("PValue3")
        dt.Columns.Add("PMeterSlotType")
        dt.Columns.Add("PAPSlot")
        dt.Columns.Add("SMPType")
        dt.Columns.Add("SValue1")
        dt.Columns.Add("Note")
        dt.Columns.Add("MeterNo")
        dt.Columns.Add("SaveDTime")
        dt.Columns.Add("PMeasuredStatus")
        dt.Columns.Add("SMeasuredStatus")
        Dim dr As DataRow

        Try

            '
            ' get meter infomation 
            '
            Dim info As MeterInfo
            ' These three drivers skip GetMeterInfo. The placeholder info has ProjectNo "0000",
            ' which always sends them to the single-user branch.
            If Not TypeOf myMeter Is Td3018_527 AndAlso Not TypeOf myMeter Is Td4222 AndAlso Not TypeOf myMeter Is Td4243 Then
                info = myMeter.GetMeterInfo()
            Else
                info = New MeterInfo("0000", "X", 1)
            End If
            '
            ' get meter record amount(if it`s 3261E, for user1 and user2)
            '
            Dim n1, n2, n3 As Integer


            n1 = 0 : n2 = 0 : n3 = 0

            ' A 3261 with SubModel "E" stores two users, and both are downloaded into one table.
            If info.ProjectNo = "3261" AndAlso info.SubModel.ToUpper = "E" Then
                bis3261E = True
                n1 = myMeter.GetRecordAmount(MeterUserNo.User1)
                n2 = myMeter.GetRecordAmount(MeterUserNo.User2)


                n3 = n1 + n2


                ' A total of 0 or 65535 is treated as an empty meter, and Nothing is returned
                ' without reading.
                If n3 = 0 OrElse n3 = 65535 Then
                    MessageBox.Show(MainForm.rm.GetString("Msg_NoDataInMeter"), MainForm.APP_Title)
                    Return Nothing
                End If
                ' A negative count is reported as a library error.
                If n3 < 0 Then
                    MessageBox.Show(MainForm.rm.GetString("Msg_DllError"), MainForm.APP_Title)
                    Return Nothing
                End If

                ' Each user is capped at N separately, so up to 2×N rows come back, while the
                ' progress maximum stays the uncapped total. For example, 30 and 5 stored with N =
                ' 10 reads 10 and 5, with a progress maximum of 35.
                n1 = Math.Min(n1, N)
                n2 = Math.Min(n2, N)
                '
                ' download
                '
                DownLoadForm.Owner = Form.ActiveForm
                DownLoadForm.Label1.Text = "abc"
                DownLoadForm.ProgressBar1.Maximum = n3
                DownLoadForm.Show()
                Dim TotalDownload As Integer = 0
                Dim iIndex As Integer
                ' The loop variable is passed to GetRecord as the user: 1, then 2. On the second
                ' pass n1 is reused as user 2's count.
                For i As Integer = 1 To 2
                    If i = 2 Then n1 = n2
                    For iIndex = 0 To n1 - 1
                        TotalDownload = TotalDownload + 1
                        DownLoadForm.setContent(MainForm.rm.GetString("Download") & "...", 1)
                        dr = dt.NewRow
                        ' A status of 3 is the unset default. The pairing check below treats
                        ' SMeasuredStatus "3" on the previous row as not yet holding a second
                        ' value.
                        dr("UserNo") = 0
                        dr("SMPType") = 0
                        dr("SValue1") = 0
                        dr("PAPSlot") = 0
                        dr("Note") = String.Empty
                        dr("MeterNo") = 0
                        dr("SaveDTime") = " "
                        dr("PMeasuredStatus") = 3
                        dr("SMeasuredStatus") = 3
                        Dim meterRecord As Record.AbstractRecord = myMeter.GetRecord(iIndex, i)
                        If meterRecord IsNot Nothing Then
                            ' Types are matched by name substring, so "BloodGlucose2in1" must be
                            ' tested before "BloodGlucose", which also matches it.
                            If meterRecord.GetType().ToString().Contains("BloodGlucose2in1") Then
                                Dim rec As BloodGlucose2in1 = DirectCast(meterRecord, BloodGlucose2in1)

                                MDate = rec.MeasureDateTime
                                ' Date as year/MM/dd with zero-padded month and day. Time as
                                ' 24-hour HH:mm with seconds dropped, which is the resolution the
                                ' pairing check compares.
                                dr("MDate") = MDate.Year & "/" & MDate.Month.ToString("00") & "/" & MDate.Day.ToString("00")
                                dr("MTime") = MDate.Hour.ToString("00") & ":" & MDate.Minute.ToString("00")


                                ' Type codes in this method: 0 BloodGlucose, 1 BloodPressure, 2
                                ' Temperature, 3 BloodGlucose2in1.
                                dr("PParasType") = 3

                                dr("PParasSubType") = CInt(rec.BloodPara2).ToString()
                                dr("PMeasuredStatus") = CInt(rec.MeasuredStatus)
                                dr("PValue1") = rec.Glucose.ToString()
                                dr("PValue2") = "0"
                                dr("PValue3") = "0"
                                dr("PMeterSlotType") = CInt(rec.BloodPara1).ToString()

                            ElseIf meterRecord.GetType().ToString().Contains("BloodGlucose") Then
                                Dim rec As BloodGlucose = DirectCast(meterRecord, BloodGlucose)

                                MDate = rec.MeasureDateTime

                                dr("MDate") = MDate.Year & "/" & MDate.Month.ToString("00") & "/" & MDate.Day.ToString("00")
                                dr("MTime") = MDate.Hour.ToString("00") & ":" & MDate.Minute.ToString("00")

                                dr("PParasType") = 0

                                dr("PParasSubType") = CInt(rec.BloodPara2).ToString()
                                dr("PMeasuredStatus") = CInt(rec.MeasuredStatus)
                                dr("PValue1") = rec.Value.ToString()
                                dr("PValue2") = "0"
                                dr("PValue3") = "0"
                                dr("PMeterSlotType") = CInt(rec.BloodPara1).ToString()

                            ElseIf meterRecord.GetType().ToString().Contains("BloodPressure") Then

                                Dim rec As BloodPressure = DirectCast(meterRecord, BloodPressure)
                                MDate = rec.MeasureDateTime

                                dr("MDate") = MDate.Year & "/" & MDate.Month.ToString("00") & "/" & MDate.Day.ToString("00")
                                dr("MTime") = MDate.Hour.ToString("00") & ":" & MDate.Minute.ToString("00")


                                dr("PParasType") = 1

                                dr("PParasSubType") = "0"
                                dr("PValue1") = rec.Systolic.ToString()
                                dr("PValue2") = rec.Diastolic.ToString()
                                dr("PValue3") = rec.Pulse.ToString()
                                dr("PMeterSlotType") = "0"

                            ElseIf meterRecord.GetType().ToString().Contains("Temperature") Then

                                Dim rec As Temperature = DirectCast(meterRecord, Temperature)

                                MDate = rec.MeasureDateTime

                                dr("MDate") = MDate.Year & "/" & MDate.Month.ToString("00") & "/" & MDate.Day.ToString("00")
                                dr("MTime") = MDate.Hour.ToString("00") & ":" & MDate.Minute.ToString("00")
                                dr("PParasType") = 2

                                dr("PParasSubType") = CInt(rec.ObjectType).ToString()
                                ' Temperatures are stored ×10 as whole numbers, so 36.5 becomes
                                ' "365". Convert.ToInt32 rounds halves to even.
                                dr("PValue1") = Convert.ToInt32((rec.ObjectTemperature * 10)).ToString()
                                dr("PValue2") = Convert.ToInt32((rec.AmbientTemperature * 10)).ToString()
                                dr("PValue3") = "0"
                                dr("PMeterSlotType") = "0"
                            Else
                                ' Any other record type stops the read with a message. Exit For
                                ' leaves only the inner loop, but bSuccess stays False, so user
                                ' 2's pass stops at its first record too.
                                bSuccess = False
                            End If
                            If bSuccess = True Then

                                dt.Rows.Add(dr)
                            Else

                                MessageBox.Show(MainForm.rm.GetString("Msg_ReadMeterData"), MainForm.APP_Title)
                                Exit For
                            End If

                            ' Folds a record into the previous row when both share date and
                            ' minute, the previous row is still unpaired, the MPShow setting is
                            ' 128 or more, and the new row's subtype is "6". The new row's
                            ' subtype, value and status move into the previous row's secondary
                            ' columns, and the new row is removed.
                            If dt.Rows.Count >= 2 Then

                                If dt.Rows(dt.Rows.Count - 2)("MDate").ToString = dt.Rows(dt.Rows.Count - 1)("MDate").ToString AndAlso _
                            dt.Rows(dt.Rows.Count - 2)("MTime").ToString = dt.Rows(dt.Rows.Count - 1)("MTime").ToString AndAlso _
                            dt.Rows(dt.Rows.Count - 2)("SMeasuredStatus").ToString = "3" AndAlso _
                            My.Settings.Default.MPShow - 128 >= 0 AndAlso
                            dt.Rows(dt.Rows.Count - 1)("PParasSubType").ToString = "6" Then

                                    dt.Rows(dt.Rows.Count - 2)("SMPType") = dt.Rows(dt.Rows.Count - 1)("PParasSubType").ToString
                                    dt.Rows(dt.Rows.Count - 2)("SValue1") = dt.Rows(dt.Rows.Count - 1)("PValue1").ToString
                                    dt.Rows(dt.Rows.Count - 2)("SMeasuredStatus") = dt.Rows(dt.Rows.Count - 1)("PMeasuredStatus").ToString

                                    dt.Rows.RemoveAt(dt.Rows.Count - 1)

                                End If
                            End If
                        Else
                            ' A missing record ends this user's pass with a message, and the rows
                            ' read so far are kept.
                            MessageBox.Show(MainForm.rm.GetString("Msg_ReadMeterData"), MainForm.APP_Title)
                            Exit For
                        End If
                    Next


                Next
            Else



                ' nStored keeps the uncapped stored count; it is needed for the pairing logic
                ' below.
                n1 = myMeter.GetRecordAmount(meterUser)
                ' Same checks as the two-user branch: 0 or 65535 means no data, and a negative
                ' count means a library error.
                Dim nStored As Integer
                nStored = n1


                If n1 = 0 OrElse n1 = 65535 Then
                    MessageBox.Show(MainForm.rm.GetString("Msg_NoDataInMeter"), MainForm.APP_Title)
                    Return Nothing
                End If
                If n1 < 0 Then
                    MessageBox.Show(MainForm.rm.GetString("Msg_DllError"), MainForm.APP_Title)
                    Return Nothing
                End If

                n1 = Math.Min(n1, N)
                '
                ' download
                '
                DownLoadForm.Owner = Form.ActiveForm
                DownLoadForm.Label1.Text = "abc"
                Dim bIs1 As Boolean = False
                Dim bIsAPChanged As Boolean = False
                ' When N limits the read to one record but more are stored, one extra record is
                ' read so the pairing check can see it. bIs1 marks this, so the extra row can be
                ' removed at the end. For example, 40 stored with N = 1 gives n1 = 2.
                If nStored <> n1 AndAlso n1 = 1 Then
                    bIs1 = True
                    n1 = n1 + 1
                End If

                DownLoadForm.ProgressBar1.Maximum = n1
                Dim iIndex As Integer = 0
                ' A While loop is used because n1 can grow inside the loop when a pair is found.
                While iIndex < n1

                    ' When N is not 1, the progress window appears only once two rows exist, so a
                    ' read that ends with fewer rows never shows it.
                    If N <> 1 Then
                        If dt.Rows.Count >= 2 Then
                            DownLoadForm.ProgressBar1.Maximum = n1
                            If dt.Rows.Count = 2 Then
                                DownLoadForm.Show()
                                DownLoadForm.setContent(MainForm.rm.GetString("Download") & "...", 2)
                            Else
                                DownLoadForm.setContent(MainForm.rm.GetString("Download") & "...", 1)
                            End If
                        End If
                    Else
                        DownLoadForm.Show()
                        DownLoadForm.ProgressBar1.Maximum = n1
                        DownLoadForm.setContent(MainForm.rm.GetString("Download") & "...", 1)
                    End If
                    ' Adds 30 ms per record, so 100 records take at least 3 seconds.
                    System.Threading.Thread.Sleep(30)

                    dr = dt.NewRow
                    dr("UserNo") = 0
                    dr("SMPType") = 0
                    dr("SValue1") = 0
                    dr("PAPSlot") = 0
                    dr("Note") = String.Empty
                    dr("MeterNo") = 0
                    dr("SaveDTime") = " "

                    dr("PMeasuredStatus") = 3
                    dr("SMeasuredStatus") = 3
                    Dim meterRecord As Record.AbstractRecord = myMeter.GetRecord(iIndex, meterUser)
                    If meterRecord IsNot Nothing Then
                        If meterRecord.GetType().ToString().Contains("BloodGlucose2in1") Then
                            Dim rec As BloodGlucose2in1 = DirectCast(meterRecord, BloodGlucose2in1)

                            MDate = rec.MeasureDateTime
                            dr("MDate") = MDate.Year & "/" & MDate.Month.ToString("00") & "/" & MDate.Day.ToString("00")
                            dr("MTime") = MDate.Hour.ToString("00") & ":" & MDate.Minute.ToString("00")


                            dr("PParasType") = 3


                            dr("PParasSubType") = CInt(rec.BloodPara2).ToString()
                            dr("PMeasuredStatus") = CInt(rec.MeasuredStatus)
                            dr("PValue1") = rec.Glucose.ToString()
                            dr("PValue2") = "0"
                            dr("PValue3") = "0"
                            dr("PMeterSlotType") = CInt(rec.BloodPara1).ToString()

                        ElseIf meterRecord.GetType().ToString().Contains("BloodGlucose") Then
                            Dim rec As BloodGlucose = DirectCast(meterRecord, BloodGlucose)
                            MDate = rec.MeasureDateTime

                            dr("MDate") = MDate.Year & "/" & MDate.Month.ToString("00") & "/" & MDate.Day.ToString("00")
                            dr("MTime") = MDate.Hour.ToString("00") & ":" & MDate.Minute.ToString("00")

                            dr("PParasType") = 0
                            dr("PParasSubType") = CInt(rec.BloodPara2).ToString()
                            dr("PMeasuredStatus") = CInt(rec.MeasuredStatus)
                            dr("PValue1") = rec.Value.ToString()
                            dr("PValue2") = "0"
                            dr("PValue3") = "0"
                            dr("PMeterSlotType") = CInt(rec.BloodPara1).ToString()

                        ElseIf meterRecord.GetType().ToString().Contains("BloodPressure") Then

                            Dim rec As BloodPressure = DirectCast(meterRecord, BloodPressure)
                            MDate = rec.MeasureDateTime

                            dr("MDate") = MDate.Year & "/" & MDate.Month.ToString("00") & "/" & MDate.Day.ToString("00")
                            dr("MTime") = MDate.Hour.ToString("00") & ":" & MDate.Minute.ToString("00")


                            dr("PParasType") = 1

                            dr("PParasSubType") = "0"
                            dr("PValue1") = rec.Systolic.ToString()
                            dr("PValue2") = rec.Diastolic.ToString()
                            dr("PValue3") = rec.Pulse.ToString()
                            dr("PMeterSlotType") = "0"

                        ElseIf meterRecord.GetType().ToString().Contains("Temperature") Then
                            Dim rec As Temperature = DirectCast(meterRecord, Temperature)

                            MDate = rec.MeasureDateTime

                            dr("MDate") = MDate.Year & "/" & MDate.Month.ToString("00") & "/" & MDate.Day.ToString("00")
                            dr("MTime") = MDate.Hour.ToString("00") & ":" & MDate.Minute.ToString("00")

                            dr("PParasType") = 2

                            dr("PParasSubType") = CInt(rec.ObjectType).ToString()
                            ' Temperature rows get status 0 here. In the two-user branch they keep
                            ' the default of 3.
                            dr("PMeasuredStatus") = 0
                            dr("PValue1") = Convert.ToInt32((rec.ObjectTemperature * 10)).ToString()
                            dr("PValue2") = Convert.ToInt32((rec.AmbientTemperature * 10)).ToString()
                            dr("PValue3") = "0"
                            dr("PMeterSlotType") = "0"
                        Else

                            bSuccess = False
                        End If


                        ' For drivers other than GenBgmMeter, glucose rows with PParasSubType "0"
                        ' get their status recomputed. The limits come from a GenBgmMeter that is
                        ' built on an ST_HIDConnection only to read SpecGlucoseLow and
                        ' SpecGlucoseHigh; Connect is never called on it. The result is 0
                        ' inside the limits, 1 below, 2 above, and -1 for the value &HFFFF
                        ' (65535).
                        If Not TypeOf myMeter Is GenBgmMeter Then
                            If dr("PParasType").ToString = "0" AndAlso dr("PParasSubType").ToString = "0" Then
                                Dim specConn As New ST_HIDConnection(MeterVID_ST, MeterPID_ST)
                                Dim specMeter As New GenBgmMeter(specConn, 1, 50, 500, iretry)
                                Dim spec_low As Integer = specMeter.SpecGlucoseLow
                                Dim spec_high As Integer = specMeter.SpecGlucoseHigh
                                ' Convert.ToInt32 on the stored text throws if it isn't a whole
                                ' number, and that lands in the outer Catch.
                                Dim tmpValue As Integer = Convert.ToInt32(dr("PValue1").ToString)
                                If tmpValue = &HFFFF Then
                                    dr("PMeasuredStatus") = -1
                                Else
                                    If tmpValue >= spec_low AndAlso tmpValue <= spec_high Then
                                        dr("PMeasuredStatus") = 0
                                    ElseIf tmpValue < spec_low Then
                                        dr("PMeasuredStatus") = 1
                                    ElseIf tmpValue > spec_high Then
                                        dr("PMeasuredStatus") = 2
                                    Else
                                        dr("PMeasuredStatus") = -1
                                    End If
                                End If


                            End If

                        End If

                        If bSuccess = True Then

                            dt.Rows.Add(dr)
                        Else

                            MessageBox.Show(MainForm.rm.GetString("Msg_ReadMeterData"), MainForm.APP_Title)
                            Exit While
                        End If


                        ' Detects a pair without merging rows: same date and minute, the previous
                        ' row unpaired, and the new row's PMeterSlotType "3". Only MPShow-free
                        ' conditions apply in this branch.
                        If dt.Rows.Count >= 2 Then

                            If dt.Rows(dt.Rows.Count - 2)("MDate").ToString = dt.Rows(dt.Rows.Count - 1)("MDate").ToString AndAlso _
                        dt.Rows(dt.Rows.Count - 2)("MTime").ToString = dt.Rows(dt.Rows.Count - 1)("MTime").ToString AndAlso _
                        dt.Rows(dt.Rows.Count - 2)("SMeasuredStatus").ToString = "3" AndAlso _
                        dt.Rows(dt.Rows.Count - 1)("PMeterSlotType").ToString = "3" Then

                                bIsAPChanged = True
                                ' If the read was capped, the limit is raised to twice the capped
                                ' count, but never above the stored count. For example, 50 stored
                                ' with N = 10 grows from 10 to 20; 15 stored with N = 10 grows to
                                ' 15. Later pairs give the same bound, so at most 2×N records are
                                ' read.
                                If nStored <> n1 Then
                                    If Math.Min(nStored, N) * 2 > nStored Then
                                        n1 = nStored
                                    Else
                                        n1 = Math.Min(nStored, N) * 2
                                    End If
                                End If

                            End If
                        End If

                    Else


                        MessageBox.Show(MainForm.rm.GetString("Msg_ReadMeterData"), MainForm.APP_Title)
                        Exit While
                    End If

                    iIndex += 1
                End While
                ' The extra record read for N = 1 is kept only if it formed a pair; otherwise it
                ' is dropped. For example, 40 stored, N = 1 and no pair returns one row.
                If bIs1 = True AndAlso bIsAPChanged = False Then
                    dt.Rows.RemoveAt(dt.Rows.Count - 1)
                End If
            End If

            '
            ' close 
            '
            disConnect()
            '
            ' download ok  and  return data
            '
            DownLoadForm.Close()
            ' The caller also calls disConnect, and the second call is harmless because disConnect
            ' swallows errors.
            Return dt

        Catch
            ' After the message the function ends without a Return, so it returns Nothing, which
            ' DownLoad reports as failure.
            MessageBox.Show(MainForm.rm.GetString("Msg_ReadMeterData"), MainForm.APP_Title)
            disConnect()
            DownLoadForm.Close()
        End Try

    End Function


End Class
