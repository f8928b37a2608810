/*
 * Drives a serial-attached Bluetooth LE module with text AT commands, then exchanges raw meter
 * bytes over the same port. The constructors open the port. ConnectMeter sends AT and then ATD
 * with the stored MAC, after which Send and Receive move binary frames. DisconnectMeter sends
 * +++AT, then ATH, and closes the port. Every AT command goes through one of two reads:
 * SendAndReceiveATCmd stops on a success marker, on "ERROR" or at its timeout, while
 * SendAndReceiveATCmdContinue listens for the full timeout. The public logMsg field is reset by
 * each exchange and holds a timestamped transcript of the latest one.
 */
using System;
using System.Collections.Generic;
using System.IO.Ports;
using System.Text;
using System.Threading;
using log4net;
using TeldaLor.PcLink.Exceptions;
using TeldaLor.PcLink.Meter;
using TeldaLor.PcLink.Meter.Record;

namespace TeldaLor.PcLink.Connection
{
    /// <summary>
    /// Works on one SerialPort instance created in the constructor; Close releases it, and
    /// ConnectMeter or DiscoveryTeldalorDeviceMac reopen it when it is closed.
    /// </summary>
    public class BLEConnection :AbstractConnection
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(BLEConnection));
        private SerialPort serialPort;
        private string macAddress;
        /// <summary>
        /// Any reply containing this text makes a marker-based read fail, unless the success marker
        /// already appeared in the same accumulated text.
        /// </summary>
        private static string errorRxATCmdValue = "ERROR";
        /// <summary>
        /// Success marker: a marker-based read returns as soon as the accumulated reply contains
        /// it.
        /// </summary>
        private static string correctRxATCmdValue = "OK";
        /// <summary>
        /// Per-command reply windows, all in milliseconds and measured from just before the command
        /// is written.
        /// </summary>
        private int timeoutForAT = 1000;
        /// <summary>
        /// Listening window for the inquiry read; a successful ATTOUT overwrites it.
        /// </summary>
        private int timeoutForATBINQ = 5000;
        private int timeoutForATD = 5000;
        private int timeoutForATH = 5000;
        private int timeoutForATWBR = 3000;
        private int timeoutForATRBR = 3000;
        private int timeoutForATWDN = 3000;
        private int timeoutForATRDN = 3000;
        /// <summary>
        /// Used as the reply window for ATTOUT.
        /// </summary>
        private int timeoutForATS307 = 3000;
        private int timeoutForATRV = 3000;
        private int timeoutForATRVP = 3000;
        private int _timeoutForATWLED = 1000;
        private int _timeoutForATRLED = 1000;
        private int _timeoutForATWPOD = 1000;
        private int _timeoutForATRPOD = 1000;
        /// <summary>
        /// Each exchange clears this, so after a call it only describes that call, except in ATWDN
        /// and ATRDN, which join two exchanges. Times use the 12-hour "hh" format.
        /// </summary>
        public string logMsg = "";

        

        /// <summary>
        /// The numeric values here are what ATWPOD sends and ATRPOD parses, as decimal text.
        /// </summary>
        public enum PODEnum : byte
        {
            False = 0,
            True = 1,
        };

        /// <summary>
        /// Values are written by ATWLED and parsed by ATRLED as decimal numbers.
        /// </summary>
        public enum LEDENum : byte
        {
            NotSet = 0,
            AdvertisingOn = 1,
            ConnectedOn = 2,
            Both = 3,
        };

        /// <summary>
        /// Each value equals the module's code for the rate; ATWBR sends it as two hex digits, so
        /// BR115200 (10) becomes "0A", and ATRBR maps those digits back.
        /// </summary>
        public enum BaudRateEnum : byte
        {
            BR115200 = 10,
            BR19200 = 5,
            BR9600 = 3,
            BR4800 = 2,
        }

        #region property

        /// <summary>
        /// ConnectMeter requires exactly 12 characters; the setter itself checks nothing.
        /// </summary>
        public string MACAddress
        {
            set { macAddress = value; }
            get { return macAddress; }
        }

        public int TimeoutForAT
        {
            set { timeoutForAT = value; }
            get { return timeoutForAT; }
        }

        public int TimeoutForATBINQ
        {
            set { timeoutForATBINQ = value; }
            get { return timeoutForATBINQ; }
        }

        public int TimeoutForATD
        {
            set { timeoutForATD = value; }
            get { return timeoutForATD; }
        }

        public int TimeoutForATH
        {
            set { timeoutForATH = value; }
            get { return timeoutForATH; }
        }

        public int TimeoutForATWBR
        {
            set { timeoutForATWBR = value; }
            get { return timeoutForATWBR; }
        }
        public int TimeoutForATRBR
        {
            set { timeoutForATRBR = value; }
            get { return timeoutForATRBR; }
        }
        public int TimeoutForATWDN
        {
            set { timeoutForATWDN = value; }
            get { return timeoutForATWDN; }
        }
        public int TimeoutForATRDN
        {
            set { timeoutForATRDN = value; }
            get { return timeoutForATRDN; }
        }

        public int TimeoutForATS307
        {
            set { timeoutForATS307 = value; }
            get { return timeoutForATS307; }
        }

        public int TimeoutForATRV
        {
            set { timeoutForATRV = value; }
            get { return timeoutForATRV; }
        }

        public int TimeoutForATRVP
        {
            set { timeoutForATRVP = value; }
            get { return timeoutForATRVP; }
        }

        public int TimeoutForATRLED
        {
            set { _timeoutForATRLED = value; }
            get { return _timeoutForATRLED; }
        }

        public int TimeoutForATWLED
        {
            set { _timeoutForATWLED = value; }
            get { return _timeoutForATWLED; }
        }
        public int TimeoutForATWPOD
        {
            set { _timeoutForATWPOD = value; }
            get { return _timeoutForATWPOD; }
        }

        public int TimeoutForATRPOD
        {
            set { _timeoutForATRPOD = value; }
            get { return _timeoutForATRPOD; }
        }
        #endregion property

        #region constructor
        /// <param name="portName">Ex: COM18</param>
        public BLEConnection(string portName,BaudRateType baudRate)
        {
            try
            {
                // The port name is upper-cased, e.g. "com18" becomes "COM18", and the port is
                // opened at once with 8 data bits, no parity and one stop bit.
                serialPort = new SerialPort(portName.ToUpper(), (int)baudRate, Parity.None, 8, StopBits.One);
                serialPort.Open();
            }
            catch (Exception e)
            {
                // Only the message of the underlying failure is kept in the wrapped exception.
                throw new CreateConnectionException(e.Message);
            }
        }

        /// <param name="macAddress">Ex:010101010101</param>
        /// <param name="portName">Ex: COM18</param>
        public BLEConnection(string macAddress, string portName, BaudRateType baudRate)
            : this(portName,baudRate)
        {
            // Runs after the chained constructor has opened the port, so a failed open never
            // stores the address.
            this.MACAddress = macAddress;
        }
        #endregion constructor

        /// <summary>
        /// Returns true only when both AT and ATD got OK; throws rather than returning false for a
        /// bad address or a port error.
        /// </summary>
        public override bool ConnectMeter()
        {
            bool isOk = false;
            try
            {
                // A null address throws here too; either way the catch below closes the port
                // before rethrowing.
                if (macAddress.Length != 12)
                    throw new ConnectToMeterException("Wrong MAC address");
                if (!serialPort.IsOpen) serialPort.Open();
                //start connection
                isOk = AT();
                // Short-circuit: ATD is sent only when the module answered the plain AT probe.
                isOk = isOk && ATD(this.MACAddress);
                return isOk;
            }
            catch (Exception e)
            {
                this.Close();
                throw e;
            }
        }

        /// <summary>
        /// Turns an "ERROR" reply or a timeout into false and logs the exception message at debug
        /// level, so callers never see those exceptions.
        /// </summary>
        private bool IsSendAndReceiveCorrectRxATCmd(string txATCmd, string correctRxATCmdValue, int timeoutInMS)
        {
            try
            {
                string atmode = this.SendAndReceiveATCmd(txATCmd, correctRxATCmdValue, timeoutInMS);
                if (atmode.Contains(correctRxATCmdValue))
                    return true;
            }
            catch (Exception e)
            {
                log.Debug(e.Message);
            }
            return false;
        }

        /// <summary>
        /// Unlike SendAndReceiveATCmd, it never stops early: it keeps collecting for the whole
        /// timeout and returns whatever arrived, possibly an empty string, without treating "ERROR"
        /// specially.
        /// </summary>
        private string SendAndReceiveATCmdContinue(string txATCmd, int timeoutInMS)
        {
            StringBuilder rxData = new StringBuilder();
            DateTime bgnTime = DateTime.Now;

            logMsg = "";
            try
            {
                logMsg += DateTime.Now.ToString("hh:mm:ss") + "send:" + txATCmd + "\r\n";
                serialPort.Write(txATCmd);
                // Polls without sleeping; the loop ends only through the timeout check.
                while (true)
                {
                    if (serialPort.BytesToRead > 0)
                    {
                        char[] chs = new char[serialPort.BytesToRead];
                        serialPort.Read(chs, 0, serialPort.BytesToRead);
                        rxData.Append(chs);
                    }
                    if ((DateTime.Now - bgnTime).TotalMilliseconds > timeoutInMS)
                    {
                        logMsg += DateTime.Now.ToString("hh:mm:ss") + "rec: " + rxData + "\r\n" ;
                        return rxData.ToString();
                    }
                }
              
            }
            catch (Exception e)
            {
                logMsg += e.Message;
                // Both buffers are discarded on failure so stale bytes are not read as the start
                // of the next reply.
                this.ClearIOBuffer();
                throw e;
            }
        }

        /// <summary>
        /// Returns the accumulated text as soon as it contains stopValueForRxATCmd. Bytes after the
        /// marker in the same read chunk are therefore included, and any later bytes stay in the
        /// port buffer.
        /// </summary>
        private string SendAndReceiveATCmd(string txATCmd, string stopValueForRxATCmd, int timeoutInMS)
        {
            StringBuilder rxData = new StringBuilder();
            DateTime bgnTime = DateTime.Now;
            logMsg = "";
            try
            {
                logMsg += DateTime.Now.ToString("hh:mm:ss") + "send:" + txATCmd + "\r\n";
                serialPort.Write(txATCmd);
                while (true)
                {
                    if (serialPort.BytesToRead > 0)
                    {
                        char[] chs = new char[serialPort.BytesToRead];
                        serialPort.Read(chs, 0, serialPort.BytesToRead);
                        rxData.Append(chs);
                        logMsg += "Length: " + rxData.Length + "\r\n";
                        logMsg += DateTime.Now.ToString("hh:mm:ss") + "rec: " + rxData + "\r\n";

                        // Checked before the error marker, so a chunk holding both "OK" and
                        // "ERROR" counts as success.
                        if (rxData.ToString().Contains(stopValueForRxATCmd))
                        {
                            log.Debug("rxATCmd : " + rxData.ToString());
                            return rxData.ToString();
                        }
                        if (rxData.ToString().Contains(errorRxATCmdValue))
                            throw new Exception("ATCMD ERROR");
                    }
                    // check if over timeoutInMS
                    if ((DateTime.Now - bgnTime).TotalMilliseconds > timeoutInMS)
                    {
                        log.Debug("SendAndReceiveATCmd::" + txATCmd + ":: time out");
                        logMsg += "time out::" + txATCmd+"\r\n";
                        throw new TimeoutException("timeout happen / process time(millisec) : " + (DateTime.Now - bgnTime).TotalMilliseconds);
                    }
                }
               
            }
            catch (Exception e)
            {
                logMsg += e.Message;
                this.ClearIOBuffer();
                throw e;
            }
        }

        /// <summary>
        /// Drops unread input and unsent output; Send and every failed AT exchange call it.
        /// </summary>
        protected override void ClearIOBuffer()
        {
            serialPort.DiscardInBuffer();
            serialPort.DiscardOutBuffer();
        }

        [Obsolete("not support this method", true)]
        public override void Send(string txCmd)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Clears both buffers first, so any unread input from before is lost. It then writes one
        /// byte at a time, sleeping TxOneByteDelayInMs after each byte and TxCommandDelayInMs after
        /// the last. A 20-byte frame therefore waits 20 × TxOneByteDelayInMs plus
        /// TxCommandDelayInMs.
        /// </summary>
        public override void Send(byte[] txCmd)
        {
            //fix bug for serial port buffer 1021byte
            this.ClearIOBuffer();           
            for (int i = 0; i < txCmd.Length; i++) {
                serialPort.Write(txCmd, i, 1);
                Thread.Sleep(TxOneByteDelayInMs);
            }
            Thread.Sleep(TxCommandDelayInMs);
        }

        [Obsolete("not support this method", true)]
        public override string Receive()
        {
            throw new NotSupportedException();
        }
        /// <summary>
        /// Uses the RxTimeoutInMs default from the base class.
        /// </summary>
        public override byte[] Receive(int rxCmdLength)
        {
            return this.Receive(rxCmdLength, RxTimeoutInMs);
        }
        /// <summary>
        /// Polls every 10 ms until at least rxCmdLength bytes are buffered, then reads exactly that
        /// many. For example, with 8 requested and 12 buffered, 8 are returned and 4 stay for the
        /// next call. On timeout it throws TimeoutException without clearing the buffers.
        /// </summary>
        public override byte[] Receive(int rxCmdLength, int rxTimeoutInMS)
        {
            byte[] rxCmd = new byte[rxCmdLength];
            DateTime bgnTime = DateTime.Now;
            while (true)
            {
                if (serialPort.BytesToRead >= rxCmdLength)
                {//receive data over condition
                    serialPort.Read(rxCmd, 0, rxCmdLength);
                    break;
                }

                if ((DateTime.Now - bgnTime).TotalMilliseconds > rxTimeoutInMS)
                {
                    throw new TimeoutException("timeout happen / process time(millisec) : " + (DateTime.Now - bgnTime).TotalMilliseconds);
                }
                Thread.Sleep(10);
            }
            log.Debug("rxCmd : " + MeterCmdUtil.ConvertToHexString(rxCmd)+" / process time(millisec) : " + (DateTime.Now - bgnTime).TotalMilliseconds);
            return rxCmd;
        }

        public override void DisconnectBluetooth()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Sends +++AT first; only when that gets OK does it hang up with ATH, whose result is not
        /// checked, and clear the buffers. The finally block closes the port in every case.
        /// </summary>
        public override void DisconnectMeter()
        {
            try
            {
                if (ChangeATMode())
                {
                    ATH();
                    ClearIOBuffer();
                }
            }
            catch (Exception e)
            {
                throw e;
            }
            finally
            {
                this.Close();
            }
        }

        /// <summary>
        /// Does nothing if the port was never created or is already closed, so it can be called
        /// again after a disconnect.
        /// </summary>
        public void Close()
        {
            if (serialPort != null && serialPort.IsOpen)
            {
                serialPort.Close();
            }
        }

        #region read/write module function
        /// <summary>
        /// Tries to enter AT mode first without checking the result. Only BTDeviceName is handled;
        /// any other setting returns false without sending a write.
        /// </summary>
        public bool writeEEPROM(ModuleSettingEnum settingType, string content)
        {
            ChangeATMode();
            switch (settingType)
            {
                case ModuleSettingEnum.BTDeviceName:
                    return ATWDN(content);
            }
            return false;
        }

        /// <summary>
        /// Same pattern as the string overload, but only BaudRate is acted on.
        /// </summary>
        public bool writeEEPROM(ModuleSettingEnum settingType, BLEConnection.BaudRateEnum baudrate)
        {
            ChangeATMode();
            switch (settingType)
            {
                case ModuleSettingEnum.BaudRate:
                    return ATWBR(baudrate);
            }
            return false;
        }

        /// <summary>
        /// Returns "" for settings other than the two handled here, and also when the underlying
        /// read fails.
        /// </summary>
        public string readEEPROM(ModuleSettingEnum settingType)
        {
            ChangeATMode();
            switch (settingType)
            {
                case ModuleSettingEnum.BTDeviceName:
                    return this.ATRDN();
                case ModuleSettingEnum.BaudRate:
                    return this.ATRBR();
            }
            return "";
        }
        #endregion read/write module function

        #region AT Commands
  
        public bool AT()
        {
            // Sent as plain "AT" with no line terminator, as every command here is written.
            bool isOk = IsSendAndReceiveCorrectRxATCmd("AT", correctRxATCmdValue, TimeoutForAT);
            log.Debug("AT::"+isOk);
            return isOk;
        }

        /// <summary>
        /// Listens for the whole TimeoutForATBINQ window and adds addresses to the caller's list
        /// without clearing it first. Each reply line is trimmed; a line of at least 12 characters
        /// containing "RSSI" contributes the 12 characters that end one character before "RSSI".
        /// For example, with "RSSI" at index 13 it takes indexes 0 to 11. Any exception is logged
        /// and yields false, but addresses already added stay in the list.
        /// </summary>
        public bool ATBINQ(ref List<string> macList)
        {
            try
            {
                string macRes = this.SendAndReceiveATCmdContinue("AT+BINQ", timeoutForATBINQ);
                macRes = macRes.Replace("\r", "");
                string[] lines = macRes.Split(new char[] { '\n' });
                int rssiIndex = 0;
                int i = 0;
                for (; i < lines.Length; i++)
                {
                    lines[i] = lines[i].Trim();
                    rssiIndex = lines[i].IndexOf("RSSI");
                    if (lines[i].Length >= 12 && rssiIndex > -1)
                        macList.Add(lines[i].Substring(rssiIndex - 13, 12));
                }

                return true;
            }
            catch (Exception e)
            {
                log.Debug(e.Message);
            }

            return false;
        }

        /// <param name="mac">ex 000000000001</param>
        public bool ATD(string mac)
        {
            // Sent as "ATD " plus the address, e.g. "ATD 000000000001".
            bool isOk = IsSendAndReceiveCorrectRxATCmd("ATD " + mac, correctRxATCmdValue, TimeoutForATD);
            log.Debug("ATD::" + isOk);
            // Pauses one second whether or not OK arrived, so ConnectMeter returns at least a
            // second after the reply.
            System.Threading.Thread.Sleep(1000);
            return isOk;
        }

        public bool ATH()
        {
            bool isOk = IsSendAndReceiveCorrectRxATCmd("ATH", correctRxATCmdValue, TimeoutForATH);
            log.Debug("ATH::" + isOk);
            return isOk; 
        }

        /// <summary>
        /// Splits the name into two 9-character parts, sent as ATWDN1 and ATWDN2. For "ABCDEFGHIJK"
        /// that is "ABCDEFGHI" and "JK"; a name of up to 9 characters sends an empty second part,
        /// and characters beyond 18 are dropped. The second command is sent only if the first got
        /// OK.
        /// </summary>
        public bool ATWDN(string deviceName)
        {
            string dev1 = "";
            string dev2 = "";
            bool isOk = false;
            string tempLogMsg = "";

            if (deviceName.Length >= 9)
                dev1 = deviceName.Substring(0, 9);
            else
                dev1 = deviceName;

            dev2 = deviceName.Length > 9 ? deviceName.Substring(9, deviceName.Length > 18 ? 9 : deviceName.Length - 9) : "";
            if (IsSendAndReceiveCorrectRxATCmd("ATWDN1 " + dev1, correctRxATCmdValue, TimeoutForATWDN))
            {
                // Saves each exchange's transcript, because the next call resets logMsg.
                tempLogMsg += logMsg;
                if (IsSendAndReceiveCorrectRxATCmd("ATWDN2 " + dev2, correctRxATCmdValue, TimeoutForATWDN)) {
                    isOk = true;
                }
                tempLogMsg += logMsg;
            }
            logMsg = tempLogMsg;
            log.Debug("ATWDN::" + isOk);
            return isOk;
        }

        /// <summary>
        /// Enum values without a case here make it return false without sending anything.
        /// </summary>
        public bool ATWBR(BaudRateEnum baudRate)
        {
            string baudRateHex = string.Empty;
            switch (baudRate)
            {
                case BaudRateEnum.BR115200:
                    baudRateHex = "0A";
                    break;
                case BaudRateEnum.BR19200:
                    baudRateHex = "05";
                    break;
                case BaudRateEnum.BR9600:
                    baudRateHex = "03";
                    break;
                case BaudRateEnum.BR4800:
                    baudRateHex = "02";
                    break;
                default:
                    return false;
            }
            bool isOk = IsSendAndReceiveCorrectRxATCmd("ATWBR " + baudRateHex, correctRxATCmdValue, TimeoutForATWBR);
            log.Debug("ATWBR::" + isOk);
            return isOk;
        }

        /// <summary>
        /// Takes the first two characters of the reply and maps them back to an enum name such as
        /// "BR9600". Unknown codes, short replies, errors and timeouts all give "".
        /// </summary>
        public string ATRBR()
        {
            string baudRate = "";
            try
            {
                string rxMsg = this.SendAndReceiveATCmd("ATRBR", correctRxATCmdValue, TimeoutForATRBR);
                string tempData = rxMsg.Substring(0, 2);
                switch (tempData)
                {
                    case "0A":
                        baudRate = BaudRateEnum.BR115200.ToString();
                        break;
                    case "05":
                        baudRate = BaudRateEnum.BR19200.ToString();
                        break;
                    case "03":
                        baudRate = BaudRateEnum.BR9600.ToString();
                        break;
                    case "02":
                        baudRate = BaudRateEnum.BR4800.ToString();
                        break;
 
                }
              
                return baudRate;
            }
            catch (Exception e)
            {
                log.Debug(e.Message);
            }

            return baudRate;
        }

        /// <summary>
        /// Reads the two name halves stored by ATWDN1 and ATWDN2 and joins them. Each reply loses
        /// its CR LF pairs and then its last two characters, expected to be the OK marker that
        /// ended the read. NUL characters are then removed from the joined text, and a failure in
        /// either read returns "".
        /// </summary>
        public string ATRDN()
        {
            string rxDevice = "";
            string tempLogMsg = "";
        
            try
            {
                string device1 = this.SendAndReceiveATCmd("ATRDN1", correctRxATCmdValue, TimeoutForATRDN);
                tempLogMsg += logMsg;
                string device2 = this.SendAndReceiveATCmd("ATRDN2", correctRxATCmdValue, TimeoutForATRDN);
                tempLogMsg += logMsg;
                device1 = device1.Replace("\r\n", "");
                device1 = device1.Substring(0, device1.Length - 2);
                device2 = device2.Replace("\r\n", "");
                device2 = device2.Substring(0, device2.Length - 2);
                rxDevice = (device1 + device2).Replace("\0", "");
                logMsg = tempLogMsg;
                return rxDevice;
            }
            catch (Exception e)
            {
                log.Debug(e.Message);
            }

            return rxDevice;
        }

        /// <param name="Timeout">0x00 ~0xFF, unit is second</param>
        public bool ATTOUT(int Timeout)
        {
            bool IsSuccess = false;
            try
            {
                IsSuccess = IsSendAndReceiveCorrectRxATCmd("ATTOUT " + Timeout.ToString(), correctRxATCmdValue, TimeoutForATS307);
                // On success the inquiry window becomes one second longer than the value sent: 10
                // gives (10 + 1) × 1000 = 11000 ms for TimeoutForATBINQ. The number is sent as
                // decimal text.
                if (IsSuccess) 
                    this.TimeoutForATBINQ = (Timeout + 1) * 1000;

                log.Debug("ATTOUT::" + IsSuccess);
            }
            catch (Exception e)
            {
                log.Debug(e.Message);
            }

            return IsSuccess;
        }

        /// <summary>
        /// Returns the raw reply including the OK marker, or "" when the read fails.
        /// </summary>
        public string ATRV()
        {
            string str = "";
            try
            {
                str = this.SendAndReceiveATCmd("ATRV", correctRxATCmdValue, TimeoutForATRV);
                log.Debug("ATRV::" + str);
            }
            catch (Exception e)
            {
                log.Debug(e.Message);
            }
            return str;
        }

        /// <summary>
        /// Same as ATRV, for the ATRVP command and its own timeout.
        /// </summary>
        public string ATRVP()
        {
            string str = "";
            try
            {
                str = this.SendAndReceiveATCmd("ATRVP", correctRxATCmdValue, TimeoutForATRVP);
                log.Debug("ATRVP::" + str);
            }
            catch (Exception e)
            {
                log.Debug(e.Message);
            }
            return str;
        }

        /// <summary>
        /// Parses the first two reply characters as a decimal byte, so "01" gives PODEnum.True. On
        /// a timeout, "ERROR" or unparsable text it returns false and leaves podStatus unchanged.
        /// </summary>
        public bool ATRPOD(ref PODEnum podStatus)
        {
            string tempData = String.Empty;
            bool isOK = false;
            try
            {
                tempData = this.SendAndReceiveATCmd("ATRPOD", correctRxATCmdValue, TimeoutForATRPOD);
                podStatus = (PODEnum)Convert.ToByte(tempData.Substring(0, 2));
                isOK = true;
                log.Debug("ATRPOD::" + tempData);
            }
            catch (Exception e)
            {
                log.Debug(e.Message);
            }

            return isOK;
        }

        public bool ATWPOD(PODEnum mPOD)
        {
            // Sends the numeric value in decimal, e.g. PODEnum.True becomes "ATWPOD 1".
            string txData = Convert.ToByte(mPOD).ToString();
            bool isOK = IsSendAndReceiveCorrectRxATCmd("ATWPOD " + txData, correctRxATCmdValue, TimeoutForATWPOD);
            log.Debug("ATWPOD::" + isOK);
            return isOK;
        }

        /// <summary>
        /// Same parsing as ATRPOD: "03" gives LEDENum.Both.
        /// </summary>
        public bool ATRLED(ref LEDENum ledStatus)
        {
            string tempData = String.Empty;
            bool isOK = false;
            try
            {
                tempData = this.SendAndReceiveATCmd("ATRLED", correctRxATCmdValue, TimeoutForATRLED);
                ledStatus = (LEDENum)Convert.ToByte(tempData.Substring(0, 2));
                isOK = true;
                log.Debug("ATRLED::" + tempData);
            }
            catch (Exception e)
            {
                log.Debug(e.Message);
            }

            return isOK;
        }

        public bool ATWLED(LEDENum mLED)
        {
            // E.g. LEDENum.ConnectedOn is sent as "ATWLED 2".
            string txData = Convert.ToByte(mLED).ToString();
            bool isOK = IsSendAndReceiveCorrectRxATCmd("ATWLED " + txData, correctRxATCmdValue, TimeoutForATWLED);
            log.Debug("ATWLED::" + isOK);
            return isOK;
        }

        /// <summary>
        /// Sends "+++AT" with the plain AT timeout and reports whether OK came back; failures are
        /// logged, not thrown.
        /// </summary>
        public bool ChangeATMode()
        {
            bool isOk = false;
            try
            {
                isOk = this.IsSendAndReceiveCorrectRxATCmd("+++AT", correctRxATCmdValue, TimeoutForAT);
                log.Debug("+++AT::" + isOk);
            }
            catch (Exception e)
            {
                log.Debug(e.Message);
            }
            return isOk;
        }

        /// <summary>
        /// Sends "ATD" without an address, using the plain AT timeout, and reports whether OK came
        /// back.
        /// </summary>
        public bool ChangeTeldalorBusMode()
        {
            bool isOk = false;
            try
            {
                isOk = this.IsSendAndReceiveCorrectRxATCmd("ATD", correctRxATCmdValue, TimeoutForAT);
                log.Debug("ATD::" + isOk);
            }
            catch (Exception e)
            {
                log.Debug(e.Message);
            }
            return isOk;
        }
        #endregion AT Commands
        #region discovery

        /// <summary>
        /// Opens the port if needed, runs the inquiry and returns the addresses found. When the
        /// inquiry reports failure it returns a new empty list, dropping any partial results. When
        /// the flag is true the port is closed even if an exception escapes.
        /// </summary>
        public List<string> DiscoveryTeldalorDeviceMac(bool isReleaseHardwareResourceAfterInvoke)
        {
            List<string> teldalorDeviceMacs;

            try
            {
                if (!serialPort.IsOpen) serialPort.Open();
                teldalorDeviceMacs = new List<string>();
                if (this.ATBINQ(ref teldalorDeviceMacs))
                    return teldalorDeviceMacs;
                return new List<string>();
            }
            finally
            {
                if (isReleaseHardwareResourceAfterInvoke) this.Close();
            }
        }
        #endregion discovery        
    }
}
