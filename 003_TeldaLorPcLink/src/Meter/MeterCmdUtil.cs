/*
 * Holds the fixed frames for commands 0x23, 0x27, 0x28, 0x50 and 0x52, with all four data bytes
 * zero. Outgoing frames get a checksum byte through AppendOneByteCheckSumToCmd. Received frames
 * are checked by comparing their last byte with the checksum of the bytes before it.
 * ConvertToHexString formats bytes for the debug log written on each failed check.
 */
using System;
using System.Text;
using log4net;

namespace TeldaLor.PcLink.Meter
{
    /// <summary>
    /// Command frames {0x51, CMD, D0, D1, D2, D3, 0xA3} and the checksum byte sent after them:
    /// the low 8 bits of the sum of all preceding bytes.
    /// </summary>
    public static class MeterCmdUtil
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(MeterCmdUtil));

        public static readonly byte[] tx23 = { 0x51, 0x23, 0x00, 0x00, 0x00, 0x00, 0xA3 };
        public static readonly byte[] tx27 = { 0x51, 0x27, 0x00, 0x00, 0x00, 0x00, 0xA3 };
        public static readonly byte[] tx28 = { 0x51, 0x28, 0x00, 0x00, 0x00, 0x00, 0xA3 };
        public static readonly byte[] tx50 = { 0x51, 0x50, 0x00, 0x00, 0x00, 0x00, 0xA3 };
        public static readonly byte[] tx52 = { 0x51, 0x52, 0x00, 0x00, 0x00, 0x00, 0xA3 };

        public static string ConvertToHexString(byte[] bytes)
        {
            if (bytes == null)
                return "null";
            StringBuilder sb = new StringBuilder();
            foreach (byte b in bytes)
                sb.Append(b.ToString("X2")).Append(' ');
            // Each byte becomes two uppercase hex digits followed by a space, and the trailing
            // space is trimmed: {0x51, 0xA3} gives "51 A3".
            return sb.ToString().TrimEnd();
        }

        private static byte CheckSum(byte[] cmd, int count)
        {
            int sum = 0;
            for (int i = 0; i < count; i++)
                sum += cmd[i];
            // Example for tx23: 0x51 + 0x23 + 0xA3 = 0x117, and the low byte 0x17 is the checksum.
            return (byte)(sum & 0xFF);
        }

        public static byte[] AppendOneByteCheckSumToCmd(byte[] txCmdWithoutLastByteCheckSum)
        {
            byte[] cmd = new byte[txCmdWithoutLastByteCheckSum.Length + 1];
            // The input array is left untouched; the result is a new array one byte longer with
            // the checksum in its last position.
            Array.Copy(txCmdWithoutLastByteCheckSum, cmd, txCmdWithoutLastByteCheckSum.Length);
            cmd[cmd.Length - 1] = CheckSum(cmd, cmd.Length - 1);
            return cmd;
        }

        public static bool IsDoLastByteCheckSumSuccess(byte[] rxCmd)
        {
            // A null frame, or one of one byte or less, fails the check and is logged as such.
            bool ok = rxCmd != null && rxCmd.Length > 1 && rxCmd[rxCmd.Length - 1] == CheckSum(rxCmd, rxCmd.Length - 1);
            if (!ok)
                log.Debug("checksum error : " + ConvertToHexString(rxCmd));
            return ok;
        }
    }
}
