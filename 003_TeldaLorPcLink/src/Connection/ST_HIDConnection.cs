/*
 * Talks to a USB HID meter found by vendor and product id. Send splits a command across output
 * reports. Receive collects the payload bytes of input reports into rxBuffer until the requested
 * count is there, then takes exactly that many from the front. ConnectMeter opens the stream once,
 * reuses it on later calls, and keeps it only if the base class's alive probe succeeds. Send and
 * Receive use the device and stream, so they need a successful ConnectMeter first.
 */
using System;
using System.Collections.Generic;
using HidSharp;
using log4net;

namespace TeldaLor.PcLink.Connection
{
    /// <summary>
    /// USB HID connection (ST HID-UART meters) through HidSharp. Reports: byte 0 report id 0,
    /// byte 1 the count of frame bytes that follow. Nothing is opened before ConnectMeter.
    /// </summary>
    public class ST_HIDConnection : AbstractConnection
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(ST_HIDConnection));
        private readonly UInt16 meterVID;
        private readonly UInt16 meterPID;
        private HidDevice device;
        private HidStream stream;
        /// <summary>
        /// Bytes read past a request stay here for the next Receive, and ClearIOBuffer drops them.
        /// </summary>
        private readonly List<byte> rxBuffer = new List<byte>();

        public ST_HIDConnection(UInt16 meterVID, UInt16 meterPID)
        {
            this.meterVID = meterVID;
            this.meterPID = meterPID;
        }

        public override bool ConnectMeter()
        {
            if (stream == null)
            {
                device = DeviceList.Local.GetHidDeviceOrNull(meterVID, meterPID);
                if (device == null || !device.TryOpen(out stream))
                {
                    log.Debug("ST HID device not found");
                    stream = null;
                    return false;
                }
            }
            if (IsMeterAlive(2))
                return true;
            // A device that opens but fails the alive probe has its stream closed, so the next
            // ConnectMeter opens it again.
            DisconnectMeter();
            return false;
        }

        public override void DisconnectMeter()
        {
            if (stream != null)
                stream.Dispose();
            stream = null;
        }

        public override void DisconnectBluetooth()
        {
            DisconnectMeter();
        }

        public override void Send(byte[] txCmd)
        {
            byte[] report = new byte[device.GetMaxOutputReportLength()];
            // Each report carries at most its length minus 2 command bytes: with 65-byte reports a
            // 100-byte command goes out as 63 bytes, then 37.
            for (int i = 0; i < txCmd.Length; i += report.Length - 2)
            {
                int n = Math.Min(txCmd.Length - i, report.Length - 2);
                Array.Clear(report, 0, report.Length);
                // Byte 0 stays 0 as the report id after the clear, and unused bytes after the
                // payload stay 0.
                report[1] = (byte)n;
                Array.Copy(txCmd, i, report, 2, n);
                stream.Write(report);
            }
        }

        public override void Send(string txCmd)
        {
            throw new NotSupportedException();
        }

        public override byte[] Receive(int rxCmdLength)
        {
            return Receive(rxCmdLength, RxTimeoutInMs);
        }

        public override byte[] Receive(int rxCmdLength, int rxTimeoutInMS)
        {
            stream.ReadTimeout = rxTimeoutInMS;
            byte[] report = new byte[device.GetMaxInputReportLength()];
            while (rxBuffer.Count < rxCmdLength)
            {
                int n = stream.Read(report, 0, report.Length); //TimeoutException when nothing comes
                // Only as many bytes as byte 1 counts are copied, and never more than were
                // actually read.
                for (int i = 2; i < n && i < 2 + report[1]; i++)
                    rxBuffer.Add(report[i]);
            }
            byte[] rxCmd = rxBuffer.GetRange(0, rxCmdLength).ToArray();
            rxBuffer.RemoveRange(0, rxCmdLength);
            return rxCmd;
        }

        public override string Receive()
        {
            throw new NotSupportedException();
        }

        protected override void ClearIOBuffer()
        {
            rxBuffer.Clear();
        }
    }
}
