/*
 * Drives a Bluetooth serial adapter with text AT commands to find and dial a blood-pressure meter,
 * then carries binary meter commands over the same port. Construction opens the port only to check
 * that the adapter answers AT, then closes it again; DiscoveryTeldalorDeviceMac and ConnectMeter
 * reopen it when needed. ConnectMeter either dials a known MAC or tries each discovered one, and
 * sets isMeterConnected. While that flag is set, later calls return at once, until DisconnectMeter
 * switches the adapter back to command mode, hangs up and closes the port. Every AT exchange goes
 * through SendAndReceiveATCmd, which collects reply text until an expected token arrives or a
 * timeout passes.
 */
using log4net;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO.Ports;
using System.Text;
using System.Threading;
using TeldaLor.PcLink.Exceptions;
using TeldaLor.PcLink.Meter;


namespace TeldaLor.PcLink.Connection
{
    public class StollmannBluetoothConnection : AbstractConnection
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(StollmannBluetoothConnection));
        /// <summary>
        /// Opened and closed many times; the constructor leaves it closed, so each public operation
        /// that talks to the adapter opens it first.
        /// </summary>
        private SerialPort serialPort = null;
        /// <summary>
        /// Set by the MAC constructor or by the first discovered device that answers in
        /// ConnectMeter; stays null until one of these happens.
        /// </summary>
        private string macAddress = null;

        /// <summary>
        /// Set on success by ConnectMeter (or ConnectMeterForISSC) and cleared in DisconnectMeter's
        /// finally block; while true, ConnectMeter skips all AT traffic.
        /// </summary>
        private bool isMeterConnected = false;

        /// <summary>
        /// 建立藍芽連接
        /// </summary>
        /// <param name="macAddress">血壓計的BT MAC</param>
        /// <param name="portName">Com port</param>
        /// <param name="baudRate">波特率</param>
        public StollmannBluetoothConnection(string macAddress, string portName, BaudRateType baudRate)
            : this(portName, baudRate)
        {
            // Runs after the port-only constructor has already checked the adapter, so a failing
            // adapter throws before the MAC is stored.
            isAssignMac = true;
            this.macAddress = macAddress;

        }

        /// <summary>
        /// True only when the caller supplied the MAC; ConnectMeter then retries that MAC instead
        /// of falling back to discovery.
        /// </summary>
        private bool isAssignMac = false;
        /// <summary>
        /// 建立藍芽連接
        /// </summary>
        /// <param name="portName">Com port</param>
        /// <param name="baudRate">波特率</param>
        public StollmannBluetoothConnection(string portName, BaudRateType baudRate)
        {
            try
            {
                // The port name is upper-cased; the line settings are fixed at 8 data bits, no
                // parity and one stop bit.
                serialPort = new SerialPort(portName.ToUpper(), (int)baudRate, Parity.None, 8, StopBits.One);
                serialPort.Open();
  
                    // A false AT result is thrown here and then rewrapped by the catch below, so
                    // callers only ever see CreateConnectionException carrying the message.
                    if (!AT())
                    {
                        throw new CreateConnectionException("Send Stollmann AT commmand fail");
                    }
            

            }
            catch (Exception e)
            {
                throw new CreateConnectionException(e.Message);
            }
            finally
            {
                // Also runs on success, so a newly built instance always holds a closed port.
                if (serialPort != null && serialPort.IsOpen)
                {
                    serialPort.Close();
                }
            }
        }

        /// <summary>
        /// 取目前連接的COM Port
        /// </summary>
        public string PortName { get { return serialPort.PortName; } }

        /// <summary>
        /// 取目前連接的Baud Rate
        /// </summary>
        public BaudRateType BaudRate { get { return (BaudRateType)serialPort.BaudRate; } }

        /// <summary>
        /// 回傳目前BT連接中的血壓計的BT MAC
        /// </summary>
        public string MacAddress { get { return macAddress; } }

        /// <summary>
        /// 取得所有在可BT連線範圍內的血壓計的BT-MAC
        /// </summary>
        /// <param name="isReleaseHardwareResourceAfterInvoke">若為true當此function執行結束時會釋放所佔用的硬體資源(ex:serial port)</param>
        /// <returns></returns>
        public List<string> DiscoveryTeldalorDeviceMac(bool isReleaseHardwareResourceAfterInvoke)
        {
            try
            {

                if (!serialPort.IsOpen)
                {
                    serialPort.Open();
                }


                List<string> bluetoothMACList = new List<string>();
                // ATBINQ returns false only when the inquiry times out or fails; the method then
                // returns an empty list, the same result as when no device answers.
                if (ATBINQ(ref bluetoothMACList))
                {
                    return bluetoothMACList;
                }

                return new List<string>();
            }
            finally
            {
                // Pass false to keep the port open for the dial attempts that follow, as
                // ConnectMeter does.
                if (isReleaseHardwareResourceAfterInvoke)
                {
                    if (serialPort != null && serialPort.IsOpen)
                    {
                        serialPort.Close();
                    }
                }
            }


        }

        /// <summary>
        /// Prepare to use this instance to get data from Meter.
        /// </summary>
        /// <exception cref="PcLinkException">除了I/O失敗之外的既定異常錯誤</exception>
        public override bool ConnectMeter()
        {
            try
            {
                //嘗試連接血壓計
                //若已連接過讓此次直接return true

                if (isMeterConnected)
                {
                    return true;
                }

                //若Serial port並未被Open則開啟
                if (!serialPort.IsOpen)
                {
                    serialPort.Open();
                }


                //非第一次連接血壓計且持有血壓計的BluetoothMAC
                if (macAddress != null && ATS318() && ATD(macAddress) && IsMeterAlive(RetryTimes))
                {
                    // Reached only after ATS318, dialing the stored MAC and
                    // IsMeterAlive(RetryTimes) all succeed; each step is skipped once an earlier
                    // one fails.
                    isMeterConnected = true;
                }
                //非第一次連接血壓計且持有血壓計的BluetoothMAC
                else if (isAssignMac)
                {
                    // If the first attempt with an assigned MAC fails, the same three steps run
                    // once more and their result is kept; an assigned MAC never leads to
                    // discovery.
                    isMeterConnected = ATS318() && ATD(macAddress) && IsMeterAlive(RetryTimes);
                }
                //第一次連接血壓計(尚未持有血壓計的BluetoothMAC)
                else
                {
                    //先取得週遭的血壓計BT MAC
                    List<string> bluetoothMacList = DiscoveryTeldalorDeviceMac(false);

                    //將週遭的血壓計BT MAC一個一個取出來嘗試連接看看是否為目前所在的血壓計
                    for (int i = 0; i < bluetoothMacList.Count; i++)
                    {
                        // Reached when no MAC is known, or when a MAC found by an earlier
                        // discovery no longer answers. Candidates are tried in inquiry order and
                        // the first that connects is stored; an empty list leaves the result
                        // false.
                        if (ATS318() && ATD(bluetoothMacList[i]) && IsMeterAlive(RetryTimes))
                        {
                            this.macAddress = bluetoothMacList[i];
                            isMeterConnected = true;
                            break;
                        }
                    }


                }

                // A false result leaves the port open.
                return isMeterConnected;
            }
            catch (Exception e)
            {
                // An exception from the port or an AT exchange closes the port before it is
                // rethrown; isMeterConnected stays false.
                if (serialPort != null && serialPort.IsOpen)
                {
                    serialPort.Close();
                }
                throw e;
            }

        }

        /// <summary>
        /// 特別給ISSC的slave暫時用的
        /// </summary>
        /// <returns></returns>
        private bool ConnectMeterForISSC()
        {
            try
            {
                //嘗試連接血壓計
                //若已連接過讓此次直接return true

                if (isMeterConnected)
                {
                    return true;
                }

                //若Serial port並未被Open則開啟
                if (!serialPort.IsOpen)
                {
                    serialPort.Open();
                }
                //非第一次連接血壓計且持有血壓計的BluetoothMAC
                if (isAssignMac)
                {

                    // Unlike ConnectMeter, an assigned MAC gets a single attempt here, prepared
                    // with ATS318ISSC instead of ATS318.
                    isMeterConnected = ATS318ISSC() && ATD(macAddress) && IsMeterAlive(RetryTimes);
                }
                else if (macAddress != null && ATS318ISSC() && ATD(macAddress) && IsMeterAlive(RetryTimes))
                {
                    isMeterConnected = true;
                }
                //第一次連接血壓計(尚未持有血壓計的BluetoothMAC)
                else
                {
                    //先取得週遭的血壓計BT MAC
                    List<string> bluetoothMacList = DiscoveryTeldalorDeviceMac(false);

                    //將週遭的血壓計BT MAC一個一個取出來嘗試連接看看是否為目前所在的血壓計
                    for (int i = 0; i < bluetoothMacList.Count; i++)
                    {
                        if (ATS318() && ATD(bluetoothMacList[i]) && IsMeterAlive(RetryTimes))
                        {
                            this.macAddress = bluetoothMacList[i];
                            isMeterConnected = true;
                            break;
                        }
                    }
                }

                return isMeterConnected;
            }
            catch (Exception e)
            {
                if (serialPort != null && serialPort.IsOpen)
                {
                    serialPort.Close();
                }
                throw e;
            }

        }

        /// <summary>
        /// finish this time working with Meter.
        /// </summary>
        /// <exception cref="PcLinkException">除了I/O失敗之外的既定異常錯誤</exception>
        public override void DisconnectMeter()
        {
            try
            {
                if (isMeterConnected)
                {


                    // The escape sequence comes before ATH so that the hang-up reaches the adapter
                    // as a command; neither step's result is checked, because a failing step just
                    // returns false.
                    ChangeToATMode();


                    ATH();
                    // Discards leftover reply text so it cannot mix with the next exchange.
                    ClearIOBuffer();


                }
            }
            catch (Exception e)
            {
                throw e;
            }
            finally
            {
                // The port is closed and the flag cleared even when a step throws, so the next
                // ConnectMeter starts over with dialing.
                if (serialPort != null && serialPort.IsOpen)
                {
                    serialPort.Close();
                }
                isMeterConnected = false;
            }
        }

        /// <summary>
        /// 中斷與血壓計的藍芽連線
        /// </summary>
        public override void DisconnectBluetooth()
        {
            throw new NotSupportedException();
        }

        //protect method:
        protected override void ClearIOBuffer()
        {
            serialPort.DiscardInBuffer();
            serialPort.DiscardOutBuffer();
        }

        /// <summary>
        ///  Write to a serial port
        /// </summary>
        public override void Send(byte[] txCmd)
        {
            log.Debug("txCmd : " + MeterCmdUtil.ConvertToHexString(txCmd));

            // Bytes go out one at a time, with TxOneByteDelayInMs after each byte and
            // TxCommandDelayInMs after the last. For example, a 7-byte command with 5 ms and 50 ms
            // delays takes at least 85 ms.
            for (int i = 0; i < txCmd.Length; i++)
            {
                serialPort.Write(txCmd, i, 1);
                Thread.Sleep(TxOneByteDelayInMs);
            }
            System.Threading.Thread.Sleep(TxCommandDelayInMs);
        }

        /// <summary>
        /// Write to a serial port
        /// </summary>
        [Obsolete("not support this method", true)]
        public override void Send(string txCmd)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Read rxCmdLength bytes from the serial port using the RxTimeoutInMS value
        /// </summary>
        public override byte[] Receive(int rxCmdLength)
        {
            return this.Receive(rxCmdLength, RxTimeoutInMs);
        }

        /// <summary>
        /// Read a string from the serial port
        /// </summary>
        [Obsolete("not support this method", true)]
        public override string Receive()
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Read rxCmdLength bytes from the serial port with rxTimeoutInMS value
        /// </summary>
        public override byte[] Receive(int rxCmdLength, int rxTimeoutInMS)
        {
            byte[] rxByteCmd = new byte[rxCmdLength];
            DateTime t1 = DateTime.Now;
            while (true)
            {
                // Waits until the whole reply is buffered before reading; any bytes beyond
                // rxCmdLength stay in the input buffer for the next call.
                if (serialPort.BytesToRead >= rxCmdLength)
                {
                    serialPort.Read(rxByteCmd, 0, rxCmdLength);
                    break;
                }
                else if ((DateTime.Now - t1).TotalMilliseconds > rxTimeoutInMS)
                {
                    // The timeout is measured from entry and checked only while too few bytes are
                    // buffered, polling every 10 ms.
                    throw new TimeoutException("timeout happen / process time(millisec) : " + (DateTime.Now - t1).TotalMilliseconds);
                }
                System.Threading.Thread.Sleep(10);
            }
            log.Debug("rxCmd : " + MeterCmdUtil.ConvertToHexString(rxByteCmd) +
                    " / process time(millisec) : " + (DateTime.Now - t1).TotalMilliseconds);

            return rxByteCmd;
        }


        /// <summary>
        ///  check send and receive correct rxATCmd(Delimiter '\n', '\r')
        /// </summary>
        private bool IsSendAndReceiveCorrectRxATCmd(string txATCmd, string correctRxATCmdValue, int timeoutInMS)
        {
            try
            {
                // SendAndReceiveATCmd returns only once the token is present, so a false result
                // here comes from a logged timeout or port error.
                string rxATCmd = SendAndReceiveATCmd(txATCmd, correctRxATCmdValue, timeoutInMS);
                if (rxATCmd.Contains(correctRxATCmdValue))
                {
                    return true;
                }
            }
            catch (Exception e)
            {
                log.Debug(e.Message);
            }

            return false;
        }

        /// <summary>
        /// send and receive until OK/CONNECT/ERROR/NO CARRIER/BUSY(Delimiter '\n', '\r')
        /// </summary>
        private string SendAndReceiveATCmd(string txATCmd, string stopValueForRxATCmd, int timeoutInMS)
        {
            StringBuilder stringData = new StringBuilder();
            DateTime t1 = DateTime.Now;

            try
            {
                // Write(string) sends the text through the port's Encoding; the timer starts
                // before the write, so the timeout also covers sending.
                serialPort.Write(txATCmd);

                while (true)
                {
                    if (serialPort.BytesToRead > 0)
                    {
                        // Replies arrive in pieces, so the text is accumulated and the whole
                        // buffer, including echoes, is searched each time. Only
                        // stopValueForRxATCmd ends the wait, so a reply such as ERROR keeps the
                        // loop running until the timeout.
                        stringData.Append(serialPort.ReadExisting());
                        if (stringData.ToString().Contains(stopValueForRxATCmd))
                        {
                            log.Debug("rxATCmd : " + stringData.ToString());
                            return stringData.ToString();
                        }
                    }

                    if ((DateTime.Now - t1).TotalMilliseconds > timeoutInMS)
                    {
                        log.Debug("SendAndReceiveATCmd::" + txATCmd + ":: time out");
                        throw new TimeoutException("timeout happen / process time(millisec) : " + (DateTime.Now - t1).TotalMilliseconds);
                    }
                    System.Threading.Thread.Sleep(1);
                }
            }
            catch (Exception e)
            {
                // Clears both buffers after a timeout or port error, so stale reply text cannot
                // satisfy the next command's check.
                ClearIOBuffer();
                throw e;
            }
        }

        private bool AT()
        {
            // Used by the constructor to confirm that the adapter answers at all; waits up to 1000
            // ms for OK.
            bool isOK = IsSendAndReceiveCorrectRxATCmd("\rAT\r", "OK", 1000);
            log.Debug("AT::" + isOK);
            return isOK;
        }

        private bool ATS318()
        {
             // Sent before every dial attempt in ConnectMeter; waits up to 600 ms for OK.
             bool isOK = IsSendAndReceiveCorrectRxATCmd("ATS318=111111\r", "OK", 600);
            log.Debug("ATS318::" + isOK);
            return isOK;
        }

        private bool ATS318ISSC()
        {
            return IsSendAndReceiveCorrectRxATCmd("ATS318=0000\r", "OK", 600);
        }

        private bool ATBINQ(ref List<string> macList)
        {
            try
            {
                // The inquiry may take up to 30000 ms and ends at the first OK in the collected
                // text. On timeout the method returns false before Clear runs, so macList keeps
                // whatever it held.
                string rxATCmd = SendAndReceiveATCmd("AT+BINQ 0x1F00\r", "OK", 30000);
                macList.Clear();
                string[] txtList = rxATCmd.Split('\n');

                for (int i = 0; i < txtList.Length; i++)
                {
                    // Lines of at least 12 characters that do not contain BINQ, which excludes the
                    // echoed command, give their first 12 characters as a MAC, added only once.
                    // Short lines such as OK are skipped.
                    if (txtList[i].Length >= 12 && txtList[i].Contains("BINQ") == false)
                    {
                        if (macList.Contains(txtList[i].Substring(0, 12)) == false)
                            macList.Add(txtList[i].Substring(0, 12));

                    }
                }
                return true;
            }
            catch (Exception e)
            {
                log.Debug(e.Message);
            }

            return false;
        }

        private bool ATD(string mac)
        {
            // Dialing waits up to 8000 ms for CONNECT; the MAC text is sent exactly as given.
            bool isOK = IsSendAndReceiveCorrectRxATCmd("ATD " + mac + "\r", "CONNECT", 8000);
            log.Debug("ATD::" + isOK);
           
            return isOK;
        }

        private bool ATH()
        {
            // Success of the hang-up is signalled by NO CARRIER within 5000 ms.
            bool isOK = IsSendAndReceiveCorrectRxATCmd("ATH\r", "NO CARRIER", 5000);
            log.Debug("ATH::" + isOK);
            return isOK;
        }

        private bool ChangeToATMode()
        {
            // Sent with no trailing carriage return; waits up to 3000 ms for OK.
            bool isOK = IsSendAndReceiveCorrectRxATCmd("+++AT", "OK", 3000);
            log.Debug("ChangeToATMode::" + isOK);
            return isOK;
        }
    }
}
