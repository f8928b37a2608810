/*
 * Decodes one 8-byte glucose record into a date and time, a 16-bit value and two parameter bytes,
 * and keeps the raw bytes for ToString. The date fields are packed bits, and a value of 0xFFFF
 * marks the reading Invalid at construction. Readers such as Td4243 may later overwrite
 * MeasuredStatus.
 */
using System;

namespace TeldaLor.PcLink.Meter.Record
{
    /// <summary>
    /// 8 bytes (0x25 reply D0-D3, 0x26 reply D0-D3): [0],[1] date as BloodPressure (day, month, year-2000);
    /// [2] minute (bits 0-5, bit 7 clear: glucose); [3] hour (bits 0-4); [4],[5] value low/high;
    /// [6] BloodParameter2 (type); [7] BloodParameter1 (slot). All 0xFF is an empty record.
    /// </summary>
    public class BloodGlucose : AbstractRecord
    {
        private int value;
        private BloodParameter1 bloodPara1;
        private BloodParameter2 bloodPara2;
        private BloodMeasuredStatus measuredStatus = BloodMeasuredStatus.Normal;

        public BloodGlucose(byte[] rx25Andrx26DataBytes)
        {
            this.recordRawBytes = rx25Andrx26DataBytes;
            this.measureDateTime = ToDateTime(rx25Andrx26DataBytes);
            // Little-endian: bytes 0x2C, 0x01 give 0x012C = 300, and an all-0xFF record gives
            // 0xFFFF.
            this.value = rx25Andrx26DataBytes[5] << 8 | rx25Andrx26DataBytes[4];
            this.bloodPara2 = (BloodParameter2)rx25Andrx26DataBytes[6];
            this.bloodPara1 = (BloodParameter1)rx25Andrx26DataBytes[7];
            if (this.value == 0xFFFF)
                this.measuredStatus = BloodMeasuredStatus.Invalid;
        }

        internal static DateTime ToDateTime(byte[] b)
        {
            int day = b[0] & 0x1F;
            // Month spans two bytes: the top three bits of b[0] are its low bits and bit 0 of b[1]
            // is its fourth bit. So b[0]=0x6F with that bit clear gives day 15, month 3, and with
            // it set gives month 11.
            int month = (b[0] >> 5) + ((b[1] & 0x01) << 3);
            int year = (b[1] >> 1) + 2000;
            try
            {
                // The masks drop the flag bits above hour and minute, and seconds are always 0.
                return new DateTime(year, month, day, b[3] & 0x1F, b[2] & 0x3F, 0);
            }
            catch (ArgumentOutOfRangeException)
            {
                // Out-of-range fields make the constructor throw; the 0xFF bytes of an empty
                // record give day 31 and month 15.
                return DateTime.MinValue; //empty record
            }
        }

        public int Value
        {
            get { return this.value; }
        }

        public BloodParameter1 BloodPara1
        {
            get { return this.bloodPara1; }
        }

        public BloodParameter2 BloodPara2
        {
            get { return this.bloodPara2; }
        }

        public BloodMeasuredStatus MeasuredStatus
        {
            get { return this.measuredStatus; }
            // Settable so that a driver can replace the Normal or Invalid status decided in the
            // constructor.
            set { this.measuredStatus = value; }
        }

        public override string ToString()
        {
            return "MeasureTime:" + this.MeasureDateTime + ",Value:" + this.value + ",Para1:" + this.bloodPara1
                + ",Para2:" + this.bloodPara2 + ",Status:" + this.measuredStatus
                + ",RawData:" + MeterCmdUtil.ConvertToHexString(this.recordRawBytes);
        }
    }
}
