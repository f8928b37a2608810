/*
 * Base for meter links: subclasses supply connect, disconnect, raw send and receive, and buffer
 * clearing, and this class builds checked command exchanges on top of them. SendAndReceive appends
 * a checksum, validates the reply and retries, and the alive probes and GetMeterInfo call it. A
 * background listener thread tries ConnectMeter every three seconds and, once it succeeds, passes
 * the connection to a callback. StartListenMeter and StopListenMeter share a stop flag with that
 * thread and wait for it to end.
 */
using System;
using TeldaLor.PcLink.Exceptions;
using TeldaLor.PcLink.Meter;
using TeldaLor.PcLink.Meter.Record;
using log4net;
using System.Threading;

namespace TeldaLor.PcLink.Connection {
    public abstract class AbstractConnection {

        #region private fields

        private static readonly ILog log = LogManager.GetLogger(typeof(AbstractConnection));

        /// <summary>
        /// Default settings; retryTimes is the attempt count that the two-argument SendAndReceive
        /// passes on.
        /// </summary>
        private int txOneByteDelayInMs = 10;
        private int txCommandDelayInMs = 100;
        private int rxTimeoutInMS = 2000;
        private int retryTimes = 3;

        private Thread meterListener;
        private bool isStopMeterListener;

        #endregion

        #region constructor

        protected AbstractConnection() {
        }

        #endregion

        #region abstract method

        public abstract bool ConnectMeter();

        public abstract void DisconnectMeter();

        public abstract void DisconnectBluetooth();

        public abstract void Send(byte[] txCmd);

        public abstract void Send(string txCmd);

        public abstract byte[] Receive(int rxCmdLength);

        public abstract string Receive();

        public abstract byte[] Receive(int rxCmdLength, int rxTimeoutInMS);

        protected abstract void ClearIOBuffer();

        #endregion

        #region protected method

        /// <summary>
        /// Sends the 0x24 query with a checksum and expects 8 bytes back. The project number is
        /// byte 3 then byte 2 in hex, so 0x42 and 0x55 give "4255". The version is the character
        /// 0x40 plus byte 4, so 1 gives "A", and byte 5 is the sub-model index.
        /// </summary>
        public MeterInfo GetMeterInfo() {
            byte[] result = this.SendAndReceive(new byte[] { 0x51, 0x24, 0x00, 0x00, 0x00, 0x00, 0xA3 }, 8);
            string projectno = string.Format("{0:X2}", (result[3])) + string.Format("{0:X2}", (result[2]));
            string version = (char)(0x40 + (result[4])) + "";
            int subModelIndex = result[5];

            return new MeterInfo(projectno, version, subModelIndex);
        }
        #endregion

        #region Meter Listener

        public int TxOneByteDelayInMs {
            get {
                return this.txOneByteDelayInMs;
            }
            set {
                this.txOneByteDelayInMs = value;
            }
        }

        public int TxCommandDelayInMs {
            get {
                return this.txCommandDelayInMs;
            }
            set {
                this.txCommandDelayInMs = value;
            }
        }

        public virtual int RxTimeoutInMs {
            get {
                return this.rxTimeoutInMS;
            }
            set {
                this.rxTimeoutInMS = value;
            }
        }

        public int RetryTimes {
            get {
                return this.retryTimes;
            }
            set {
                this.retryTimes = value;
            }
        }

        /// <summary>
        /// Stops any earlier listener by raising the flag and polling every 50 ms until that thread
        /// has ended, then clears the flag and starts a new background thread that receives the
        /// callback. The lock keeps a concurrent start or stop from interleaving with this handoff.
        /// The wait can last up to the three-second sleep in ListenerTask plus one ConnectMeter
        /// attempt.
        /// </summary>
        public void StartListenMeter(MeterIsConnectedCallback meterIsConnectedCallback) {
            lock (this) {
                this.isStopMeterListener = true;

                while (this.meterListener != null && this.meterListener.IsAlive) {
                    Thread.Sleep(50);
                }

                this.isStopMeterListener = false;

                this.meterListener = new Thread(new ParameterizedThreadStart(this.ListenerTask));
                this.meterListener.IsBackground = true;
                this.meterListener.Start(meterIsConnectedCallback);
            }
        }

        /// <summary>
        /// Runs on the listener thread. A successful ConnectMeter raises the stop flag before the
        /// callback runs, so the callback executes on this thread, and DisconnectMeter is called as
        /// soon as it returns. Exceptions from ConnectMeter or the callback are logged at debug
        /// level. If the callback threw, the flag is already set, so the disconnect still happens.
        /// </summary>
        private void ListenerTask(object obj) {
            log.Debug("start meterListener thread");
            MeterIsConnectedCallback callback = (MeterIsConnectedCallback)obj;

            while (!this.isStopMeterListener) {
                if (this.isStopMeterListener) {
                    try {
                        this.DisconnectMeter();
                    }
                    catch (Exception ex) {
                        log.Debug(ex.Message);
                    }

                    break;
                }

                try {
                    if (this.ConnectMeter()) {
                        this.isStopMeterListener = true;
                        callback(this);
                    }
                }
                catch (Exception ex) {
                    log.Debug(ex.Message);
                }

                if (this.isStopMeterListener) {
                    try {
                        this.DisconnectMeter();
                    }
                    catch (Exception ex) {
                        log.Debug(ex.Message);
                    }

                    break;
                }

                Thread.Sleep(3000);
            }

            log.Debug("stop meterListener thread");
        }

        /// <summary>
        /// Raises the stop flag and blocks, polling every 50 ms, until the listener thread has
        /// finished; with no listener started it returns at once.
        /// </summary>
        public void StopListenMeter() {
            lock (this) {
                this.isStopMeterListener = true;

                while (this.meterListener != null && this.meterListener.IsAlive) {
                    Thread.Sleep(50);
                }
            }
        }
        #endregion

        #region SendAndReceive


        /// <summary>
        /// Liveness probe that sends the 0x22 command exactly as given, with no checksum appended,
        /// and expects a 7-byte reply; a failure after all retries is logged and reported as false.
        /// </summary>
        protected bool IsMeterAliveNoChecksum(int retryTimes) {
            try {
                this.SendAndReceiveNoChecksum(new byte[]{
                    0x51, 0x22, 0x00, 0x00, 0x00, 0x00, 0xA3 }, 7, retryTimes);
                return true;
            } catch (Exception ex) {
                log.Debug(ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Same probe as IsMeterAliveNoChecksum, but with a checksum appended and an 8-byte reply
        /// expected.
        /// </summary>
        protected bool IsMeterAlive(int retryTimes) {
            try {
                this.SendAndReceive(new byte[]{
                    0x51, 0x22, 0x00, 0x00, 0x00, 0x00, 0xA3 }, 8, retryTimes);
                return true;
            } catch (Exception ex) {
                log.Debug(ex.Message);
                return false;
            }

        }


        /// <summary>
        /// A reply is accepted only if its checksum passes, its byte 1 echoes byte 1 of the
        /// command, and its second-to-last byte is 0xA5; for an 8-byte reply that is byte 6. After
        /// a failed attempt the buffers are cleared, eight zero bytes are sent and the thread waits
        /// 100 ms. When all attempts fail the last exception is rethrown; with retryTimes of zero
        /// or less, throwing the null variable raises NullReferenceException.
        /// </summary>
        public virtual byte[] SendAndReceive(byte[] txCmdWithoutLastByteCheckSum, int rxCmdLength, int retryTimes) {
            Exception exception = null;

            byte[] txCmdWithLastByteCheckSum = MeterCmdUtil.AppendOneByteCheckSumToCmd(txCmdWithoutLastByteCheckSum);
            Console.WriteLine(MeterCmdUtil.ConvertToHexString(txCmdWithLastByteCheckSum));
            for (int i = 0; i < retryTimes; i++) {
                try {
                    this.Send(txCmdWithLastByteCheckSum);
                    byte[] rxCmd = this.Receive(rxCmdLength);
                    Console.WriteLine(MeterCmdUtil.ConvertToHexString(rxCmd));
                    if (!MeterCmdUtil.IsDoLastByteCheckSumSuccess(rxCmd)) {
                        throw new CheckSumException();
                    }

                    if (rxCmd[1] != txCmdWithLastByteCheckSum[1] || rxCmd[rxCmd.Length - 2] != 0xA5) {
                        throw new MeterCommandException();
                    }

                    return rxCmd;
                } catch (Exception ex) { //can't recieve any byte or not a complete cmd
                    this.ClearIOBuffer();

                    this.Send(new byte[8]);
                    Thread.Sleep(100);

                    exception = ex;
                }
            }

            throw exception;
        }
        /// <summary>
        /// Sends txCmd unchanged and accepts a reply whose byte 1 echoes the command and whose last
        /// byte is 0xA5. A failed attempt only clears the buffers, with no zero-byte send or pause.
        /// </summary>
        public byte[] SendAndReceiveNoChecksum(byte[] txCmd, int rxCmdLength, int retryTimes) {
            Exception exception = null;

            for (int i = 0; i < retryTimes; i++) {
                try {
                    this.Send(txCmd);
                    byte[] rxCmd = this.Receive(rxCmdLength);
                    if (rxCmd[1] != txCmd[1] || rxCmd[rxCmd.Length - 1] != 0xA5) {
                        throw new MeterCommandException();
                    }

                    return rxCmd;
                } catch (Exception ex) { //can't recieve any byte or not a complete cmd
                    this.ClearIOBuffer();
                    exception = ex;                }
            }

            throw exception;
        }
        public byte[] SendAndReceive(byte[] txCmdWithoutLastByteCheckSum, int rxCmdLength) {
            return this.SendAndReceive(txCmdWithoutLastByteCheckSum, rxCmdLength, this.retryTimes);
        }

        /// <summary>
        /// Text exchange with no retry and no reply check.
        /// </summary>
        public string SendAndReceive(string txCmd) {
            this.Send(txCmd);
            return this.Receive();
        }
        #endregion
    }
}
