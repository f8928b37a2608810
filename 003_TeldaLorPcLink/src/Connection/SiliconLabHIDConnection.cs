/*
 * Drives meters attached through a USB HID-to-UART bridge by wrapping native HidUart_* functions,
 * either over a plain cable or through a Bluetooth dongle that is steered with AT commands.
 * ConnectMeter looks up the bridges that match the VID/PID, opens each one through initHIDCable
 * (8N1 at the current baud rate, then timeouts) and probes the meter with IsMeterAlive. When no
 * baud rate is fixed it tries 19200 first and then 9600. On the dongle path, ConnectBTDongle must
 * first pass AT, then the PIN step ATS318, then the ATD dial, before the probe runs;
 * DisconnectMeter hangs up with +++AT and ATH before it closes the handle. The methods share the
 * native handle hidDevice, the chosen baudRate, connectedHIDNO (the index of the last bridge that
 * worked) and the dongle-connected flag. Send writes one byte per native call, while Receive and
 * the AT helpers poll reads until a length or a stop string arrives or a deadline passes.
 */
using System;
using System.Collections.Generic;

using System.Text;
using System.Runtime.InteropServices;
using log4net;
using log4net.Config;
using TeldaLor.PcLink.Exceptions;
using TeldaLor.PcLink.Meter;

namespace TeldaLor.PcLink.Connection
{
    /// <summary>
    /// Every native call returns an int status that is compared against HID_UART_SUCCESS; a failed
    /// open, config, timeout or probe step becomes a false result, not an exception, and only
    /// ConnectMeter, Send, Receive and the RxTimeoutInMs setter throw.
    /// </summary>
    public class SiliconLabHIDConnection : AbstractConnection
    {        
        /// <summary>
        /// Receives hex dumps of sent and received frames, AT replies, and close failures; the
        /// step-by-step connect trace goes to the console instead.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(SiliconLabHIDConnection));

        //note: please see "CP2110-10_AN434.pdf" for detailed information                            
        private const byte HID_UART_SUCCESS = 0x00;
        /// <summary>
        /// Of this status group, only HID_UART_READ_TIMED_OUT is tested; Receive, ReceiveAT and
        /// therefore the AT helpers treat it like success, because a read that times out may still
        /// have filled part of the buffer.
        /// </summary>
        private const byte HID_UART_DEVICE_NOT_FOUND = 0x01;
        private const byte HID_UART_INVALID_HANDLE = 0x02;
        private const byte HID_UART_INVALID_DEVICE_OBJECT = 0x03;
        private const byte HID_UART_INVALID_PARAMETER = 0x04;
        private const byte HID_UART_INVALID_REQUEST_LENGTH = 0x05;
        private const byte HID_UART_READ_ERROR = 0x10;
        private const byte HID_UART_WRITE_ERROR = 0x11;
        private const byte HID_UART_READ_TIMED_OUT = 0x12;
        private const byte HID_UART_WRITE_TIMED_OUT = 0x13;
        private const byte HID_UART_DEVICE_IO_FAILED = 0x14;
        private const byte HID_UART_DEVICE_ACCESS_ERROR = 0x15;
        private const byte HID_UART_DEVICE_NOT_SUPPORTED = 0x16;
        private const byte HID_UART_UNKNOWN_ERROR = 0xFF;

        private const byte HID_UART_GET_VID_STR = 0x01;
        private const byte HID_UART_GET_PID_STR = 0x02;
        private const byte HID_UART_GET_PATH_STR = 0x03;
        private const byte HID_UART_GET_SERIAL_STR = 0x04;
        private const byte HID_UART_GET_MANUFACTURER_STR = 0x05;
        private const byte HID_UART_GET_PRODUCT_STR = 0x06;
        private const uint HID_UART_DEVICE_STRLEN = 260;

        private const byte HID_UART_PARITY_ERROR = 0x01;
        private const byte HID_UART_OVERRUN_ERROR = 0x02;

        /// <summary>
        /// initHIDCable uses only one combination from these frame options: eight data bits, no
        /// parity, short stop bit and no flow control.
        /// </summary>
        private const byte HID_UART_FIVE_DATA_BITS = 0x00;
        private const byte HID_UART_SIX_DATA_BITS = 0x01;
        private const byte HID_UART_SEVEN_DATA_BITS = 0x02;
        private const byte HID_UART_EIGHT_DATA_BITS = 0x03;
        private const byte HID_UART_NO_PARITY = 0x00;
        private const byte HID_UART_ODD_PARITY = 0x01;
        private const byte HID_UART_EVEN_PARITY = 0x02;
        private const byte HID_UART_MARK_PARITY = 0x03;
        private const byte HID_UART_SPACE_PARITY = 0x04;
        private const byte HID_UART_SHORT_STOP_BIT = 0x00;
        private const byte HID_UART_LONG_STOP_BIT = 0x01;
        private const byte HID_UART_NO_FLOW_CONTROL = 0x00;
        private const byte HID_UART_RTS_CTS_FLOW_CONTROL = 0x01;

        /// <summary>
        /// Size limits for a single native read or write; ClearIOBuffer and ReceiveAT read 1024
        /// bytes at a time and Send writes 1 byte at a time, so all of them stay inside these
        /// bounds.
        /// </summary>
        private const uint HID_UART_MIN_READ_SIZE = 1;
        private const uint HID_UART_MAX_READ_SIZE = 0x8000;
        private const uint HID_UART_MIN_WRITE_SIZE = 1;
        private const uint HID_UART_MAX_WRITE_SIZE = 0x1000;
        
        /// <summary>
        /// The Bluetooth address that ATD dials. It comes from a MAC constructor or, when none was
        /// given, from each entry of the discovery list in turn inside connectSpecifiedHID.
        /// </summary>
        private string macAddress = null;
        /// <summary>
        /// Set only once AT, ATS318 and ATD have all succeeded, which lets a repeated
        /// ConnectBTDongle skip the dial; DisconnectMeter clears it.
        /// </summary>
        private bool isBTDongleConnected = false;

        #region api import

        /// <summary>
        /// Counts the attached bridges whose IDs equal vid/pid; the open calls below address those
        /// bridges by a zero-based index below this count.
        /// </summary>
        [DllImport("TeldaLorHIDtoUART.dll", EntryPoint = "HidUart_GetNumDevices")]
        private static extern int HidUart_GetNumDevices(
            ref uint numDevices, ushort vid, ushort pid);

        /// <summary>
        /// Fills device with a handle to the bridge at position deviceNum among the matching ones;
        /// every later call in this class passes that handle back.
        /// </summary>
        [DllImport("TeldaLorHIDtoUART.dll", EntryPoint = "HidUart_Open")]
        private static extern int HidUart_Open(
            ref IntPtr device, uint deviceNum, ushort vid, ushort pid);

        [DllImport("TeldaLorHIDtoUART.dll", EntryPoint = "HidUart_Close")]
        private static extern int HidUart_Close(IntPtr device);

        [DllImport("TeldaLorHIDtoUART.dll", EntryPoint = "HidUart_IsOpened")]
        private static extern int HidUart_IsOpened(IntPtr device, ref int opened);

        [DllImport("TeldaLorHIDtoUART.dll", EntryPoint = "HidUart_SetUartEnable")]
        private static extern int HidUart_SetUartEnable(IntPtr device, int enable);

        /// <summary>
        /// numBytesRead reports how many bytes actually arrived, and this holds even when the
        /// status is a read timeout; callers copy exactly that many.
        /// </summary>
        [DllImport("TeldaLorHIDtoUART.dll", EntryPoint = "HidUart_Read")]
        private static extern int HidUart_Read(
            IntPtr device, byte[] buffer, uint numBytesToRead, ref uint numBytesRead);

        [DllImport("TeldaLorHIDtoUART.dll", EntryPoint = "HidUart_Write")]
        private static extern int HidUart_Write(
            IntPtr device, byte[] buffer, uint numBytesToWrite, ref uint numBytesWritten);

        /// <summary>
        /// ClearIOBuffer passes non-zero flags here to discard both the transmit and the receive
        /// queue of the bridge.
        /// </summary>
        [DllImport("TeldaLorHIDtoUART.dll", EntryPoint = "HidUart_FlushBuffers")]
        private static extern int HidUart_FlushBuffers(IntPtr device, int flushTransmit, int flushReceive);

        /// <summary>
        /// The read and write timeouts apply to every later HidUart_Read and HidUart_Write on the
        /// handle until they are set again.
        /// </summary>
        [DllImport("TeldaLorHIDtoUART.dll", EntryPoint = "HidUart_SetTimeouts")]
        private static extern int HidUart_SetTimeouts(IntPtr device, uint readTimeout, uint writeTimeout);

        [DllImport("TeldaLorHIDtoUART.dll", EntryPoint = "HidUart_SetUartConfig")]
        private static extern int HidUart_SetUartConfig(
            IntPtr device, uint baudRate, byte dataBits, byte parity, byte stopBits, byte flowControl);

        [DllImport("TeldaLorHIDtoUART.dll", EntryPoint = "HidUart_Reset")]
        private static extern int HidUart_Reset(IntPtr device);
        #endregion

        /// <summary>
        /// Reports the baud rate in use. After a failed ConnectWithMeter it reads back as
        /// NotDefined, because that method resets it.
        /// </summary>
        public uint getBaudRate
        {
            get
            {
                return baudRate;
            }
        }

        /// <summary>
        /// Write-only; the value picks the PIN that ATS318 sends on the next dongle connect.
        /// </summary>
        public BluetoothType setBluetoothType
        {
            set 
            {
                BT_Type = value;
            }
        }
        
        //device setting
        private ushort meterVID = 0x0000;
        private ushort meterPID = 0x0000;
        /// <summary>
        /// NotDefined makes connectSpecifiedHID scan 19200 and then 9600. A rate that worked stays
        /// in place, so a later reconnect tries only that rate until a failed probe resets it.
        /// </summary>
        private uint baudRate = (uint)BaudRateType.NotDefined;
        /// <summary>
        /// Passed as the retry count to the IsMeterAlive probes in ConnectWithMeter and
        /// ConnectMeterOld.
        /// </summary>
        private int connectRetryTime = 2;//times
        /// <summary>
        /// The native read timeout that AT() sets before its handshake, shorter than the overall
        /// 1000 ms limit of that exchange.
        /// </summary>
        private uint rxATCmdTimeoutInMS = 200;

        //connection manager        
        private IntPtr hidDevice = System.IntPtr.Zero;
        /// <summary>
        /// Picks the branch in connectSpecifiedHID, ConnectWithMeter and DisconnectMeter: direct
        /// UART probing, or the AT-command dongle path.
        /// </summary>
        private HIDConnectionType connectWay = HIDConnectionType.UART;
        
        //connection setting
        private bool isAssignMac = false;

        /// <summary>
        /// With the default Type3, ATS318 sends PIN "0000"; Type2 sends "111111".
        /// </summary>
        private BluetoothType BT_Type = BluetoothType.Type3;
        
        /// <summary>
        /// Zero-based index of the bridge that last connected. Zero also means nothing is
        /// remembered, so a meter on the first bridge is reached through the full scan, which
        /// starts at index 0 as well.
        /// </summary>
        private uint connectedHIDNO = 0;

        /// <summary>
        /// a HID cable to UART instance
        /// </summary>
        /// <param name="meterVID"></param>
        /// <param name="meterPID"></param>
        public SiliconLabHIDConnection(ushort meterVID, ushort meterPID)
        {
            // VID/PID here select which USB bridges are counted and opened, not the meter itself.
            this.meterVID = meterVID;
            this.meterPID = meterPID;

            // Leaving the rate undefined makes the first connection scan both supported rates.
            baudRate = (uint)BaudRateType.NotDefined;
            connectWay = HIDConnectionType.UART;//default with UART cable
        }

        public SiliconLabHIDConnection(ushort meterVID, ushort meterPID, BaudRateType baudRate)
        {
            this.meterVID = meterVID;
            this.meterPID = meterPID;
            this.baudRate = (uint)baudRate;

            // Both branches pick UART, so this constructor always produces a cable connection that
            // uses the given rate.
            if (baudRate == BaudRateType.BR9600)
                connectWay = HIDConnectionType.UART;
            else 
                connectWay = HIDConnectionType.UART;//disable BTDongle support    
        }

        public SiliconLabHIDConnection(ushort meterVID, ushort meterPID, HIDConnectionType conType)
            : this(meterVID, meterPID)
        {
            // The chained constructor has already set the IDs; here the dongle type fixes 19200,
            // and UART leaves the rate undefined so that it gets scanned.
            connectWay = conType;

            switch (conType)
            {
                case HIDConnectionType.UART:
                    baudRate = (uint)BaudRateType.NotDefined;
                    break;
                case HIDConnectionType.BTDongle:
                    baudRate = (uint)BaudRateType.BR19200;
                    break;
            }            
        }

        //path way specify with mac address
        public SiliconLabHIDConnection(ushort meterVID, ushort meterPID, string mac)
        {
            // isAssignMac set to true makes connectSpecifiedHID dial this address directly instead
            // of running a Bluetooth inquiry first.
            connectWay = HIDConnectionType.BTDongle;
            baudRate = (uint)BaudRateType.BR19200;//bluetooth dongle connect way must to use this specal baud rate

            this.meterVID = meterVID;
            this.meterPID = meterPID;
            isAssignMac = true;
            macAddress = mac;
            BT_Type = BluetoothType.Type3; //set default value now
        }

        //path way specify with mac address
        public SiliconLabHIDConnection(ushort meterVID, ushort meterPID, string mac, BluetoothType btType)
        {
            // Same as the MAC constructor above, except that the caller chooses the PIN type used
            // by ATS318.
            connectWay = HIDConnectionType.BTDongle;
            baudRate = (uint)BaudRateType.BR19200;//bluetooth dongle connect way must to use this specal baud rate

            this.meterVID = meterVID;
            this.meterPID = meterPID;
            isAssignMac = true;
            macAddress = mac;
            BT_Type = btType;
        }

        /// <summary>
        /// The setter changes only the path; it does not touch baudRate, so switching to BTDongle
        /// after the two-argument constructor leaves the rate undefined.
        /// </summary>
        public HIDConnectionType HIDConnectWay
        {
            get { return connectWay; }
            set { connectWay = value; }
        }

        /// <summary>
        /// get device amount
        /// 
        /// If 2 id,pid of hid cable have the same with meter(s) to connect,result count are included in this value
        /// </summary>
        /// <returns></returns>
        public int QueryDeviceAmount()
        {
            // A native failure is reported as 0 devices, so the callers that throw "HID meter not
            // found" cannot tell a failed query from an empty bus.
            uint deviceNumber = 0;

            int status = HidUart_GetNumDevices(ref deviceNumber, meterVID, meterPID);
            if (status == HID_UART_SUCCESS)
                return (int)deviceNumber;
            else
                return 0;
        }

        public override int RxTimeoutInMs
        {
            get
            {
                // Stores the value in the base class; if no bridge is open, the value waits until
                // initHIDCable applies it on the next open.
                return base.RxTimeoutInMs;
            }
            set
            {
                base.RxTimeoutInMs = value;

                //if ever connected one of hid cable
                if (IsConnectionOpened())
                {
                    // The same value is used for both the native read and write timeouts of the
                    // open handle.
                    if (HidUart_SetTimeouts(hidDevice, (uint)value, (uint)value) != HID_UART_SUCCESS)
                    {
                        throw new Exception("set RxTimeoutInMs property fail");
                    }
                }
            }
        }

        /// <summary>
        /// Opens bridge idx and runs the dongle handshake. It returns true straight away when
        /// already connected, and returns false without opening anything when no MAC is assigned.
        /// </summary>
        private bool ConnectBTDongle(uint idx)
        {
            try
            {
                if (isBTDongleConnected)
                    return true;

                if (macAddress != null && isAssignMac)
                {
                    Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") + "starting connectBTDongle");
                    // The && chain stops at the first failing step; the bridge then stays open
                    // with the flag false, and callers close it through DisconnectMeter.
                    if (initHIDCable(idx) && AT() && ATS318() && ATD(macAddress))
                        isBTDongleConnected = true;
                    Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") + "starting connectBTDongle DONE");
                }

                return isBTDongleConnected;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Probes the meter over the bridge that is already open. UART accepts either probe, while
        /// the dongle path accepts only IsMeterAlive; on failure it closes the bridge itself.
        /// </summary>
        private bool ConnectWithMeter()
        {
            bool rtn = false;
            switch (connectWay)
            {
                case HIDConnectionType.UART:
                    if (IsMeterAlive(connectRetryTime) || IsMeterAliveNoChecksum(connectRetryTime))
                        rtn = true;
                    break;

                case HIDConnectionType.BTDongle:
                    if (IsMeterAlive(connectRetryTime))
                        rtn = true;
                    break;
            }

            if (!rtn)
            {
                DisconnectMeter();
                // Resetting the rate makes the next connect scan again. For example, a constructor
                // fixed at 9600 whose probe fails leads the next ConnectMeter to try 19200 and
                // then 9600.
                baudRate = (uint)BaudRateType.NotDefined;
            }

            return rtn;
        }

        /// <summary>
        /// connect to meter
        /// </summary>
        public override bool ConnectMeter()
        {
            // Throws ConnectToMeterException when no bridge matches, and returns false when the
            // native count fails.
            bool rtn = false;
            uint deviceNumber = 0;

            if (QueryDeviceAmount() < 1)
            {
                throw new ConnectToMeterException("HID meter not found");
            }

            // Counts again to get the raw count, because QueryDeviceAmount folds a failure into 0.
            int status = HidUart_GetNumDevices(ref deviceNumber, meterVID, meterPID);

            if (status == HID_UART_SUCCESS)
            {
                // With no remembered bridge, every bridge is scanned; otherwise the remembered one
                // is retried first.
                if (connectedHIDNO == 0)
                {
                    rtn = connectAllHID(deviceNumber);
                }
                else
                {
                    if (connectSpecifiedHID(connectedHIDNO))
                        rtn = true;
                    else
                    {
                        // Clearing the index before recursing makes the nested call take the
                        // full-scan branch, so the recursion goes at most one level deep.
                        connectedHIDNO = 0;
                        rtn = ConnectMeter();
                    }
                }
            }

            return rtn;        
        }

        /// <summary>
        /// connect to meter of the given type
        /// </summary>
        public bool ConnectMeter(MeterType meterName)
        {
            // Same flow as ConnectMeter(), except that a bridge counts as connected only when the
            // meter also reports the requested type through CheckMeterType.
            bool rtn = false;
            uint deviceNumber = 0;

            if (QueryDeviceAmount() < 1)
            {
                throw new ConnectToMeterException("HID meter not found");
            }

            int status = HidUart_GetNumDevices(ref deviceNumber, meterVID, meterPID);

            if (status == HID_UART_SUCCESS)
            {
                if (connectedHIDNO == 0)
                {
                    rtn = connectAllHID(deviceNumber,meterName);
                }
                else
                {
                    if (connectSpecifiedHID(connectedHIDNO,meterName))
                        rtn = true;
                    else
                    {
                        connectedHIDNO = 0;
                        // As in ConnectMeter(), connectedHIDNO is already 0 here, so this nested
                        // call scans all bridges once and does not recurse again.
                        rtn = ConnectMeter(meterName);
                    }
                }
            }

            return rtn;
        }


        /// <summary>
        /// try each hid cable until one connects
        /// </summary>
        private bool connectAllHID(uint hidDeviceNumber)
        {
            // Stops at the first bridge that connects and remembers its index; for example, with
            // three bridges of which only the second answers, connectedHIDNO becomes 1 and index 2
            // is never opened.
            bool rtn = false;
            
            for (uint i = 0; i < hidDeviceNumber; i++)
            {
                
                if (connectSpecifiedHID(i))
                {
                    connectedHIDNO = i;
                    rtn = true;
                    break;
                } 
            }
            
            return rtn;
        }

        private bool connectSpecifiedHID(uint i)
        {
            // Tries bridge i on the current path and leaves it open only on success; every failed
            // attempt ends with the bridge closed.
            bool rtn = false;
            switch (connectWay)
            {  
                case HIDConnectionType.UART:
                    if (baudRate == (uint)BaudRateType.NotDefined)
                    {                        
                        // 19200 comes first; a failed rate is closed before the next rate reopens
                        // the same bridge.
                        BaudRateType[] baudRateList = new BaudRateType[] { BaudRateType.BR19200, BaudRateType.BR9600 };
                        foreach (BaudRateType tmpBaudRate in baudRateList)
                        {

                            baudRate = (uint)tmpBaudRate;
                            // On a failed probe ConnectWithMeter has already reset baudRate, and
                            // the next iteration overwrites it; if opening fails at 9600, baudRate
                            // keeps 9600, so the next connect tries only that rate.
                            if (initHIDCable(i))
                            {
                                if (ConnectWithMeter())
                                {
                                    rtn = true;
                                    break;
                                }
                                else //ONLY disconnect the HID connect_, NOT close the HID connect_
                                    DisconnectMeter();
                            }
                            else
                            {
                                //ONLY disconnect the HID connect_, NOT close the HID connect_
                                DisconnectMeter();
                            }
                        }
                    }
                    else
                    {
                        if (initHIDCable(i))
                        {
                            if (ConnectWithMeter())
                                return true;
                            DisconnectMeter();
                        }
                        else
                        {
                            DisconnectMeter();
                        }
                    }
                    break;
                case HIDConnectionType.BTDongle:
                    // With an assigned MAC, a single dial is made on bridge i; otherwise the
                    // addresses found by discovery are dialed one after another.
                    if (isAssignMac)
                    {
                        if( ConnectBTDongle(i) && ConnectWithMeter() ) return true;
                    }
                    else
                    {
                        // Discovery opens bridges itself and leaves the last one open (false
                        // argument); it throws when no bridge matches and returns null when none
                        // completes the inquiry, in which case the loop below does not run.
                        List<string> macAddressList = DiscoveryTeldalorDeviceMac(false);
                        for (int j = 0; macAddressList != null && j < macAddressList.Count; j++)
                        {
                            macAddress = macAddressList[j];
                            // Marking the address as assigned keeps the dialed MAC for later
                            // reconnects, which then take the isAssignMac branch above; after an
                            // unsuccessful loop, the last address tried stays assigned.
                            isAssignMac = true;
                            if (ConnectBTDongle(i) && ConnectWithMeter())
                            {
                                rtn = true;
                                break;
                            }
                            else
                                DisconnectMeter();
                        }
                    }
                    break;
            }
            return rtn;
        }

        private bool connectAllHID(uint hidDeviceNumber, MeterType projCode)
        {
            // Same scan as connectAllHID(uint), with the meter-type check passed down to
            // connectSpecifiedHID.
            bool rtn = false;

            for (uint i = 0; i < hidDeviceNumber; i++)
            {

                if (connectSpecifiedHID(i, projCode))
                {
                    connectedHIDNO = i;
                    rtn = true;
                    break;
                }
            }

            return rtn;
        }

        private bool connectSpecifiedHID(uint i, MeterType projCode)
        {
            // Mirrors connectSpecifiedHID(uint), with CheckMeterType added after each successful
            // probe; a meter of another type is treated like one that did not answer and gets
            // disconnected.
            bool rtn = false;
            switch (connectWay)
            {
                case HIDConnectionType.UART:
                    if (baudRate == (uint)BaudRateType.NotDefined)
                    {
                        BaudRateType[] baudRateList = new BaudRateType[] { BaudRateType.BR19200, BaudRateType.BR9600 };
                        foreach (BaudRateType tmpBaudRate in baudRateList)
                        {

                            baudRate = (uint)tmpBaudRate;
                            if (initHIDCable(i))
                            {
                                if (ConnectWithMeter()
                                    && CheckMeterType(projCode))
                                {
                                    rtn = true;
                                    break;
                                }
                                else //ONLY disconnect the HID connect_, NOT close the HID connect_
                                    DisconnectMeter();
                            }
                            else
                            {
                                //ONLY disconnect the HID connect_, NOT close the HID connect_
                                DisconnectMeter();
                            }
                        }
                    }
                    else
                    {
                        if (initHIDCable(i))
                        {
                            if (ConnectWithMeter()
                                    && CheckMeterType(projCode))
                                return true;
                            DisconnectMeter();
                        }
                        else
                        {
                            DisconnectMeter();
                        }
                    }
                    break;
                case HIDConnectionType.BTDongle:
                    if (isAssignMac)
                    {
                        if (ConnectBTDongle(i) && ConnectWithMeter() && CheckMeterType(projCode)) return true;
                    }
                    else
                    {
                        List<string> macAddressList = DiscoveryTeldalorDeviceMac(false);
                        for (int j = 0; macAddressList != null && j < macAddressList.Count; j++)
                        {
                            macAddress = macAddressList[j];
                            isAssignMac = true;
                            if (ConnectBTDongle(i) && ConnectWithMeter()
                                && CheckMeterType(projCode))
                            {
                                rtn = true;
                                break;
                            }
                            else
                                DisconnectMeter();
                        }
                    }
                    break;
            }
            return rtn;
        }

        private bool CheckMeterType(MeterType meterName)
        {
            // Reads the project number over the open connection and compares "Td" plus that number
            // with the enum member's name; for example, ProjectNo 1234 gives "Td1234", which
            // matches only a MeterType member named Td1234.
            string meterType = "Td" + GetMeterInfo().ProjectNo;
            if (meterType == meterName.ToString())
                return true;
            else
                return false;
        }

        #region old
        private bool ConnectMeterOld()
        {
            // Earlier connect flow: an already open bridge that still answers is kept as it is,
            // and otherwise the bridges are scanned without remembering an index or checking the
            // meter type.
            if (QueryDeviceAmount() < 1)
            {
                throw new ConnectToMeterException("HID meter not found");
            }

            if (IsConnectionOpened() && (IsMeterAlive(connectRetryTime) || IsMeterAliveNoChecksum(connectRetryTime)))
                return true;          
            else
            {                
                uint deviceNumber = 0;
                int status = HidUart_GetNumDevices(ref deviceNumber, meterVID, meterPID);

                if (status == HID_UART_SUCCESS)
                {
                    for (uint i = 0; i < deviceNumber; i++)
                    {
                        if (baudRate == (uint)BaudRateType.NotDefined)
                        {
                            //because device connect performance, we thinkt probaly device to connect is BR19200                               
                            BaudRateType[] baudRateList = new BaudRateType[] { BaudRateType.BR9600, BaudRateType.BR19200 };
                            // The loop runs from the end of the array, so BR19200 is tried before
                            // BR9600, the same order connectSpecifiedHID uses.
                            for (int j = baudRateList.Length - 1; j >= 0; j--)
                            {
                                if (baudRateList[j] != BaudRateType.NotDefined)      
                                {
                                    baudRate = (uint)baudRateList[j];
                                    if (initHIDCable(i))
                                    {
                                        if (IsMeterAlive(connectRetryTime) || IsMeterAliveNoChecksum(connectRetryTime))
                                        {
                                            return true;
                                        }
                                        else
                                        {
                                            //ONLY disconnect the HID connect_, NOT close the HID connect_
                                            DisconnectMeter();
                                            // Clearing the rate after a failed probe lets the next
                                            // bridge, or the next call, scan both rates again.
                                            baudRate = (uint)BaudRateType.NotDefined;
                                        }
                                    }
                                    else
                                    {
                                        //ONLY disconnect the HID connect_, NOT close the HID connect_
                                        DisconnectMeter();
                                    }
                                }
                            }
                        }
                        else
                        {
                            if (initHIDCable(i))
                            {
                                if (IsMeterAlive(connectRetryTime) || IsMeterAliveNoChecksum(connectRetryTime))
                                {
                                    return true;
                                }
                                else //ONLY disconnect the HID connect_, NOT close the HID connect_
                                    DisconnectMeter();
                            }
                            else
                            {
                                //ONLY disconnect the HID connect_, NOT close the HID connect_
                                DisconnectMeter();
                            }                            
                        }
                    }
                }
            }

            return false;                    
        }
        #endregion

        private bool initHIDCable(uint i)
        {
            // Reopens bridge i from scratch: any handle still open is closed first, and then open,
            // UART config and timeouts must all succeed.
            int opened = 0;
            //0x00 = 0rdinal fail, so we must able to do 3 work together
            if (HidUart_IsOpened(hidDevice, ref opened) == HID_UART_SUCCESS)
            {
                if (opened == (int)TFLAG.TRUE) //If device have opened,close it firstly
                {
                    if (HidUart_Close(hidDevice) == HID_UART_SUCCESS)
                    {
                        hidDevice = System.IntPtr.Zero;
                    }                    
                }
            }

            // The && chain skips configuration once a step fails; the caller then calls
            // DisconnectMeter to release whatever did get opened.
            return HidUart_Open(ref hidDevice, i, meterVID, meterPID) == HID_UART_SUCCESS &&
                HidUart_SetUartConfig(hidDevice, baudRate, HID_UART_EIGHT_DATA_BITS
                    , HID_UART_NO_PARITY, HID_UART_SHORT_STOP_BIT, HID_UART_NO_FLOW_CONTROL) == HID_UART_SUCCESS &&
                    HidUart_SetTimeouts(hidDevice, (uint)RxTimeoutInMs, (uint)RxTimeoutInMs) == HID_UART_SUCCESS;
        }

        private bool IsConnectionOpened()
        {
            int opened = 0;
            // A zero handle counts as closed without a native call, which is why the close paths
            // zero the handle only after HidUart_Close succeeds.
            if (hidDevice != System.IntPtr.Zero &&
                HidUart_IsOpened(hidDevice, ref opened) == HID_UART_SUCCESS
                && opened == (int)TFLAG.TRUE)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// disconnect
        /// </summary>
        public override void DisconnectMeter()
        {
            // Closes the bridge only when it is open, so repeated calls are harmless. A connected
            // dongle is first switched back to command mode and hung up.
            if (IsConnectionOpened())
            {
                if (isBTDongleConnected)
                {
                    if (connectWay == HIDConnectionType.BTDongle)
                    {
                        Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") + "change at mode");
                        // +++AT switches the dongle from data mode to command mode so that it
                        // accepts ATH; the results of these AT steps are not checked.
                        ChangeToATMode();
                        Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") + "ATH");
                        ATH();
                        Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") + "clear io buffer");
                        // Drops any leftover bytes of the hangup reply before the handle is
                        // closed.
                        ClearIOBuffer();
                    }
                    // The flag is cleared even when the hangup failed, so the next ConnectBTDongle
                    // always dials again.
                    isBTDongleConnected = false;
                }

                Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") + "HidUart Close");
                int status;
                status = HidUart_Close(hidDevice);
                //!!Note!!! must call "HidUart_Close" first then set hidDevivce zero
                if (status == HID_UART_SUCCESS)
                {
                    Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") + "set hid device to zero");
                    hidDevice = System.IntPtr.Zero;
                }
                else
                {
                    // On a failed close, hidDevice keeps its value, and IsConnectionOpened may
                    // still report the bridge as open.
                    log.Error("CloseConnectionFail");
                }
                Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") + "disconnect end");
            }
        }

        public override void DisconnectBluetooth()
        {
            throw new NotImplementedException();
        }

        protected override void ClearIOBuffer()
        {
            //!!Note data lost when use this function!!
            //cp hid user's manual
            //This function discards all data currently stored in the internal UART transmit and receive buffers.
            //Any data lost in this manner cannot be recovered and resulting behavior is unpredictable. 
            //This function should only be called when normal UART transfers are not in progress.
            HidUart_FlushBuffers(hidDevice, (int)TFLAG.TRUE, (int)TFLAG.TRUE);

            // Once the flush is done, a single read of up to 1024 bytes drains anything left in
            // the bridge; it can block up to the current native read timeout, and the data is
            // thrown away.
            uint tmpDataTxRxSize = 1024;//512 * 2;
            byte[] dummyTxRx = new byte[tmpDataTxRxSize];
            uint numBytesReadUnused = tmpDataTxRxSize;

            HidUart_Read(hidDevice, dummyTxRx, tmpDataTxRxSize, ref numBytesReadUnused);
        }

        public override void Send(byte[] txCmd)
        {
            // Sends the frame one byte per native call, with TxOneByteDelayInMs after each byte;
            // for example, a 5-byte frame with a 10 ms delay takes at least 50 ms.
            log.Debug("txCmd : " + MeterCmdUtil.ConvertToHexString(txCmd));

            uint length = (uint)txCmd.Length;
            uint numBytesWritten = 0;
            uint bytesWrittenCount = 0;
            bool writeOK = false;
            byte[] tmpTxCmd = new byte[1];//one element (one by)

            for(int i = 0 ; i < length ; ++i)//send out one by one (sleep between every by to avoid too fast)
            {               
                tmpTxCmd[0] = txCmd[i];
                
                if (HidUart_Write(hidDevice, tmpTxCmd, 1, ref numBytesWritten) == HID_UART_SUCCESS)
                {
                    writeOK = true;
                    // The count is based on successful call status; numBytesWritten itself is not
                    // added up.
                    ++bytesWrittenCount;
                    System.Threading.Thread.Sleep(TxOneByteDelayInMs);
                }
                else
                {
                    break;
                }
            }

            // An empty array leaves writeOK false and throws, and so does a stop after a failed
            // byte, since bytesWrittenCount then falls short of length.
            if (!writeOK || bytesWrittenCount != length)
            {
                throw new Exception("call Send(...) method fail");
            }
        }

        [Obsolete("not support this method", true)]
        public override void Send(string txCmd)
        {
            throw new NotImplementedException();
        }

        public override byte[] Receive(int rxCmdLength)
        {
            // Uses the current RxTimeoutInMs as the overall deadline for collecting the requested
            // number of bytes.
            return Receive(rxCmdLength, RxTimeoutInMs);
        }

        [Obsolete("not support this method", true)]
        public override String Receive()
        {
            throw new System.NotSupportedException();
        }

        /// <summary>
        /// receive
        /// </summary>
        /// <param name="rxCmdLength"> rx comand length (byte[] rxCmd = new rxCmd[1]{5,...})</param>
        /// <param name="rxTimeoutInMS">rx command time out , unit:mill sec</param>
        /// <returns></returns>
        public override byte[] Receive(int rxCmdLength, int rxTimeoutInMS)
        {
            // Reads until exactly rxCmdLength bytes have been gathered, or throws TimeoutException
            // once the deadline passes; it never returns a partial frame.
            byte[] rx = new byte[rxCmdLength];
            uint rxBufferSize = (uint)rx.Length;            
            uint numBytesRead = 0;
            uint rxCount = 0;
            byte[] rxPart = new byte[rxCmdLength];

            DateTime startTime = DateTime.Now;
            do
            {
                // Each read asks only for the bytes still missing; for example, with a length of 8
                // and 3 bytes already held, it requests 5 into rxPart[0..] and then copies them to
                // rx[3..].
                int status = HidUart_Read(hidDevice, rxPart, rxBufferSize - rxCount, ref numBytesRead);
                // A timed-out read still contributes the bytes it got; any other status adds
                // nothing, and the loop retries until the deadline.
                if (status == HID_UART_SUCCESS || status == HID_UART_READ_TIMED_OUT)
                {
                    Array.Copy(rxPart, 0, rx, rxCount, numBytesRead);
                    rxCount += numBytesRead;
                }

                if (rxBufferSize <= rxCount)
                {
                    break;
                }
                else
                {
                    // The deadline is checked only between reads, so the total time can exceed
                    // rxTimeoutInMS by up to one native read timeout.
                    if ((DateTime.Now - startTime).TotalMilliseconds > rxTimeoutInMS)
                    {
                        throw new TimeoutException("timeout happen / process time(millisec) : " + (DateTime.Now - startTime).TotalMilliseconds);
                    }

                    System.Threading.Thread.Sleep(1);
                }
            }
            while (true); 

            log.Debug("rxCmd : " + MeterCmdUtil.ConvertToHexString(rx) + " / process time(millisec) : " + (DateTime.Now - startTime).TotalMilliseconds);

            return rx;
        }

        public byte[] ReceiveAT(uint rxTimeout)
        {
            // Makes one read of up to 1024 bytes with the given timeout and returns only the bytes
            // that arrived, which may be none; other statuses give null.
            byte[] rx = new byte[1024];
            uint rxBufferSize = (uint)rx.Length;
            uint numBytesRead = 0;             
            // The native read and write timeouts stay at rxTimeout after this method returns.
            int status = HidUart_SetTimeouts(hidDevice, rxTimeout, rxTimeout);
            status = HidUart_Read(hidDevice, rx, rxBufferSize, ref numBytesRead);
            switch (status)
            {                                    
                case HID_UART_SUCCESS:
                case HID_UART_READ_TIMED_OUT:
                    byte[] tmp = new byte[numBytesRead];
                    for (int i = 0; i < numBytesRead; i++) tmp[i] = rx[i];
                    
                    return tmp;                    
            }
            return null;
        }
        public byte[] ReceiveAT()
        {
            // Same as ReceiveAT(uint), but it keeps whatever native timeouts are currently set on
            // the handle.
            byte[] rx = new byte[1024];
            uint rxBufferSize = (uint)rx.Length;
            uint numBytesRead = 0;
            int status = HidUart_Read(hidDevice, rx, rxBufferSize, ref numBytesRead);
            switch (status)
            {
                case HID_UART_SUCCESS:
                case HID_UART_READ_TIMED_OUT:
                    byte[] tmp = new byte[numBytesRead];
                    for (int i = 0; i < numBytesRead; i++) tmp[i] = rx[i];

                    return tmp;
            }
            return null;
        }

        private bool AT()
        {
            // The 200 ms native timeout is replaced at once, because SendAndReceiveATCmd reads
            // through ReceiveAT(uint), which sets the native timeouts to the 1000 ms exchange
            // limit.
            HidUart_SetTimeouts(hidDevice, rxATCmdTimeoutInMS, rxATCmdTimeoutInMS);

            // The leading carriage return comes before the AT command; the exchange succeeds once
            // "OK" appears in the reply within 1000 ms.
            return IsSendAndReceiveCorrectRxATCmd("\rAT\r", "OK", 1000);
        }

        private bool ATS318()
        {
            bool rtn = false;

            // Only Type2 and Type3 have a PIN here; any other type returns false, which stops
            // ConnectBTDongle before the dial.
            switch (BT_Type)
            {
                case BluetoothType.Type2: rtn =  ATS318("111111"); break;
                case BluetoothType.Type3: rtn =  ATS318("0000"); break;
            }

            return rtn;
        }

        private bool ATS318(string pinCode)
        {
            return IsSendAndReceiveCorrectRxATCmd("ATS318=" + pinCode + "\r", "OK", 600);
        }

        private bool ATBINQ(ref List<string> macList)
        {            
            try
            {
                // Runs a Bluetooth inquiry that can take up to 30 s; on timeout the exception is
                // logged, macList is left unchanged, and false is returned.
                string rxValue = SendAndReceiveATCmd("AT+BINQ 0\r", "OK", 30000);
                macList.Clear();
                string[] rxValues = rxValue.Split('\n');
                for (int i = 0; i < rxValues.Length; i++)
                {
                    // Keeps only reply lines of 17 or more characters that contain one of the two
                    // marker strings, compared without regard to case.
                    if (rxValues[i].Length >= 17 && (rxValues[i].ToUpper().Contains("1F00") || rxValues[i].ToUpper().Contains("240404")) )
                    {
                        int classIndex = rxValues[i].ToUpper().IndexOf("1F00", 0);
                        if (classIndex <= 0) classIndex = rxValues[i].ToUpper().IndexOf("240404", 0);
                        // The address is the 12 characters that start 13 characters before the
                        // marker; for example, with the marker at index 20 the MAC is taken from 7
                        // to 18. A marker earlier than index 13 makes Substring throw, so the
                        // method returns false.
                        string foundMac = rxValues[i].Substring(classIndex - 13, 12);
                        // A device reported on more than one line is added only once.
                        if (!macList.Contains(foundMac))
                            macList.Add(foundMac);
                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                log.Debug(ex.Message);
                
            }
            return false;
        }

        private bool ATD(string mac)
        {
            // This timeout is replaced as soon as the exchange starts reading, which sets the
            // native timeouts to 8000 ms; the handle keeps that value after the dial.
            HidUart_SetTimeouts(hidDevice, (uint)RxTimeoutInMs, (uint)RxTimeoutInMs);

            // The dial succeeds once the reply contains "CONNECT", and from then on the dongle
            // passes bytes straight through to the meter.
            return IsSendAndReceiveCorrectRxATCmd("ATD " + mac + "\r", "CONNECT", 8000);
        }

        private bool ATH()
        {
            // The hangup counts as successful only when "NO CARRIER" comes back within 5 s.
            return IsSendAndReceiveCorrectRxATCmd("ATH\r", "NO CARRIER", 5000);
        }

        private bool ChangeToATMode()
        {
            // The escape string goes out through Send, so it keeps the per-byte delay between
            // characters.
            return IsSendAndReceiveCorrectRxATCmd("+++AT", "OK", 3000);
        }

        /// <summary>
        /// get meter's mac address.
        /// 
        /// The API will behave uncertainly(have connected to teldalor BT meter before) or too slow.
        /// </summary>
        /// <param name="isReleaseHardwareResourceAfterInvoke">release connection after invoke this method, if you want to release</param>
        /// <returns>mac address list</returns>
        public List<string> DiscoveryTeldalorDeviceMac(bool isReleaseHardwareResourceAfterInvoke)
        {
            // Throws when no bridge matches. Otherwise it returns the list from the first bridge
            // that passes AT and the inquiry, and that list may be empty; null means no bridge got
            // that far.
            if (QueryDeviceAmount() < 1)
            {
                throw new ConnectToMeterException("HID meter not found");
            }
            uint deviceNumber = 0;
            List<string> macList = new List<string>();
            try
            {
                int status = HidUart_GetNumDevices(ref deviceNumber, meterVID, meterPID);                
                if (status == HID_UART_SUCCESS)
                {                    
                    for (uint i = 0; i < deviceNumber; i++)
                    {
                        // Each failed bridge stays open until initHIDCable for the next index
                        // closes it again.
                        if (initHIDCable(i) && AT() && ATBINQ(ref macList))
                            return macList;
                    }
                }

                return null;
            }
            finally
            {
                // Runs on every exit path, including the early return and any exception, so
                // callers that pass true get the bridge closed even when discovery fails.
                if (isReleaseHardwareResourceAfterInvoke)
                    DisconnectMeter();
            }
           
        }

        /// <summary>
        /// A timeout or any other exception is logged and turned into false, so the AT steps can be
        /// chained with &amp;&amp; and never throw.
        /// </summary>
        private bool IsSendAndReceiveCorrectRxATCmd(string txATCmd, string correctRxATCmdValue, int timeoutInMS)
        {       
            try
            {
                string rxATCmd = SendAndReceiveATCmd(txATCmd, correctRxATCmdValue, timeoutInMS);
                if (rxATCmd.Contains(correctRxATCmdValue))
                {
                    return true;
                }
            }
            catch (Exception ex)
            {
                log.Debug(ex.Message);
            }

            //if exist exception => return false
            return false;
        }

        /// <summary>
        /// Returns the whole reply text collected up to and including the first occurrence of the
        /// stop string, or throws TimeoutException.
        /// </summary>
        private string SendAndReceiveATCmd(string txATCmd, string stopValueForRxATCmd, int timeoutInMS)
        {
            DateTime startTime = DateTime.Now;

            StringBuilder responseBuf = new StringBuilder();
            try
            {
                Console.WriteLine(System.DateTime.Now.ToString("HH:mm:ss") + "SendAndReceiveATCmd::txATCmd:" + txATCmd + "  stopValue:" + stopValueForRxATCmd);
                // The string is encoded with the system default code page, and the reply is
                // decoded the same way.
                byte[] txATByte = Encoding.Default.GetBytes(txATCmd);
                Send(txATByte);

                while (true)
                {
                    // Each read can block for up to timeoutInMS, so the total wait can reach about
                    // twice timeoutInMS before the check below throws.
                    byte[] responseData = ReceiveAT((uint)timeoutInMS);
                    if (responseData != null)
                    {
                        responseBuf.Append(Encoding.Default.GetString(responseData));
                        Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") + "receive data" + responseBuf.ToString());
                        // The whole buffer is searched, so a stop string split across two reads is
                        // still found.
                        if (responseBuf.ToString().Contains(stopValueForRxATCmd))
                        {                            
                            log.Debug("rxATCmd : " + responseBuf.ToString());
                            Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") + "receive correct word");
                            return responseBuf.ToString();
                        }
                    }

                    if ((DateTime.Now - startTime).TotalMilliseconds > timeoutInMS)
                    {
                        throw new TimeoutException("timeout happen / process time(millisec) : " + (DateTime.Now - startTime).TotalMilliseconds);
                    }

                    System.Threading.Thread.Sleep(1);
                }
                
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// close hid cable instance
        /// </summary>
        public void Close()
        {
            // Closes the native handle like the tail end of DisconnectMeter, but sends no AT
            // hangup to a dongle and leaves isBTDongleConnected unchanged.
            try
            {
                Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") + " library starting close ");
                int status;
                if (IsConnectionOpened())
                {
                    Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") + " library hiddevice" + hidDevice.ToString());
                    status = HidUart_Close(hidDevice);
                    //!!Note!!! must call "HidUart_Close" first then set hidDevivce zero
                    if (status == HID_UART_SUCCESS)
                    {
                        Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") + " library close set hiddevice to zero");
                        hidDevice = System.IntPtr.Zero;
                    }
                    else
                    {
                        log.Error("CloseConnectionFail");
                    }
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") + " library close catch :: " + ex.Message);
                throw ex;
            }
        }
    }
}
