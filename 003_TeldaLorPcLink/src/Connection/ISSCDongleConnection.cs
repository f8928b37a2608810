/*
 * Drives a serial-attached Bluetooth dongle at 115200 baud by writing raw command frames and
 * waiting on a status field that the SerialPort DataReceived handler updates as replies arrive.
 * The command methods share one pattern: clear the port buffers, reset isscStatus, raise
 * _isBeParse so the handler consumes incoming bytes, send, then spin with short sleeps until an
 * expected status appears or a time limit passes. Replies whose first byte is 4 are parsed as
 * events reporting command completion, link changes or discovered devices; replies whose first
 * byte is 2 carry text answers to EEPROM reads and writes or, in bypass mode, bytes relayed from
 * the linked device. ConnectMeter chains btInit, linkConfiguration and linkSetup, and
 * SendAndReceive tunnels checksummed commands through ByPassSend. Because one status field is
 * shared, only one command may be in flight at a time.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using System.Diagnostics;

using System.Text;
using System.Threading;

using System.IO.Ports;

namespace TeldaLor.PcLink.Connection
{
    /// <summary>
    /// Owns one SerialPort plus the status, discovery and EEPROM state that the reply handler
    /// writes on the port's event thread and the command methods poll on the caller's thread.
    /// </summary>
    public class ISSCDongleConnection : AbstractConnection
    {
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(ISSCDongleConnection));

        /// <summary>
        /// Target address as 12 hex digits, most significant byte first; set by the constructor or
        /// connectMac and read only by linkConfiguration, which needs at least 12 characters.
        /// </summary>
        private string _mac = string.Empty;
        private const int baudRate = (int)BaudRateType.BR115200;
        private SerialPort serialPort;
        /// <summary>
        /// Shared handshake between threads: each command sets it to Non before sending, the reply
        /// parsers overwrite it, and the command's waiting loop decides success, failure or timeout
        /// from it.
        /// </summary>
        private ISSCStatusEnum isscStatus;
        /// <summary>
        /// Filled only by the byte-array discovery parser; getMacList exposes macInfoList, not this
        /// list.
        /// </summary>
        private List<string> macList = new List<string>();

        /// <summary>
        /// Decoded value of the last EEPROM reply, built by ATCmdParse(string) and exposed through
        /// EEPResult; readEEPROM(ModuleSettingEnum) empties it before each read.
        /// </summary>
        private string EEPData;
        private ModuleSettingEnum EEPStatus;

        /// <summary>
        /// True only while ByPassSend or ByPassSendOneByte runs; it makes the handler collect
        /// type-2 replies as bytes for ATCmdParse(List&lt;byte&gt;) instead of reading them as
        /// text.
        /// </summary>
        private bool isByPassCmd = false;
        /// <summary>
        /// Payload of the last bypass reply, set by ATCmdParse(List&lt;byte&gt;) when its length
        /// equals _bytesToRead and null otherwise; ByPassSend returns it.
        /// </summary>
        private byte[] RXCmd;

        /// <summary>
        /// Milliseconds the bypass collection loop sleeps after each byte, taken from the
        /// constructor's cmdWaitTime; a pause in the incoming stream longer than this can end that
        /// collection early.
        /// </summary>
        private int _TDBusWaitTime = 5;

        public string EEPResult
        {
            get { return EEPData; }
        }

        /// <summary>
        /// Returns the live macInfoList instance, so a later discovery clears and refills the list
        /// the caller already holds.
        /// </summary>
        public List<MacInfo> getMacList { get { return macInfoList; } }

        private List<MacInfo> macInfoList = new List<MacInfo>();

        /// <summary>
        /// Start of the current scan, set by discovery(); the handler's 0xC2 branch measures its
        /// byte-collection window from it.
        /// </summary>
        private DateTime _discovery_beginTime;

        /// <summary>
        /// Limit for discovery()'s wait and, less 200 ms, for the handler's collection window;
        /// starts from ISSCTimeoutEnum.DiscoveryTimeOut and can be changed through
        /// DiscoveryTimeOut.
        /// </summary>
        private int _discoveryTimeOut = (int)ISSCTimeoutEnum.DiscoveryTimeOut;

        /// <summary>
        /// Setting named in the last readEEPROM(ModuleSettingEnum) call; ATCmdParse(string) uses it
        /// to choose how to decode the value. The write methods don't change it, so a write reply
        /// is decoded as the last read setting.
        /// </summary>
        private ModuleSettingEnum _byPassCmd;

        /// <summary>
        /// Changes the address used by the next linkConfiguration, so it has to be set before
        /// ConnectMeter.
        /// </summary>
        public string connectMac
        {
            set
            {
                _mac = value;
            }
        }

        /// <summary>
        /// Read by discovery() and by the handler on each pass of its collection loop, so a change
        /// during a scan shifts both limits.
        /// </summary>
        public int DiscoveryTimeOut
        {
            get
            {
                return _discoveryTimeOut;
            }
            set
            {
                _discoveryTimeOut = value;
            }
        }

        /// <summary>
        /// Configures the port as 8 data bits, no parity, one stop bit at 115200 and opens it once
        /// to prove it can be opened; any failure is logged and rethrown as
        /// CreateConnectionException with the same message.
        /// </summary>
        public ISSCDongleConnection(string portName, string mac,
            int cmdWaitTime)
        {
            try
            {
                _mac = mac;
                _TDBusWaitTime = cmdWaitTime;

                isscStatus = ISSCStatusEnum.Non;

                serialPort = new SerialPort(portName.ToUpper());
                // Every reply goes through serialPort_DataReceived, which stays idle until a
                // command raises _isBeParse.
                serialPort.DataReceived += serialPort_DataReceived;

                serialPort.Parity = Parity.None;
                serialPort.StopBits = StopBits.One;
                serialPort.DataBits = 8;
                // Each ReadByte in the handler blocks up to 5000 ms for a byte and throws
                // TimeoutException past that.
                serialPort.ReadTimeout = 5000;
                serialPort.DtrEnable = false;
                serialPort.BaudRate = baudRate;
                if (serialPort.IsOpen)
                    serialPort.Close(); 
                serialPort.Open();
            }
            catch (Exception e)
            {
                log.Debug("ISSCDongleConnection catch ::" + e.Message);
                throw new Exceptions.CreateConnectionException(e.Message);
            }
            finally
            {
                // The finally block runs on success too, so a constructed instance holds a closed
                // port; preDiscovery and ConnectMeter open it again before sending.
                if (serialPort != null
                    && serialPort.IsOpen)
                    serialPort.Close();
            }
        }

        /// <summary>
        /// Gate for the reply handler: while false, incoming bytes stay in the port buffer and the
        /// next command's ClearIOBuffer discards them. Each command raises it just before sending
        /// and lowers it when its wait ends.
        /// </summary>
        private bool _isBeParse = false;
        /// <summary>
        /// Prepares the dongle for scanning: opens the port if needed, then runs btInit and
        /// linkSetup(true), returning true only if both succeed. Exceptions from opening the port
        /// are logged and give false.
        /// </summary>
        public bool preDiscovery()
        {
            bool isConnected = false;

            try
            {
                if (serialPort != null)
                {
                    if (!serialPort.IsOpen)
                        serialPort.Open();

                    // The && stops at the first failed step, so linkSetup is not sent when btInit
                    // fails.
                    if (btInit() && linkSetup(true))
                        isConnected = true;
                }
            }
            catch (Exception e)
            {
                log.Debug("ISSC ConnectMeter catch ::" + e.Message);
            }

            return isConnected;
        }

        /// <summary>
        /// Connects to the device at _mac by running btInit, then linkConfiguration with the target
        /// address, then linkSetup(false); the chain stops at the first step that returns false,
        /// and a port that can't be opened is logged and gives false.
        /// </summary>
        public override bool ConnectMeter()
        {
            bool isConnected = false;

            try
            {
                if (serialPort != null)
                {
                    if (!serialPort.IsOpen)
                        serialPort.Open();

                    if (btInit() && linkConfiguration() && linkSetup(false))
                        isConnected = true;
                }
            }
            catch (Exception e)
            {
                log.Debug("ISSC ConnectMeter catch ::" + e.Message);
            }

            return isConnected;
        }

        public override void DisconnectMeter()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Sends the terminate command, whose result is ignored, then closes and disposes the port;
        /// linkTerminate catches its own errors, so the port is closed even when the dongle doesn't
        /// answer.
        /// </summary>
        public override void DisconnectBluetooth()
        {
            linkTerminate();
            serialPort.Close();
            serialPort.Dispose();
        }

        /// <summary>
        /// Called before each send so bytes left from earlier traffic can't be read as the reply to
        /// the new command.
        /// </summary>
        protected override void ClearIOBuffer()
        {
            serialPort.DiscardInBuffer();
            serialPort.DiscardOutBuffer();
        }

        public override void Send(String txCmd)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Write errors are logged and swallowed, so the caller goes on to wait and sees the
        /// failure only as a timeout or a false result.
        /// </summary>
        public override void Send(byte[] txCmd)
        {
            try
            {
                serialPort.Write(txCmd, 0, txCmd.Length);
            }
            catch (Exception e) { log.Debug("Send::" + e.Message); }
        }

        public override String Receive()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Uses the base class RxTimeoutInMs as the limit.
        /// </summary>
        public override byte[] Receive(int rxCmdLength)
        {
            return Receive(rxCmdLength, base.RxTimeoutInMs);
        }

        /// <summary>
        /// Waits until the handler reports ATCmdSuccess, checking about every millisecond, and
        /// throws TimeoutException once rxTimeoutInMS passes; it returns a new array of rxCmdLength
        /// bytes, while the reply bytes themselves are stored in RXCmd by the bypass parser.
        /// </summary>
        public override byte[] Receive(int rxCmdLength, int rxTimeoutInMS)
        {
            byte[] receiveBuffer = new byte[rxCmdLength];

            DateTime beginTime = DateTime.Now;

            while (true)
            {
                if (isscStatus == ISSCStatusEnum.ATCmdSuccess)
                {
                    break;
                }
                else
                {
                    //check if time out
                    if ((DateTime.Now - beginTime).TotalMilliseconds > rxTimeoutInMS)
                    {
                        throw new System.TimeoutException("timeout happen / process time(millisec) : " + (DateTime.Now - beginTime).TotalMilliseconds);
                    }
                }
                Thread.Sleep(1);
            }

            return receiveBuffer;
        }

        /// <summary>
        /// Sends the command that carries the target address and waits up to LinkConfigTimeOut for
        /// a completion event. Returns true on CommandSuccess and false on either disconnect
        /// notification; a timeout or a malformed address is caught and logged, also giving false.
        /// </summary>
        private bool linkConfiguration()
        {
            // Frame layout: 0x01 packet type, opcode bytes 0x10 0xfd, parameter count 0x07, then
            // 0x14 and the six address bytes, seven bytes in all after the count.
            byte[] submitCmd = new byte[11];
            DateTime beginTime;
            bool isSuccess = false;
            Console.WriteLine("linkConfiguration Start");
            try
            {
                submitCmd[0] = 0x01;
                submitCmd[1] = 0x10;
                submitCmd[2] = 0xfd;
                submitCmd[3] = 0x07;
                submitCmd[4] = 0x14;

                // The address goes out least significant byte first, so the hex pairs are taken
                // from the end of _mac. Example: "001122334455" gives bytes 55 44 33 22 11 00 in
                // positions 5 to 10. A _mac shorter than 12 characters makes Substring throw,
                // which the catch turns into false.
                submitCmd[5] = Convert.ToByte(_mac.Substring(10, 2), 16);
                submitCmd[6] = Convert.ToByte(_mac.Substring(8, 2), 16);
                submitCmd[7] = Convert.ToByte(_mac.Substring(6, 2), 16);
                submitCmd[8] = Convert.ToByte(_mac.Substring(4, 2), 16);
                submitCmd[9] = Convert.ToByte(_mac.Substring(2, 2), 16);
                submitCmd[10] = Convert.ToByte(_mac.Substring(0, 2), 16);

                ClearIOBuffer();

                // Resetting the status before sending keeps a status left by an earlier command
                // from ending this wait at once, and the flag goes up before Send so the handler
                // parses the very first reply byte.
                isscStatus = ISSCStatusEnum.Non;
                beginTime = DateTime.Now;
                _isBeParse = true;
                Send(submitCmd);

                // A CommandFail result doesn't end this loop; it keeps waiting until success, a
                // disconnect notification or the timeout.
                while (true)
                {
                    if (isscStatus == ISSCStatusEnum.CommandSuccess)
                    {
                        _isBeParse = false;
                        isSuccess = true;
                        break;
                    }
                    else if (isscStatus == ISSCStatusEnum.DisconnectByUser
                            || isscStatus == ISSCStatusEnum.DisconnectByTimeout)
                    {
                        _isBeParse = false;
                        isSuccess = false;
                        break;
                    }
                    else
                    {
                        //check if time out
                        if ((DateTime.Now - beginTime).TotalMilliseconds > (int)ISSCTimeoutEnum.LinkConfigTimeOut)
                        {
                            _isBeParse = false;
                            Console.WriteLine("linkConfiguration TimeoutException");
                            throw new System.TimeoutException("linkConfiguration timeout happen / process time(millisec) : " + (DateTime.Now - beginTime).TotalMilliseconds);
                        }
                    }
                    Thread.Sleep(1);
                }
                
            }
            catch (Exception e)
            {
                Console.WriteLine("linkConfiguration::" + e.Message);
                log.Debug("linkConfiguration::" + e.Message);
            }
            return isSuccess;
        }

        /// <summary>
        /// Sends the four-byte command 01 24 fd 00, which has no parameters, and waits up to 1000
        /// ms for a reply. Either CommandSuccess or a DisconnectByUser link notification counts as
        /// success. Timeouts and other errors are logged and give false, and the method then pauses
        /// one second before returning in every case.
        /// </summary>
        public bool btInit()
        {
            byte[] submitCmd = new byte[4];
            DateTime beginTime;
            bool isSuccess = false;
            Console.WriteLine("btInit Start");
            try
            {
                submitCmd[0] = 0x01;
                submitCmd[1] = 0x24;
                submitCmd[2] = 0xfd;
                submitCmd[3] = 0x00;

                ClearIOBuffer();

                isscStatus = ISSCStatusEnum.Non;
                beginTime = DateTime.Now;
                _isBeParse = true;
                Send(submitCmd);

                while (true)
                {
                    if (isscStatus == ISSCStatusEnum.CommandSuccess
                        || isscStatus == ISSCStatusEnum.DisconnectByUser)
                    {
                        _isBeParse = false;
                        isSuccess = true;
                        break;
                    }
                    else
                    {
                        //check if time out
                        if ((DateTime.Now - beginTime).TotalMilliseconds > 1000)
                        {
                            _isBeParse = false;
                            Console.WriteLine("btInit timeout");
                            throw new System.TimeoutException("btInit timeout happen / process time(millisec) : " + (DateTime.Now - beginTime).TotalMilliseconds);
                        }
                    }
                    Thread.Sleep(3);
                }
            }
            catch (Exception e)
            {
                _isBeParse = false;
                log.Debug("btInit::" + e.Message);
            }

            Thread.Sleep(1000);

            return isSuccess;
        }

        /// <summary>
        /// Requests a link and waits up to LinkSetupTimeOut for a link notification: ConnectSuccess
        /// gives true, while ConnectFail or either disconnect notification gives false. Errors,
        /// including the timeout, are logged and give false.
        /// </summary>
        public bool linkSetup(bool isDiscovery)
        {
            byte[] submitCmd = new byte[6];
            DateTime beginTime;
            bool isSuccess = false;
            Console.WriteLine("linkSetup Start");
            try
            {
                submitCmd[0] = 0x01;
                submitCmd[1] = 0x11;
                submitCmd[2] = 0xfd;
                submitCmd[3] = 0x02;

                // Discovery mode sends two zero parameter bytes; connection mode sends 1F 10.
                if (isDiscovery)
                {
                    submitCmd[4] = 0x00;
                    submitCmd[5] = 0x00;
                }
                else
                {
                    submitCmd[4] = 0x1F;
                    submitCmd[5] = 0x10;
                }

                ClearIOBuffer();

                isscStatus = ISSCStatusEnum.Non;
                beginTime = DateTime.Now;
                _isBeParse = true;
                Send(submitCmd);

                // A ConnectTimeout notification is not among the exit conditions, so in that case
                // the loop runs on until its own timeout.
                while (true)
                {
                    if (isscStatus == ISSCStatusEnum.ConnectSuccess)
                    {
                        _isBeParse = false;
                        isSuccess = true;
                        break;
                    }
                    else if (isscStatus == ISSCStatusEnum.ConnectFail
                        || isscStatus == ISSCStatusEnum.DisconnectByTimeout
                        || isscStatus == ISSCStatusEnum.DisconnectByUser)
                    {
                        _isBeParse = false;
                        isSuccess = false;
                        break;
                    }
                    else
                    {
                        //check if time out
                        if ((DateTime.Now - beginTime).TotalMilliseconds > (int)ISSCTimeoutEnum.LinkSetupTimeOut)
                        {
                            _isBeParse = false;
                            throw new System.TimeoutException("linkSetup timeout happen / process time(millisec) : " + (DateTime.Now - beginTime).TotalMilliseconds);
                        }                            
                    }
                    Thread.Sleep(1);
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
                log.Debug("linkSetup::" + e.Message);
            }
            return isSuccess;
        }

        /// <summary>
        /// Sends 01 13 fd 01 00 and counts either disconnect notification as success; it waits up
        /// to LinkTerminateTimeOut and returns false on timeout or error instead of throwing.
        /// </summary>
        public bool linkTerminate()
        {
            byte[] submitCmd = new byte[5];
            DateTime beginTime;
            bool isSuccess = false;
            Console.WriteLine("linkTerminate Start");
            try
            {
                submitCmd[0] = 0x01;
                submitCmd[1] = 0x13;
                submitCmd[2] = 0xfd;
                submitCmd[3] = 0x01;
                submitCmd[4] = 0x00;

                ClearIOBuffer();

                isscStatus = ISSCStatusEnum.Non;
                beginTime = DateTime.Now;
                _isBeParse = true;
                Send(submitCmd);

                while (true)
                {
                    if (isscStatus == ISSCStatusEnum.DisconnectByUser
                        || isscStatus == ISSCStatusEnum.DisconnectByTimeout)
                    {
                        _isBeParse = false;
                        isSuccess = true;
                        break;
                    }
                    else
                    {
                        //check if time out
                        if ((DateTime.Now - beginTime).TotalMilliseconds > (int)ISSCTimeoutEnum.LinkTerminateTimeOut)
                        {
                            _isBeParse = false;
                            throw new System.TimeoutException("timeout happen / process time(millisec) : " + (DateTime.Now - beginTime).TotalMilliseconds);
                        }
                    }
                    Thread.Sleep(1);
                }
            }
            catch (Exception e)
            {
                log.Debug("linkTerminate::" + e.Message);
            }
            return isSuccess;
        }

        /// <summary>
        /// Sends an 18-byte command with the same opcode bytes as linkConfiguration but sub-code
        /// 0x12, and waits up to 10000 ms for CommandSuccess.
        /// </summary>
        bool Filter()
        {
            byte[] submitCmd = new byte[18];
            DateTime beginTime;
            bool isSuccess = false;
            Console.WriteLine("Filter Start");
            try
            {
                submitCmd[0] = 0x01;
                submitCmd[1] = 0x10;
                submitCmd[2] = 0xfd;
                submitCmd[3] = 0x0d;
                submitCmd[4] = 0x12;
                submitCmd[5] = 0x00;
                submitCmd[6] = 0x00;
                submitCmd[7] = 0x00;
                submitCmd[8] = 0x67;
                submitCmd[9] = 0x11;

                submitCmd[10] = 0x00;
                submitCmd[11] = 0x00;
                submitCmd[12] = 0x00;
                submitCmd[13] = 0x00;
                submitCmd[14] = 0x00;
                submitCmd[15] = 0xff;
                submitCmd[16] = 0xff;
                submitCmd[17] = 0xff;
                ClearIOBuffer();

                isscStatus = ISSCStatusEnum.Non;
                beginTime = DateTime.Now;
                _isBeParse = true;
                Send(submitCmd);

                // No failure event ends this wait early; a timeout is logged by the catch and
                // gives false.
                while (true)
                {
                    if (isscStatus == ISSCStatusEnum.CommandSuccess)
                    {
                        _isBeParse = false;
                        isSuccess = true;
                        break;
                    }
                    else
                    {
                        //check if time out
                        if ((DateTime.Now - beginTime).TotalMilliseconds > 10000)
                        {
                            _isBeParse = false;
                            throw new System.TimeoutException("timeout happen / process time(millisec) : " + (DateTime.Now - beginTime).TotalMilliseconds);
                        }
                    }
                    Thread.Sleep(1);
                }
            }
            catch (Exception e)
            {
                log.Debug("Filter::" + e.Message);
            }
            return isSuccess;
        }

        /// <summary>
        /// Starts a scan and waits, up to _discoveryTimeOut, until the handler has collected and
        /// parsed the discovery events and set DiscoverySuccess; the devices found are then in
        /// getMacList. If no device frame is parsed the status is never set, so the call ends by
        /// timeout and returns false.
        /// </summary>
        public bool discovery()
        {
            byte[] submitCmd = new byte[9];
            DateTime beginTime;
            bool isSuccess = false;
            Console.WriteLine("discovery Start");
            try
            {
                submitCmd[0] = 0x01;
                submitCmd[1] = 0x12;
                submitCmd[2] = 0xfd;
                submitCmd[3] = 0x05;
                submitCmd[4] = 0x02;
                submitCmd[5] = 0x00;
                submitCmd[6] = 0x00;
                submitCmd[7] = 0x01;
                submitCmd[8] = 0x00;
                
                ClearIOBuffer();

                isscStatus = ISSCStatusEnum.Non;
                beginTime = DateTime.Now;
                // The handler's collection window runs from this moment, so it must be set before
                // Send; the first discovery event starts a read loop that ends 200 ms before the
                // discovery limit.
                _discovery_beginTime = DateTime.Now;
                _isBeParse = true;
                Send(submitCmd);

                // While this loop spins, the handler thread is inside its own collection loop, so
                // DiscoverySuccess can arrive only after that window closes.
                while (true)
                {
                    if (isscStatus == ISSCStatusEnum.DiscoverySuccess)
                    {
                        _isBeParse = false;
                        isSuccess = true;
                        break;
                    }
                    else
                    {
                        //check if time out
                        if ((DateTime.Now - beginTime).TotalMilliseconds > _discoveryTimeOut)
                        {
                            _isBeParse = false;
                            throw new System.TimeoutException("timeout happen / process time(millisec) : " + (DateTime.Now - beginTime).TotalMilliseconds);
                        }
                    }
                    Thread.Sleep(1);
                }
            }
            catch (Exception e)
            {
                log.Debug("discovery::" + e.Message);
            }
            return isSuccess;
        }

        /// <summary>
        /// Sends the scan command with the mode byte 0x00 instead of discovery's 0x02 and treats
        /// CommandSuccess or DisconnectByUser as done. Its limit is the fixed
        /// ISSCTimeoutEnum.DiscoveryTimeOut, not the value set through DiscoveryTimeOut.
        /// </summary>
        public bool stopDiscovery()
        {
            byte[] submitCmd = new byte[9];
            DateTime beginTime;
            bool isSuccess = false;
            Console.WriteLine("stopDiscovery Start");
            try
            {
                submitCmd[0] = 0x01;
                submitCmd[1] = 0x12;
                submitCmd[2] = 0xfd;
                submitCmd[3] = 0x05;
                submitCmd[4] = 0x00;
                submitCmd[5] = 0x00;
                submitCmd[6] = 0x00;
                submitCmd[7] = 0x01;
                submitCmd[8] = 0x00;

                ClearIOBuffer();
                beginTime = DateTime.Now;

                isscStatus = ISSCStatusEnum.Non;
                _isBeParse = true;
                Send(submitCmd);

                while (true)
                {
                    if (isscStatus == ISSCStatusEnum.DisconnectByUser
                        || isscStatus == ISSCStatusEnum.CommandSuccess)
                    {
                        _isBeParse = false;
                        isSuccess = true;
                        break;
                    }
                    else
                    {
                        //check if time out
                        if ((DateTime.Now - beginTime).TotalMilliseconds > (int)ISSCTimeoutEnum.DiscoveryTimeOut)
                        {
                            _isBeParse = false;
                            throw new System.TimeoutException("timeout happen / process time(millisec) : " + (DateTime.Now - beginTime).TotalMilliseconds);
                        }
                    }
                    Thread.Sleep(1);
                }
            }
            catch (Exception e)
            {
                log.Debug("stopDiscovery::" + e.Message);
            }
            return isSuccess;
        }

        /// <summary>
        /// Runs on the port's event thread for each DataReceived event, but only consumes bytes
        /// while a command has _isBeParse raised. The first byte picks the format: 4 for an event
        /// with code, length and parameters, 2 for a text or bypass reply; any other first byte is
        /// read and dropped. The parsers report back only through isscStatus and the result fields.
        /// </summary>
        private void serialPort_DataReceived(object obj, SerialDataReceivedEventArgs e)
        {
            if(_isBeParse)
            {
                SerialPort rxSerialPort = serialPort;
                byte packetType = (byte)rxSerialPort.ReadByte();

                Console.WriteLine("packetType::" + packetType);

                // Event frame: code byte, one length byte, then that many parameter bytes, each
                // read with a 1 ms pause.
                if(packetType == 4)
                {
                    byte eventCode = (byte)rxSerialPort.ReadByte();
                    
                    Thread.Sleep(1);

                    Console.WriteLine("eventCode::" + eventCode.ToString("X2"));
                    

                    // The length is a single byte, so an event carries at most 255 parameter
                    // bytes, and a zero length gives an empty array.
                    int parameterLength = (byte)rxSerialPort.ReadByte();
                    Thread.Sleep(1);

                    byte[] ATCmdResponse = new byte[parameterLength];

                    for (int i = 0; i < parameterLength; i++)
                    {
                        ATCmdResponse[i] = (byte)rxSerialPort.ReadByte();
                        Thread.Sleep(1);
                    }

                    // Codes other than C0, C1 and C2 are read and ignored, leaving the status
                    // unchanged.
                    switch (eventCode)
                    {
                        //Command Complete Event
                        case 0xC0: CmdCompleteParse_0xC0(ATCmdResponse); break;
                        //Link Notification Event
                        case 0xC1: CmdLinkNotificationParse_0xC1(ATCmdResponse); break;
                        //Discovery Event
                        case 0xC2:
                            {
                                // For a discovery event the parameters just read are not parsed;
                                // instead every byte that arrives during the window is gathered,
                                // including later events' own 04 C2 headers, and the list parser
                                // finds each device frame in that stream.
                                List<byte> discoverRXCmd = new List<byte>();

                                // Example: with a 10000 ms limit, collection stops 9800 ms after
                                // discovery() started, leaving about 200 ms for the parse to set
                                // DiscoverySuccess before discovery() gives up.
                                while ((DateTime.Now - _discovery_beginTime).TotalMilliseconds
                                    <= (_discoveryTimeOut - 200))
                                {
                                    if (rxSerialPort.BytesToRead > 0)
                                        discoverRXCmd.Add((byte)rxSerialPort.ReadByte());

                                    Thread.Sleep(1);
                                }

                                if (discoverRXCmd != null
                                    && discoverRXCmd.Count > 0)
                                    CmdDiscoveryParse_0xC2(discoverRXCmd);
                            }
                            break;
                    }
                }
                else if(packetType == 2)
                {
                    // Outside bypass mode the reply is taken as text with ReadExisting, which
                    // returns only the characters already buffered.
                    if (!isByPassCmd)
                    {
                        ATCmdParse(rxSerialPort.ReadExisting());
                    }
                    else
                    {
                        List<byte> rxData = new List<byte>();

                        // In bypass mode bytes are read one at a time with a _TDBusWaitTime pause
                        // after each, and collection ends as soon as the buffer is empty after a
                        // pause; a reply whose bytes keep arriving within that gap is gathered
                        // whole.
                        while (rxSerialPort.BytesToRead > 0)
                        {
                            rxData.Add((byte)rxSerialPort.ReadByte());
                            Thread.Sleep(_TDBusWaitTime);
                        }

                        ATCmdParse(rxData);
                    }
                }
            }            
        }

        /// <summary>
        /// Checks only the second parameter byte: 0x00 means CommandSuccess and anything else
        /// CommandFail; the first byte is not examined.
        /// </summary>
        private void CmdCompleteParse_0xC0(byte[] rxData)
        {
            if (rxData[1] == 0x00)
                isscStatus = ISSCStatusEnum.CommandSuccess;
            else
                isscStatus = ISSCStatusEnum.CommandFail;
        }

        /// <summary>
        /// Maps the second parameter byte to a link status; codes outside the seven listed leave
        /// isscStatus as it was, so the waiting command keeps polling.
        /// </summary>
        private void CmdLinkNotificationParse_0xC1(byte[] rxData)
        {
            Console.WriteLine("CmdLinkNotificationParse_0xC1::" + rxData[1].ToString("X"));
            switch (rxData[1])
            {
                case 0x00: isscStatus = ISSCStatusEnum.DisconnectByUser; break;
                case 0x01: isscStatus = ISSCStatusEnum.DisconnectByTimeout; break;
                case 0x02: isscStatus = ISSCStatusEnum.CreatingNewLink; break;
                case 0x03: isscStatus = ISSCStatusEnum.DiscoveryNewDevice; break;
                case 0x80: isscStatus = ISSCStatusEnum.ConnectSuccess; break;
                case 0x81: isscStatus = ISSCStatusEnum.ConnectFail; break;
                case 0x82: isscStatus = ISSCStatusEnum.ConnectTimeout; break;
            }
            
        }

        /// <summary>
        /// Turns each run of six bytes into a 12-digit hex address with the byte order reversed and
        /// stores it in macList; leftover bytes short of six are dropped. It sets DiscoverySuccess
        /// even when no address was kept.
        /// </summary>
        private void CmdDiscoveryParse_0xC2(byte[] rxData)
        {
            macList.Clear();
            string data = string.Empty;
            for (int i = 0; i < rxData.Length; i++)
            {
                // Prepending reverses the order: bytes 11 22 33 44 55 66 become "665544332211".
                data = rxData[i].ToString("X2") + data;

                if (data.Length == 12)
                {
                    if (data != "000000000000")
                        macList.Add(data);
                    data = string.Empty;
                }
            }

            isscStatus = ISSCStatusEnum.DiscoverySuccess;
        }

        /// <summary>
        /// Scans the collected discovery stream for device frames, rebuilds macInfoList from them,
        /// and sets DiscoverySuccess only when at least one frame was found. Each match adds an
        /// entry, so a device that reports several times appears several times.
        /// </summary>
        private void CmdDiscoveryParse_0xC2(List<byte> rxData)
        {
            string data = string.Empty;
            string rawData = string.Empty;
            macInfoList.Clear();
            MacInfo macInfo;

            for (int i = 0; i < rxData.Count; i++)
                rawData += rxData[i].ToString("X2");
            Console.WriteLine("Data::" + rawData);

            for (int i = 0; i < rxData.Count; i++)
            {
                // A frame begins with 04 C2 and a length byte of 42, and at least 42 bytes must
                // remain from the frame start before any field is read.
                if (i + 42 <= rxData.Count
                    && rxData[i] == 0x04
                    && rxData[i + 1] == 0xC2
                    && rxData[i + 2] == 42)
                {
                    //3-byte HCI Event Indicator = 0x04 0xC2 0x2A
                    //Data Type
                    //RSSI Value
                    //Advertising Address
                    //Filter Status
                    //Payload

                    macInfo = new MacInfo();
                    macInfo.macAds = string.Empty;
                    macInfo.deviceName = string.Empty; 

                    // Offsets from the frame start: 3 data type, 4 signal strength, 5 to 10
                    // address, 11 and 12 filter status, 13 to 28 payload. Address bytes are
                    // prepended as in the array overload, so the string reads most significant
                    // byte first.
                    int macIndex = i + 5; 
                    for (int j = 0; j < 6; j++)
                    {
                        macInfo.macAds = rxData[macIndex + j].ToString("X2") + macInfo.macAds;
                    }

                    //Data Type(1Bytes)
                    //RSSI(1Bytes)
                    //MAC(6Bytes)
                    //FilterStatus(2Bytes)
                    // Skip 6(MAC) + 2(FilterStatus) 
                    int payloadIndex = macIndex + 8;

                    // The 16 payload bytes are read as the device name, one char per byte with
                    // zero bytes skipped, so "AB" followed by fourteen zero bytes gives "AB".
                    for (int j = 0; j < 16; j++)
                    {
                        if (rxData[payloadIndex + j] != 0x00)
                            macInfo.deviceName += (char)rxData[payloadIndex + j];
                    }

                    // Moves past the payload; with a frame starting at 0, the next byte checked is
                    // 30 because the for loop adds one more.
                    i = payloadIndex + 16;

                    Console.WriteLine(macInfo.deviceName + "," + macInfo.macAds);
                    macInfoList.Add(macInfo);

                }
            }

            // If no frame matched, the status stays as it was and discovery() keeps waiting until
            // it times out.
            if(macInfoList != null 
                && macInfoList.Count > 0)
                isscStatus = ISSCStatusEnum.DiscoverySuccess;
        }

        /// <summary>
        /// Reply length ByPassSend expects, set before sending and compared with the payload length
        /// in ATCmdParse(List&lt;byte&gt;).
        /// </summary>
        private int _bytesToRead;

        /// <summary>
        /// Handles a bypass reply: reads the bytes as one char each and, if "OK" appears anywhere,
        /// takes everything from seven bytes after the first ':' as the payload. Only a payload of
        /// exactly _bytesToRead bytes sets ATCmdSuccess and RXCmd; otherwise RXCmd stays null and
        /// the status is untouched, so ByPassSend keeps waiting. Exceptions are written to the
        /// console and dropped.
        /// </summary>
        private void ATCmdParse(List<byte> rxData)
        {
            string result = string.Empty;
            int AtCmdPos = 0;
            int realPosition = 0;
            try
            {
                RXCmd = null;

                if (rxData != null)
                {
                    for (int i = 0; i < rxData.Count; i++)
                        result += (char)rxData[i];

                    Console.WriteLine("BytesToRead::" + serialPort.BytesToRead.ToString());

                    if (result.Contains("OK"))
                    {
                        // With no ':' the position stays 0 and the payload starts at byte 7.
                        for (int i = 0; i < rxData.Count; i++)
                        {
                            //":" = 0x3A
                            if (0x3A == rxData[i])
                            {
                                AtCmdPos = i;
                                break;
                            }
                        }

                        List<byte> bRXCmd = new List<byte>();

                        for (int i = AtCmdPos + 7; i < rxData.Count; i++)
                        {
                            Console.WriteLine("ATCmdParse::" + rxData[i].ToString("X2"));
                            bRXCmd.Add(rxData[i]);
                            realPosition++;
                        }

                        // Example: with _bytesToRead 4 and ':' at byte 10, the reply must be
                        // exactly 21 bytes so that bytes 17 to 20 form the payload.
                        if (realPosition == _bytesToRead)
                        {
                            isscStatus = ISSCStatusEnum.ATCmdSuccess;
                            RXCmd = new byte[_bytesToRead];

                            for (int i = 0; i < bRXCmd.Count; i++)
                                RXCmd[i] = bRXCmd[i];
                        }
                        else
                        {
                            RXCmd = null;
                        }
                    }
                }
            }
            catch(Exception e)
            {
                Console.WriteLine(e.Message);
            }
        }

        /// <summary>
        /// Handles a text reply to an EEPROM read or write. A reply containing "OK" sets
        /// ATCmdSuccess, decoding EEPData first when at least six characters remain starting at the
        /// first ':'; a reply without "OK" sets ATCmdFail. A decoding error skips the status
        /// change, so the caller waits until its timeout.
        /// </summary>
        private void ATCmdParse(String rxData)
        {
            try
            {
                if (rxData.Contains("OK"))
                {
                    int colonIndex = rxData.IndexOf(":", 0);

                    if (colonIndex + 6 <= rxData.Length)
                    {
                        int RData = Convert.ToInt16(rxData.Substring(colonIndex + 1, 2), 16);
                        colonIndex += 3;
                        // The two characters after ':' are skipped, and the rest with carriage
                        // returns removed is the value text.
                        String eepValue = rxData.Substring(colonIndex, rxData.Length - colonIndex).Replace("\r", "");
                        EEPData = String.Empty;

                        if(_byPassCmd == ModuleSettingEnum.LinkBackVisibility)
                        {
                            EEPData = eepValue;
                        }
                        else if(_byPassCmd == ModuleSettingEnum.BaudRate)
                        {
                            // The value text is parsed as a decimal number and reported by its
                            // BaudRateEnum name.
                            EEPData = ((BaudRateEnum)Convert.ToByte(eepValue)).ToString();
                        }
                        else
                        {
                            // Other settings arrive as hex pairs, one character each: "414243"
                            // becomes "ABC". An odd-length value makes Substring throw.
                            for (int i = 0; i < eepValue.Length; i += 2)
                            {
                                EEPData = EEPData + Convert.ToChar(Convert.ToInt16(eepValue.Substring(i, 2), 16));
                            }
                        }
                    }
                    isscStatus = ISSCStatusEnum.ATCmdSuccess;
                }
                else
                {
                    // readEEPROM and writeEEPROM stop waiting only on ATCmdSuccess, so an
                    // ATCmdFail reply still ends in their timeout.
                    isscStatus = ISSCStatusEnum.ATCmdFail;
                }
            }
            catch(Exception e)
            {
                Console.WriteLine("ATCmdParse::" + e.Message);
            }
        }

        /// <summary>
        /// Looks up the EEPROM address and byte count for the setting as hex strings, records the
        /// setting for decoding, and sends the read; the decoded value is then in EEPResult.
        /// Settings not in the switch send address 0000 and count 00.
        /// </summary>
        public bool readEEPROM(ModuleSettingEnum settingType)
        {
            _byPassCmd = settingType;
            
            Console.WriteLine("readEEPROM Start::" + settingType.ToString());
            
            EEPData = String.Empty;
            string sAddr = string.Empty;
            string length = string.Empty;
            EEPStatus = settingType;
            switch(settingType)
            {
                case ModuleSettingEnum.BTDeviceName: sAddr = "000b"; length = "10"; break;
                case ModuleSettingEnum.APPBundleSeedID: sAddr = "0128"; length = "0a"; break;//10
                case ModuleSettingEnum.APPBundleID: sAddr = "0152"; length = "20"; break;
                case ModuleSettingEnum.APPProtocol: sAddr = "0132"; length = "20"; break;
                case ModuleSettingEnum.LinkBackVisibility: sAddr = "00B2"; length = "01"; break;
                case ModuleSettingEnum.BaudRate: sAddr = "0021"; length = "01"; break;
            }
            return readEEPROM(sAddr, length);
        }

        /// <summary>
        /// Encodes content for the setting and writes it. LinkBackVisibility stores 40 for "true"
        /// in any letter case and 00 for anything else; text settings become ASCII hex padded with
        /// zero bytes up to the field size. BaudRate returns false here and needs the BaudRateEnum
        /// overload.
        /// </summary>
        public bool writeEEPROM(ModuleSettingEnum settingType, string content)
        {
            string sAddr = string.Empty;
            string length = string.Empty;
            EEPStatus = settingType;
            switch (settingType)
            {
                case ModuleSettingEnum.BTDeviceName: sAddr = "000b"; length = "10"; break;
                case ModuleSettingEnum.APPBundleSeedID: sAddr = "0128"; length = "0a"; break;//10
                case ModuleSettingEnum.APPBundleID: sAddr = "0152"; length = "20"; break;
                case ModuleSettingEnum.APPProtocol: sAddr = "0132"; length = "20"; break;
                case ModuleSettingEnum.LinkBackVisibility: sAddr = "00B2"; length = "01"; break;
                case ModuleSettingEnum.BaudRate: return false ;
            }
            string ContentToWrite = string.Empty;

            if(settingType == ModuleSettingEnum.LinkBackVisibility)
            {
                if(content.ToLower()=="true")
                {
                    ContentToWrite += "40";
                }
                else
                {
                    ContentToWrite += "00";
                }                
            }
            else
            {
                // Characters outside ASCII become '?' when encoded.
                Byte[] StringConverted = Encoding.ASCII.GetBytes(content);

                int leng = Convert.ToInt16(length, 16);
                for (int i = 0; i < StringConverted.Length; i++)
                    ContentToWrite += StringConverted[i].ToString("X2");

                // Example: BTDeviceName "ABC" with field size 0x10 gives "414243" plus thirteen
                // "00", 16 bytes. Content longer than the field is not cut, so the write then
                // covers more bytes than the field size.
                for (int i = content.Length; i < leng; i++)
                    ContentToWrite += "00"; 

                
            }

            return writeEEPROM(sAddr, length, ContentToWrite);
        }

        /// <summary>
        /// Writes a baud rate code as one hex byte to address 0021; any other setting returns false
        /// without sending.
        /// </summary>
        public bool writeEEPROM(ModuleSettingEnum settingType, BaudRateEnum baudrate)
        {
            string sAddr = string.Empty;
            string length = string.Empty;
            EEPStatus = settingType;
            switch (settingType)
            {
                case ModuleSettingEnum.BaudRate: sAddr = "0021"; length = "01"; break;
                default: return false;
            }
                        
            // The enum value becomes two hex digits, so a value of 5 gives "05"; values above 255
            // make Convert.ToByte throw OverflowException, which is not caught here.
            string content = Convert.ToByte(baudrate).ToString("X2");
            
            return writeEEPROM(sAddr, length, content);
        }

        /// <summary>
        /// Accepts only Linkback_Times and writes the enum value as one byte to address 00BE; any
        /// other setting returns false without sending.
        /// </summary>
        public bool writeEEPROM(ModuleSettingEnum settingType, Linkback_Times_Enum mType)
        {
            string sAddr = string.Empty;
            string length = string.Empty;
            EEPStatus = settingType;

            switch (settingType)
            {
                case ModuleSettingEnum.Linkback_Times: sAddr = "00BE"; length = "01"; break;
                default: return false;
            }

            string content = Convert.ToByte(mType).ToString("X2");

            return writeEEPROM(sAddr, length, content);
        }

        /// <summary>
        /// Accepts only Link_Back_Loop_Setting and writes the enum value as one byte to address
        /// 00C5; any other setting returns false without sending.
        /// </summary>
        public bool writeEEPROM(
            ModuleSettingEnum settingType, Link_Back_Loop_Setting_Enum mType)
        {
            string sAddr = string.Empty;
            string length = string.Empty;
            EEPStatus = settingType;

            switch (settingType)
            {
                case ModuleSettingEnum.Link_Back_Loop_Setting: sAddr = "00C5"; length = "01"; break;
                default: return false;
            }

            string content = Convert.ToByte(mType).ToString("X2");

            return writeEEPROM(sAddr, length, content);
        }

        /// <summary>
        /// Accepts only Lose_Link_Linkback_Times and writes the enum value as one byte to address
        /// 00C8; any other setting returns false without sending.
        /// </summary>
        public bool writeEEPROM(
            ModuleSettingEnum settingType, Lose_Link_Linkback_Times_Enum mType)
        {
            string sAddr = string.Empty;
            string length = string.Empty;
            EEPStatus = settingType;

            switch (settingType)
            {
                case ModuleSettingEnum.Lose_Link_Linkback_Times: sAddr = "00C8"; length = "01"; break;
                default: return false;
            }

            string content = Convert.ToByte(mType).ToString("X2");

            return writeEEPROM(sAddr, length, content);
        }

        /// <summary>
        /// Sends "+ISSC_R_EEP:" with address and count inside a type-2 frame and waits up to
        /// ATCMDTimeOut for ATCmdSuccess, with the reply decoded by ATCmdParse(string). A bad
        /// address format throws ParameterException to the caller, but a timeout or send error is
        /// logged and returns false.
        /// </summary>
        private bool readEEPROM(String startAddress, string length)
        {
            byte[] submitCmd = new byte[27];
            byte[] dataToRead;

            String atCommand;
            DateTime beginTime;
            bool isSuccess = false;

            try
            {
                // PadLeft with a width of 4 (or 2) minus the current length only pads strings
                // shorter than that width, so four-character addresses and two-character counts
                // pass unchanged and empty ones become "0000" and "00". Example: BTDeviceName
                // gives "+ISSC_R_EEP:000b10", 18 characters. An address longer than four
                // characters gives a negative width and throws.
                atCommand = "+ISSC_R_EEP:" + startAddress.PadLeft(4 - startAddress.Length, '0') + length.PadLeft(2 - length.Length, '0');
            }
            catch (Exception e)
            {
                throw new Exceptions.ParameterException(e.Message);
            }
            try
            {
                
                isscStatus = ISSCStatusEnum.Non;
                submitCmd[0] = 0x02;
                submitCmd[1] = 0x01;
                submitCmd[2] = 0x20;
                // Byte 3 is 0x16, 22, matching the bytes after byte 4: CR LF, the 18-character
                // command and CR LF.
                submitCmd[3] = 0x16;
                submitCmd[4] = 0x00;
                submitCmd[5] = 0x0D;
                submitCmd[6] = 0x0A;
                dataToRead = System.Text.Encoding.ASCII.GetBytes(atCommand);
                // The 27-byte buffer fits the 7 header bytes, exactly 18 command characters and
                // the closing CR LF, which is the command length every call from
                // readEEPROM(ModuleSettingEnum) produces.
                for (int i = 0; i < atCommand.Length; i++)
                    submitCmd[i + 7] = dataToRead[i];
                submitCmd[25] = 0x0D;
                submitCmd[26] = 0x0A;

                beginTime = DateTime.Now;
                ClearIOBuffer();
                _isBeParse = true;
                Send(submitCmd);

                while (true)
                {
                    if (isscStatus == ISSCStatusEnum.ATCmdSuccess)
                    {
                        _isBeParse = false;
                        isSuccess = true;
                        break;
                    }
                    else
                    {
                        //check if time out
                        if ((DateTime.Now - beginTime).TotalMilliseconds > (int)ISSCTimeoutEnum.ATCMDTimeOut)
                        {
                            _isBeParse = false;
                            throw new System.TimeoutException("readEEPROM timeout happen / process time(millisec) : " + (DateTime.Now - beginTime).TotalMilliseconds);
                        }
                    }
                    Thread.Sleep(1);
                }

                Console.WriteLine("readEEPROM::" + (DateTime.Now - beginTime).TotalMilliseconds);
            }
            catch(Exception e)
            {
                log.Debug("readEEPROM::" + e.Message);
            }

            return isSuccess;
        }

        /// <summary>
        /// Builds "+ISSC_W_EEP:" plus address, byte count and hex content into a type-2 frame sized
        /// to fit, then waits up to ATCMDWriteTimeOut for ATCmdSuccess. As with the read, format
        /// errors throw ParameterException and everything else gives false.
        /// </summary>
        private bool writeEEPROM(String startAddress, string length, String Content)
        {
            byte[] submitCmd;
            byte[] cont;
            String atCommand;
            DateTime beginTime;
            bool isSuccess = false;

            try
            {
                // The count sent is derived from the content, two hex digits per byte, so the
                // length argument is replaced: "414243" gives "03".
                int k = Content.Length / 2;
                length = k.ToString("X2");
                atCommand = "+ISSC_W_EEP:" + startAddress.ToUpper().PadLeft(4 - startAddress.Length, '0') + length + Content;
            }
            catch (Exception e)
            {
                throw new Exceptions.ParameterException(e.Message);
            }
            try
            {
                isscStatus = ISSCStatusEnum.Non;
                cont = Encoding.ASCII.GetBytes(atCommand);
                // Room for the 7 header bytes, the command characters and the closing CR LF.
                submitCmd = new byte[cont.Length + 2 + 7];
                submitCmd[0] = 0x02;
                submitCmd[1] = 0x01;
                submitCmd[2] = 0x00;
                // Byte 3 is the content length plus 22: CR LF, 18 fixed command characters and CR
                // LF. Example: LinkBackVisibility with "40" sends "+ISSC_W_EEP:00B20140" and a
                // byte 3 of 24.
                submitCmd[3] = (byte)(16 + Content.Length+6);
                submitCmd[4] = 0x00;
                submitCmd[5] = 0x0D;
                submitCmd[6] = 0x0A;
                int _curr = 7;
                for (int i = 0; i < atCommand.Length; i++)
                {
                    _curr = i + 7;
                    submitCmd[_curr] = cont[i];
                }
                submitCmd[++_curr] = 0x0D;
                submitCmd[++_curr] = 0x0A;

                beginTime = DateTime.Now;
                ClearIOBuffer();
                _isBeParse = true;
                Send(submitCmd);

                while (true)
                {
                    if (isscStatus == ISSCStatusEnum.ATCmdSuccess)
                    {
                        _isBeParse = false;
                        isSuccess = true;
                        break;
                    }
                    else
                    {
                        //check if time out
                        if ((DateTime.Now - beginTime).TotalMilliseconds > (int)ISSCTimeoutEnum.ATCMDWriteTimeOut)
                        {
                            _isBeParse = false;
                            throw new System.TimeoutException("timeout happen / process time(millisec) : " + (DateTime.Now - beginTime).TotalMilliseconds);
                        }
                    }

                    Thread.Sleep(1);
                }
                Console.WriteLine("writeEEPROM::" + (DateTime.Now - beginTime).TotalMilliseconds);
            }
            catch(Exception e)
            {
                log.Debug("writeEEPROM::" + e.Message);
            }

            return isSuccess;
        }

        /// <summary>
        /// Relays txData to the linked device inside "+ISSC_BYPASS:" and returns the reply payload
        /// of bytesToRead bytes. Unlike the other commands it lets exceptions, including the
        /// TimeoutException after ATByPassTimeOut, reach the caller, and it clears isByPassCmd on
        /// every exit.
        /// </summary>
        public byte[] ByPassSend(byte[] txData, int bytesToRead)
        {
            Console.WriteLine("ByPassSend start");

            try
            {
                // Both fields must be set before Send, because the handler reads isByPassCmd and
                // the parser compares against _bytesToRead as soon as the reply arrives.
                isByPassCmd = true;
                _bytesToRead = bytesToRead;
                isscStatus = ISSCStatusEnum.Non;
                byte[] submitCmd;
                byte[] cont;
                String atCommand = "+ISSC_BYPASS:";
                cont = Encoding.ASCII.GetBytes(atCommand);

                // Seven header bytes, the 13 command characters, the data and CR LF.
                submitCmd = new byte[cont.Length + 2 + txData.Length + 7];

                submitCmd[0] = 0x02;
                submitCmd[1] = 0x01;
                submitCmd[2] = 0x20;
                // Byte 3 counts CR LF, the command, the data and CR LF: 17 plus the data length,
                // e.g. 22 for five data bytes. Data longer than 238 bytes makes Convert.ToByte
                // throw OverflowException, which is rethrown.
                submitCmd[3] = Convert.ToByte(17 + Convert.ToByte(txData.Length));
                submitCmd[4] = 0x00;
                submitCmd[5] = 0x0D;
                submitCmd[6] = 0x0A;

                for (int i = 0; i < atCommand.Length; i++)
                    submitCmd[i + 7] = cont[i];
                // The command text fills bytes 7 to 19, so the data starts at byte 20.
                for (int i = 0; i < txData.Length; i++)
                    submitCmd[i + 20] = txData[i];
                submitCmd[20 + txData.Length] = 0x0D;
                submitCmd[20 + txData.Length + 1] = 0x0A;

                ClearIOBuffer();

                isscStatus = ISSCStatusEnum.Non;
                DateTime beginTime = DateTime.Now;

                _isBeParse = true;
                Send(submitCmd);

                while (true)
                {
                    if (isscStatus == ISSCStatusEnum.ATCmdSuccess)
                    {
                        _isBeParse = false;
                        break;
                    }
                    else
                    {
                        //check if time out
                        if ((DateTime.Now - beginTime).TotalMilliseconds > (int)ISSCTimeoutEnum.ATByPassTimeOut)
                        {
                            _isBeParse = false;
                            isByPassCmd = false;
                            throw new System.TimeoutException("ByPassSend timeout happen / process time(millisec) : " + (DateTime.Now - beginTime).TotalMilliseconds);
                        }
                    }
                    Thread.Sleep(1);
                }
                Console.WriteLine("ByPassSend::" + (DateTime.Now - beginTime).TotalMilliseconds);
            }
            catch (Exception)
            {
                isByPassCmd = false;
                throw;
            }

            isByPassCmd = false;
            // Holds the payload saved by ATCmdParse(List<byte>) for this reply.
            return RXCmd;
        }

        /// <summary>
        /// Sends txData one byte per bypass frame with byteDelay ms after each, then waits up to
        /// ATByPassTimeOut for the reply to the last frame; the timeout clock starts only after
        /// that frame and its delay. Empty txData sends nothing and ends in TimeoutException.
        /// </summary>
        public byte[] ByPassSendOneByte(byte[] txData, int bytesToRead, int byteDelay)
        {
            Console.WriteLine("ByPassSend start");

            try
            {
                isByPassCmd = true;
                _bytesToRead = bytesToRead;
                isscStatus = ISSCStatusEnum.Non;
                byte[] submitCmd;
                byte[] cont;
                String atCommand = "+ISSC_BYPASS:";
                cont = Encoding.ASCII.GetBytes(atCommand);

                for (int j = 0; j < txData.Length; j++)
                {
                    // Each frame is 23 bytes: header, command text, one data byte at position 20,
                    // then CR LF; byte 3 is fixed at 18, that is 17 plus one.
                    submitCmd = new byte[cont.Length + 2 + 1 + 7];

                    submitCmd[0] = 0x02;
                    submitCmd[1] = 0x01;
                    submitCmd[2] = 0x20;
                    submitCmd[3] = 18;
                    submitCmd[4] = 0x00;
                    submitCmd[5] = 0x0D;
                    submitCmd[6] = 0x0A;

                    for (int i = 0; i < atCommand.Length; i++)
                        submitCmd[i + 7] = cont[i];

                    submitCmd[20] = txData[j];
                    submitCmd[21] = 0x0D;
                    submitCmd[22] = 0x0A;

                    // Buffers are cleared before every frame and the handler is armed only before
                    // the last one, so replies to earlier frames are left unparsed and discarded
                    // with the next frame.
                    ClearIOBuffer();
                    if (j == txData.Length - 1)
                    {
                        isscStatus = ISSCStatusEnum.Non;
                        _isBeParse = true;
                    }
                    Send(submitCmd);
                    Thread.Sleep(byteDelay);
                }

                DateTime beginTime = DateTime.Now;

                while (true)
                {
                    if (isscStatus == ISSCStatusEnum.ATCmdSuccess)
                    {
                        _isBeParse = false;
                        break;
                    }
                    else
                    {
                        //check if time out
                        if ((DateTime.Now - beginTime).TotalMilliseconds > (int)ISSCTimeoutEnum.ATByPassTimeOut)
                        {
                            _isBeParse = false;
                            isByPassCmd = false;
                            throw new System.TimeoutException("ByPassSend timeout happen / process time(millisec) : " + (DateTime.Now - beginTime).TotalMilliseconds);
                        }
                    }
                    Thread.Sleep(1);
                }
                Console.WriteLine("ByPassSend::" + (DateTime.Now - beginTime).TotalMilliseconds);
            }
            catch (Exception)
            {
                isByPassCmd = false;
                throw;
            }

            isByPassCmd = false;
            return RXCmd;
        }

        /// <summary>
        /// Passes the command through MeterCmdUtil.AppendOneByteCheckSumToCmd and sends the result
        /// in one frame with ByPassSend, so that method's exceptions and return value pass straight
        /// to the caller.
        /// </summary>
        public override byte[] SendAndReceive(byte[] txCmdWithoutLastByteCheckSum, int rxCmdLength, int retryTimes)
        {
            txCmdWithoutLastByteCheckSum = TeldaLor.PcLink.Meter.MeterCmdUtil.AppendOneByteCheckSumToCmd(txCmdWithoutLastByteCheckSum);

            return ByPassSend(txCmdWithoutLastByteCheckSum, rxCmdLength);
        }
    }
}
