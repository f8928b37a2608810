/*
 * Reads stored BloodPressure records through raw 16-bit memory reads instead of the base class's
 * record commands. Every read uses command 0x22 through the no-checksum exchange. Records sit as
 * eight-byte slots from 0x400 in a ring buffer, and the words at 0x3A, 0x3C and 0x3E hold the
 * record count, the newest slot and the oldest slot. GetRecordAmount loads those indices into
 * fields that GetRecord depends on, so a count must be read before any record; the inherited
 * GetAllRecord does this in order. Clearing rewrites the same three words.
 */
using System;
using TeldaLor.PcLink.Connection;
using TeldaLor.PcLink.Meter.Record;
using log4net;
namespace TeldaLor.PcLink.Meter
{
    public class Td3018_527: AbstractMeter
    {
        private const Int32 MemoryBase = 0x400;
        private const Int32 MemoryOffset = 0x8;
        /// <summary>
        /// Ring capacity, used to map indices that go past the newest slot back into the buffer.
        /// </summary>
        private const Int32 MaxRecord = 351;
        private Int32 NewestIdx = 0x000;
        private Int32 OldestIdx = 0x000;
        private Int32 TotalIdx = 0x000;

        public Td3018_527(AbstractConnection connection, Int32 txOneByteDelayInMs,
            Int32 txCommandDelayInMs, Int32 rxTimeoutInMS, Int32 retryTimes) : base(connection, txOneByteDelayInMs, txCommandDelayInMs, rxTimeoutInMS, retryTimes)
        {
        }

        public override byte[] GetMemoryData(byte lowByteAddress, byte highByteAddress)
        {
            Byte[] txBytes, rxBytes;

            txBytes = new Byte[] { 0x51, 0x22, 0x00, 0x00, 0x00, 0x00, 0xA3 };
            txBytes[2] = lowByteAddress;
            txBytes[3] = highByteAddress;
            // Passes 7 and 2 to the no-checksum exchange. Only reply bytes 4 and 5 are returned.
            rxBytes = connection.SendAndReceiveNoChecksum(txBytes, 7, 2);

            Byte[] returnBytes = new Byte[2];
            returnBytes[0] = rxBytes[4];
            returnBytes[1] = rxBytes[5];
            return returnBytes;
        }

        public override MeterType GetMeterType()
        {
            Byte[] result = this.GetMemoryData(0x02, 0x00);
            // Reads the word at 0x0002 and formats it as four decimal digits, unlike the hex
            // digits in the base class; a word value of 3018 gives "Td3018".
            String projectNumber = String.Format("{0:d4}", result[1] * 256 + result[0]);
            return (MeterType)Enum.Parse(typeof(MeterType), "Td" + projectNumber);
        }

        public override int GetRecordAmount(MeterUserNo userNo)
        {
            return this.GetRecordAmount();
        }

        public Int32 GetRecordAmount()
        {
            Byte[] result = this.GetMemoryData(0x3A, 0x00);
            Int32 storageNumber = result[1] << 8 | result[0];
            result = this.GetMemoryData(0x3C, 0x00);
            NewestIdx = (result[1] << 8 | result[0]);
            // 0xFFFF, the value ClearAllRecords writes, is read as index 0. The oldest index below
            // is treated the same way.
            if (NewestIdx == 0xFFFF)
                NewestIdx = 0;

            result = this.GetMemoryData(0x3E, 0x00);
            OldestIdx = (result[1] << 8 | result[0]);
            if (OldestIdx == 0xFFFF)
                OldestIdx = 0;

            TotalIdx = storageNumber;
            return storageNumber;
        }

        public override AbstractRecord GetRecord(int recIndex, MeterUserNo userNo)
        {
            return GetRecord(recIndex);
        }

        public AbstractRecord GetRecord(int recIndex)
        {
            Byte lowAddr = 0x00;
            Byte hiAddr = 0x00;
            Int32 currentAddr = 0x00;
            Byte[] recordBytes = new Byte[8];

            // With OldestIdx 0, slots count back from the newest: NewestIdx 5 and recIndex 2 give
            // slot 3 at 0x400 + 3 * 8 = 0x418. With OldestIdx set, indices past the newest
            // continue from slot MaxRecord + OldestIdx - recIndex. For example, OldestIdx 10,
            // NewestIdx 5 and recIndex 7 give slot 354.
            if (OldestIdx == 0x000)
            {
                currentAddr = MemoryBase + (NewestIdx - recIndex) * MemoryOffset;
            }
            else if (OldestIdx > 0x000)
            {
                if (recIndex <= NewestIdx)
                    currentAddr = MemoryBase + (NewestIdx - recIndex) * MemoryOffset;
                else
                    currentAddr = MemoryBase + (MaxRecord + OldestIdx - recIndex) * MemoryOffset;
            }

            // Four two-byte reads fill the eight record bytes in address order. Convert.ToByte
            // throws OverflowException if an address goes above 0xFFFF.
            for (Int32 i = 0; i < 4; i++)
            {
                lowAddr = System.Convert.ToByte((currentAddr + (i * 2)) & 0xFF);
                hiAddr = System.Convert.ToByte((currentAddr + (i * 2)) >> 8);
                Byte[] result = this.GetMemoryData(lowAddr, hiAddr);
                recordBytes[i * 2] = result[0];
                recordBytes[i * 2 + 1] = result[1];
            }

            return new BloodPressure(recordBytes);
        }

        public void ClearAllRecords()
        {
            this.ClearAllRecords(MeterUserNo.CurrentUser);
        }

        public override void ClearAllRecords(MeterUserNo userNo)
        {
            // Sets the oldest and newest index words to 0xFFFF and the count word to 0.
            // GetRecordAmount then reads this as an empty buffer with both indices at 0.
            connection.SendAndReceiveNoChecksum(new Byte[] { 0x51, 0x32, 0x3E, 0x00, 0xFF, 0xFF, 0xA3 }, 7, 1);
            connection.SendAndReceiveNoChecksum(new Byte[] { 0x51, 0x32, 0x3C, 0x00, 0xFF, 0xFF, 0xA3 }, 7, 1);
            connection.SendAndReceiveNoChecksum(new Byte[] { 0x51, 0x32, 0x3A, 0x00, 0x00, 0x00, 0xA3 }, 7, 1);
        }

        /// <summary>
        /// Obsolete with error set makes any call through a Td3018_527-typed reference fail to
        /// compile. A call through an AbstractMeter reference still reaches this override and
        /// throws NotSupportedException.
        /// </summary>
        [Obsolete("not support this method", true)]
        public override DateTime GetDateTime()
        {
            throw new System.NotSupportedException();
        }

        /// <summary>
        /// The same compile-time block and runtime exception apply to setting the clock.
        /// </summary>
        [Obsolete("not support this method", true)]
        public override void SetDateTime(DateTime dateTime)
        {
            throw new System.NotSupportedException();
        }
    }
}
