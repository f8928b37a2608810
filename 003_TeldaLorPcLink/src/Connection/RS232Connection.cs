/*
 * Wraps a System.IO.Ports.SerialPort as a meter connection that derives from AbstractConnection.
 * The three constructors all set 8 data bits, no parity, one stop bit, and DTR and RTS raised.
 * They differ in whether the port stays open, whether a baud-rate probe and switch runs, and
 * whether the link is flagged as Bluetooth. ConnectMeter reopens the port and checks the meter
 * with the base class's liveness helpers, and the two disconnect methods close it. Send paces
 * outgoing bytes, and the Receive overloads poll every millisecond until enough data arrives or a
 * timeout passes. Every member uses the shared serialPort field, and _isBT decides whether
 * failures and DisconnectMeter leave it open.
 */
using System;
using System.Threading;
using log4net;

namespace TeldaLor.PcLink.Connection
{
    /// <summary>
    /// It is a RS232Connection class, it derives from AbstractConnection.
    /// </summary>
    public class RS232Connection : AbstractConnection
    {
        private static readonly ILog log =
            LogManager.GetLogger(typeof(RS232Connection));

        /// <summary>
        /// Created by a constructor and used by every other member; it stays null when the
        /// initialization constructor is called with isInitTd8888 false.
        /// </summary>
        private System.IO.Ports.SerialPort serialPort;

        /// <summary>
        /// Passed to both liveness checks in ConnectMeter.
        /// </summary>
        private int connectRetryTime = 2;
        /// <summary>
        /// When true, ConnectMeter's failure paths and DisconnectMeter leave the port open, so only
        /// DisconnectBluetooth closes it; only the Bluetooth constructor sets it.
        /// </summary>
        private bool _isBT = false;
        /// <summary>
        /// Initializes a new instance of the RS232Connection class.
        /// </summary>
        /// <param name="portName">Port name to be used.</param>
        /// <param name="baudRate">Baud rate to be used.</param>
        /// <exception cref="CreateConnectionException">Thrown when error occurs.</exception>
        public RS232Connection(string portName, BaudRateType baudRate)
        {
            // A null portName raises inside this try, so it also comes out as
            // CreateConnectionException.
            try
            {
                // Names beginning with '/' keep their case; every other name is upper-cased.
                serialPort = new System.IO.Ports.SerialPort(portName.StartsWith("/") ? portName : portName.ToUpper());
                serialPort.Parity = System.IO.Ports.Parity.None;
                serialPort.StopBits = System.IO.Ports.StopBits.One;
                serialPort.DataBits = 8;
                // RxTimeoutInMs comes from the base class, so blocking reads on the port time out
                // after the same period that the Receive loops use.
                serialPort.ReadTimeout = RxTimeoutInMs;
                serialPort.DtrEnable = true;
                serialPort.RtsEnable = true;
                serialPort.BaudRate = (int)baudRate;
                // Opening here checks that the port can be opened with these settings at all.
                serialPort.Open();

                log.Debug("RS232Connection::isBT=" + _isBT.ToString());
            }
            catch (Exception e)
            {
                log.Debug("RS232Connection catch ::" + e.Message);
                throw new Exceptions.CreateConnectionException(e.Message);
            }
            finally
            {
                // The finally block runs on success too, so this constructor always returns with
                // the port closed, and ConnectMeter must reopen it before any I/O.
                if (serialPort != null)
                {
                    if (serialPort.IsOpen == true)
                    {
                        log.Debug("RS232Connection::E1");
                        serialPort.Close();

                        log.Debug("RS232Connection::E2");
                    }
                }
            }
        }

        /// <summary>
        /// Initializes a new instance of the RS232Connection class.
        /// </summary>
        /// <remarks>
        /// It is used to initialize Cipher lab TD-8888 Data Transfer.
        /// </remarks>
        /// <param name="portName">Port name to be used.</param>
        /// <param name="baudRate">Baud rate to be used.</param>
        /// <param name="isInitTd8888">Indicate whether it is used for TD-8888 initialization.</param>
        /// <exception cref="CreateConnectionException">Thrown when error occurs.</exception>
        public RS232Connection(string portName, BaudRateType baudRate, bool isInitTd8888)
        {
            // With false the constructor does nothing and serialPort stays null, so ConnectMeter
            // returns false and the other members cannot use the port.
            if (!isInitTd8888)
                return;

            CipherLabBaudRateType[] crbBaudRateTypes = (CipherLabBaudRateType[])Enum.GetValues(typeof(CipherLabBaudRateType));
            try
            {
                serialPort = new System.IO.Ports.SerialPort(portName.ToUpper());
                serialPort.Parity = System.IO.Ports.Parity.None;
                serialPort.StopBits = System.IO.Ports.StopBits.One;
                serialPort.DataBits = 8;
                serialPort.ReadTimeout = RxTimeoutInMs;
                serialPort.DtrEnable = true;
                serialPort.RtsEnable = true;
                // The port is opened before the rate is set, because the probe needs a live port.
                serialPort.Open();

                serialPort.BaudRate = (int)baudRate;
                // The requested rate is probed first, and a reply at that rate skips the full
                // scan.
                if (detectIRBaudRate((int)baudRate)) //detect current Baudrate
                {
                    setNewBaudRate(19200);
                }
                else
                {
                    // Scans the enum's values from last to first and stops at the first rate that
                    // gets a reply. If none replies, the constructor still returns with the port
                    // open at the first enum value, the last one probed.
                    for (int i = crbBaudRateTypes.Length - 1; i >= 0; i--) //detect all CipherLab Baudrate
                    {
                        if (detectIRBaudRate(Convert.ToInt32(crbBaudRateTypes[i])))
                        {
                            // After a successful probe the device is switched to 19200, and the
                            // port follows it.
                            setNewBaudRate(19200);
                            break;
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // A failure closes the port before it is wrapped, so no half-initialized open port
                // is left behind.
                if (serialPort != null && serialPort.IsOpen)
                    serialPort.Close();
                throw new Exceptions.CreateConnectionException(e.Message);
            }
        }


        /// <summary>
        /// Initializes BT the RS232Connection class.
        /// </summary>
        /// <param name="portName">Port name to be used.</param>
        /// <param name="isBT">Indicate whether it is a Bluetooth connection.</param>
        /// <exception cref="CreateConnectionException">Thrown when error occurs.</exception>
        public RS232Connection(string portName, bool isBT)
        {
            _isBT = isBT;
            // This value is set before ReadTimeout is copied from it, so both the port and the
            // Receive loops use 2000 ms on Bluetooth links.
            RxTimeoutInMs = 2000;
            try
            {
                serialPort = new System.IO.Ports.SerialPort(portName.ToUpper());
                serialPort.Parity = System.IO.Ports.Parity.None;
                serialPort.StopBits = System.IO.Ports.StopBits.One;
                serialPort.DataBits = 8;
                serialPort.ReadTimeout = RxTimeoutInMs;
                serialPort.DtrEnable = true;
                serialPort.RtsEnable = true;
                // Bluetooth links always use 19200, and the port stays open after the constructor
                // returns.
                serialPort.BaudRate = (int)BaudRateType.BR19200;
                serialPort.Open();
            }
            catch (Exception e)
            {
                log.Debug("RS232Connection catch ::" + e.Message);
                throw new Exceptions.CreateConnectionException(e.Message);
            }
        }

        #region detectIRBaudRate
        /// <summary>
        /// Detects IR baud rate.
        /// </summary>
        /// <param name="baudRate">Baud rate to be detected.</param>
        /// <returns>True if success, otherwise false.</returns>
        private bool detectIRBaudRate(int baudRate)
        {
            // RTS stays lowered while the rate changes and the probe byte is sent, and the finally
            // block raises it again whatever the outcome.
            serialPort.RtsEnable = false;

            serialPort.BaudRate = baudRate;

            serialPort.RtsEnable = false;

            // The write sits outside the try, so a write failure propagates to the caller instead
            // of counting as no reply.
            serialPort.Write(new byte[] { 0x0F }, 0, 1);
            try
            {
                // Any byte received within ReadTimeout counts as a reply. SerialPort.ReadByte
                // throws TimeoutException when nothing arrives, and that becomes false.
                serialPort.ReadByte();
                return true;
            }
            catch
            {
                return false;
            }
            finally
            {
                serialPort.RtsEnable = true;
            }
        }
        #endregion

        #region setNewBaudRate
        /// <summary>
        /// Sets new baud rate for TD-8888 IR usage.
        /// </summary>
        /// <param name="baudRate">Baud rate to be set.</param>
        /// <exception cref="TimeoutException">Thrown when timeout occurs.</exception>
        private void setNewBaudRate(int baudRate)
        {
            serialPort.RtsEnable = false;
            // Sends a lead byte, then one byte chosen by the target rate, then a closing byte.
            // Only after that does the local port change rate, so the whole sequence goes out at
            // the old rate.
            serialPort.Write(new byte[] { 0x07 }, 0, 1);

            switch (baudRate)
            {
                case 115200:
                    serialPort.Write(new byte[] { 0x36 }, 0, 1);
                    break;
                case 19200:
                    serialPort.Write(new byte[] { 0x33 }, 0, 1);
                    break;
                case 38400:
                    serialPort.Write(new byte[] { 0x34 }, 0, 1);
                    break;
                case 57600:
                    serialPort.Write(new byte[] { 0x35 }, 0, 1);
                    break;
                case 9600:
                    serialPort.Write(new byte[] { 0x32 }, 0, 1);
                    break;
                case 4800:
                    serialPort.Write(new byte[] { 0x31 }, 0, 1);
                    break;
                case 2400:
                    serialPort.Write(new byte[] { 0x30 }, 0, 1);
                    break;
                // An unlisted rate sends the same byte as 9600, but the port is still set to the
                // requested value below.
                default:
                    serialPort.Write(new byte[] { 0x32 }, 0, 1);
                    break;
            }
            serialPort.Write(new byte[] { 0x51 }, 0, 1);

            serialPort.BaudRate = baudRate;
            serialPort.RtsEnable = true;
        }
        #endregion

        #region PortName
        /// <summary>
        /// Gets PortName.
        /// </summary>
        public string PortName
        {
            // Throws NullReferenceException if no port was created.
            get { return serialPort.PortName; }
        }
        #endregion

        #region BaudRate
        /// <summary>
        /// Gets BaudRate.
        /// </summary>
        public BaudRateType BaudRate
        {
            // Casts the raw rate; a rate set by the probe may not match a named BaudRateType
            // member.
            get { return (BaudRateType)serialPort.BaudRate; }
        }
        #endregion

        #region ConnectMeter
        /// <summary>
        /// connect meter.
        /// </summary>
        /// <remarks>
        /// When you receive Back ACK from meter, indicate connect success. Otherwise, connect fail.
        /// </remarks>
        /// <returns>True if success, otherwise false.</returns>
        /// <exception cref="TimeoutException">Thrown when timeout occurs.</exception>

        public override bool ConnectMeter()
        {
            // Returns false without any I/O when no port exists.
            try
            {
                if (serialPort != null)
                {
                    if (serialPort.IsOpen == false)
                    {
                        serialPort.Open();
                    }
                    // The check without a checksum runs only after the checksum check fails,
                    // because && short-circuits, and each check gets connectRetryTime attempts.
                    if (!IsMeterAlive(connectRetryTime) && !IsMeterAliveNoChecksum(connectRetryTime))
                    {
                        // A non-Bluetooth port is closed on failure, so a later ConnectMeter must
                        // reopen it.
                        if (serialPort != null && serialPort.IsOpen && (_isBT == false))
                            serialPort.Close();
                        return false;
                    }
                    return true;
                }
                return false;
            }
            catch (Exception e)
            {
                log.Debug("ConnectMeter::E1");
                // Any exception from opening or checking closes a non-Bluetooth port and is then
                // rethrown to the caller.
                if (serialPort != null)
                {
                    if ((serialPort.IsOpen == true) && (_isBT == false))
                    {
                        log.Debug("ConnectMeter::E2");
                        serialPort.Close();
                    }
                }
                throw e;
            }
        }
        #endregion

        #region DisconnectMeter
        /// <summary>
        /// disconnect meter.
        /// </summary>
        /// <remarks>
        /// Close super board serial port device.
        /// </remarks>

        public override void DisconnectMeter()
        {
            // Errors while closing are only logged, so the caller always sees a normal return.
            try
            {
                log.Debug("DisconnectMeter ::Before");
                if (serialPort != null)
                {
                    // Bluetooth ports are deliberately left open here; DisconnectBluetooth closes
                    // those.
                    if((serialPort.IsOpen == true) && (_isBT == false))
                    {
                        serialPort.Close();
                        serialPort.Dispose();
                        log.Debug("DisconnectMeter ::serialPort close OK");
                    }
                }
            }
            catch (Exception e)
            {
                log.Debug("DisconnectMeter  Exception::"+e.Message);
            }
        }
        #endregion

        
        public override void DisconnectBluetooth()
        {
            // Used only to log how long the close took.
            DateTime time1 = System.DateTime.Now;
            try
            {
                if (serialPort != null)
                {
                    // Unlike DisconnectMeter, this closes and disposes the port whatever _isBT
                    // holds.
                    if (serialPort.IsOpen == true)
                    {
                        serialPort.Close();
                        serialPort.Dispose();
                        log.Debug("DisconnectBluetooth:: serialPort close OK");
                    }
                }
            }
            catch (Exception e)
            {
                log.Debug("DisconnectBluetooth::" + e.Message);
            }
            log.Debug("DisconnectBluetooth::process time(millisec)::" + (DateTime.Now - time1).TotalMilliseconds);
        }

        #region ClearIOBuffer
        /// <summary>
        /// Clears Io buffer.
        /// </summary>
        /// <remarks>
        /// discard uart-rx and uart-tx buffer.
        /// </remarks>
        protected override void ClearIOBuffer()
        {
            // Drops any unread and unsent bytes so stale data cannot be mistaken for the next
            // reply.
            serialPort.DiscardInBuffer();
            serialPort.DiscardOutBuffer();
        }
        #endregion

        #region Send(byte[] txCmd)
        /// <summary>
        /// Sends byte[].
        /// </summary>
        /// <param name="txCmd">LinkLib command.</param>
        public override void Send(byte[] txCmd)
        {
            log.Debug("txCmd : " + Meter.MeterCmdUtil.ConvertToHexString(txCmd));
            try
            {
                // Writes one byte at a time, pausing TxOneByteDelayInMs after each byte and
                // TxCommandDelayInMs after the last. For example, a 5-byte command takes at least
                // 5 × TxOneByteDelayInMs + TxCommandDelayInMs.
                for (int i = 0; i < txCmd.Length; i++)
                {
                    serialPort.Write(txCmd, i, 1);
                    Thread.Sleep(TxOneByteDelayInMs);
                }
                Thread.Sleep(TxCommandDelayInMs);
            }
            catch (Exception e)
            {
                log.Debug("Send::" + e.Message);
            }
        }
        #endregion

        #region Send(string txCmd)
        /// <summary>
        /// Sends string.
        /// </summary>
        /// <param name="txCmd">Command.</param>
        public override void Send(string txCmd)
        {
            log.Debug("txCmd : " + txCmd);
            // Unlike the byte overload, this one has no pacing delays and lets exceptions
            // propagate.
            serialPort.Write(txCmd);
        }
        #endregion

        #region Receive(int rxCmdLength)
        /// <summary>
        /// receive response from meter.
        /// </summary>
        /// <param name="rxCmdLength">receive response length.</param>
        /// <returns>response bytes.</returns>
        /// <exception cref="TimeoutException">Thrown when timeout occurs.</exception>

        public override byte[] Receive(int rxCmdLength)
        {
            // Uses the base class timeout.
            return Receive(rxCmdLength, RxTimeoutInMs);
        }
        #endregion

        #region Receive(int rxCmdLength, int rxTimeoutInMS)
        /// <summary>
        /// Receives the specified rx cmd length.
        /// </summary>
        /// <param name="rxCmdLength">Length of the rx cmd.</param>
        /// <param name="rxTimeoutInMS">The rx timeout in ms.</param>
        /// <returns></returns>
        public override byte[] Receive(int rxCmdLength, int rxTimeoutInMS)
        {
            byte[] rxCmd = new byte[rxCmdLength];
            DateTime startReceiveTime = System.DateTime.Now;
            while (true)
            {
                #region receive data handling
                // Data is read only once the whole reply is buffered. For example, with
                // rxCmdLength 6 and 4 bytes waiting, the loop keeps polling; once 8 are waiting, 6
                // are requested and 2 stay for the next call.
                if (serialPort.BytesToRead >= rxCmdLength)
                {
                    serialPort.Read(rxCmd, 0, rxCmdLength);
                    break;
                }
                #endregion
                #region Receiving Timeout handling
                // The timeout is checked after the availability test, so data that completes just
                // before the deadline is still returned.
                if ((System.DateTime.Now - startReceiveTime).TotalMilliseconds > rxTimeoutInMS)
                {
                    throw new TimeoutException("timeout happen / process time(millisec) : " + (System.DateTime.Now - startReceiveTime).TotalMilliseconds);
                }
                #endregion
                Thread.Sleep(1);
            }

            log.Debug("rxCmd : " + Meter.MeterCmdUtil.ConvertToHexString(rxCmd) + " / process time(millisec) : " + (System.DateTime.Now - startReceiveTime).TotalMilliseconds);
            return rxCmd;
        }
        #endregion

        #region Receive()
        /// <summary>
        /// receive response from meter.
        /// </summary>
        /// <returns>response string.</returns>
        /// <exception cref="TimeoutException">Thrown when timeout occurs.</exception>
        public override string Receive()
        {
            string rxCmd = "";
            DateTime startReceiveTime = System.DateTime.Now;

            while (true)
            {
                #region receive data handling
                // Only the wait for the first byte is bounded by this loop. After that, ReadLine
                // blocks until a newline arrives or the port's ReadTimeout raises
                // TimeoutException.
                if (serialPort.BytesToRead > 0)
                {
                    rxCmd = serialPort.ReadLine();
                    break;
                }
                #endregion
                #region Receiving Timeout handling
                if ((System.DateTime.Now - startReceiveTime).TotalMilliseconds > RxTimeoutInMs)
                {
                    throw new TimeoutException("timeout happen / process time(millisec) : " + (System.DateTime.Now - startReceiveTime).TotalMilliseconds);
                }
                #endregion
                Thread.Sleep(1);
            }

            log.Debug("rxCmd : " + rxCmd + " / process time(millisec) : " + (System.DateTime.Now - startReceiveTime).TotalMilliseconds);
            return rxCmd;
        }
        #endregion
    }
}
