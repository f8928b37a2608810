/*
 * Talks to one meter model through the shared connection using 7-byte commands framed by 0x51 and
 * 0xA3, in either a checksum or a no-checksum form. The form is found by trying a no-checksum
 * memory read and falling back to the base class read on any exception, and most operations repeat
 * that probe before sending. Record counts, record reads and clearing then take one of two paths.
 * Meters whose model word is 0x0437, or whose firmware revision lies outside 10 to 37, use indexed
 * record commands; all others have their ring buffer read word by word from memory. On the second
 * path GetRecordAmount must run before GetRecord, because it loads the newest and oldest indexes
 * used to locate each record.
 */
using System;
using TeldaLor.PcLink.Connection;
using log4net;

namespace TeldaLor.PcLink.Meter.Record
{
    public class Td3213 : AbstractMeter
    {


        private static readonly ILog log = LogManager.GetLogger(typeof(Td3213));
        /// <summary>
        /// Start of the record area that is read directly on the non-TI path; each record takes
        /// MemoryOffset (8) bytes.
        /// </summary>
        private const int MemoryBase = 0x500;
        private const int MemoryOffset = 8;
        /// <summary>
        /// Ring size used to count back once the newest index has wrapped below the oldest.
        /// </summary>
        private const int MaxRecord = 351;
        /// <summary>
        /// NewestIdx and OldestIdx are filled only by GetRecordAmountNotTI, and GetRecordNotTI
        /// relies on them; before that call both are 0.
        /// </summary>
        private int NewestIdx = 0;
        private int OldestIdx = 0;
        private int TotalIdx = 0;
        /// <summary>
        /// Reset by every probe in IsTIModel or checkHasCheckSum; chooses between the connection's
        /// checksum and no-checksum command forms everywhere below.
        /// </summary>
        private bool IsHasCheckSum = false;
        private bool IsTIFlag = false;

        public Td3213(AbstractConnection connection, int txOneByteDelayInMs, int txCommandDelayInMs, int rxTimeoutInMS, int retryTimes)
            :base(connection,  txOneByteDelayInMs,  txCommandDelayInMs,  rxTimeoutInMS,  retryTimes)
        {

        }

        #region "Memory/Meter function definition"
        public override byte[] GetMemoryData(byte lowByteAddress, byte highByteAddress)
        {
            byte[] rxCmd;
            
            // Command 0x22 carries the address in bytes 2 and 3; the two data bytes come back at
            // reply positions 4 and 5, and callers combine them low byte first.
            byte[] sndCmd = new byte[]{0x51, 0x22, 0x00, 0x00, 0x00, 0x00, 0xA3} ;
            sndCmd[2] = lowByteAddress; sndCmd[3] = highByteAddress;
            rxCmd = connection.SendAndReceiveNoChecksum(sndCmd, 7, 2);

            byte[] dataCmd = new byte[2];
            dataCmd[0] = rxCmd[4];
            dataCmd[1] = rxCmd[5];

            return dataCmd;
        }

        public bool IsTIModel()
        {
            bool isTIModel = false;
            byte[] ModelName;
            try
            {
                // The no-checksum read is tried first. Any exception switches to the base class
                // read and marks the meter as using checksums; if that read also throws, the
                // exception reaches the caller.
                ModelName = GetMemoryData(0x00, 0x00);
                this.IsHasCheckSum = false;
            }
            catch (System.Exception)
            {
                ModelName = base.GetMemoryData(0x00, 0x00);
                this.IsHasCheckSum = true;
            }
            // High byte first: reply bytes {0x37, 0x04} give "0437", the only value treated as TI.
            switch (ModelName[1].ToString("X2") + ModelName[0].ToString("X2"))
            {
                case "0437":
                    isTIModel = true; break;
                default:
                    isTIModel = false; break;
            }
            return isTIModel;
        }

        private void checkHasCheckSum()
        {
            try
            {
                // Same probe as IsTIModel, keeping only the flag.
                GetMemoryData(0x00, 0x00);
                this.IsHasCheckSum = false;
            }
            catch (System.Exception)
            {
                base.GetMemoryData(0x00, 0x00);
                this.IsHasCheckSum = true;
            }
        }

        public override MeterType GetMeterType()
        {
            byte[] ProjectBytes;
            string ProjectNo;
            if (IsTIModel())
            {
                ProjectNo = base.GetMeterInfo().ProjectNo;
            }
            else
            {
                // Address 2 holds the project number; bytes {0x13, 0x32} are formatted high byte
                // first, in lowercase hex, as "3213".
                if (IsHasCheckSum) ProjectBytes = base.GetMemoryData(0x02, 0x00); else ProjectBytes = GetMemoryData(0x02, 0x00);
                ProjectNo = string.Format("{0:x2}", ProjectBytes[1]) + string.Format("{0:x2}", ProjectBytes[0]);
            }
            // Enum.Parse throws ArgumentException when no MeterType member is named Td followed by
            // that text.
            return (MeterType)System.Enum.Parse(typeof(MeterType), "Td" + ProjectNo);
        }

        public override MeterInfo GetMeterInfo()
        {
            return new MeterInfo(GetMeterType().ToString(), "", 1);
        }

        public override int GetRecordAmount(MeterUserNo userNo)
        {
            // userNo is ignored.
            return GetRecordAmount();
        }

        public int GetRecordAmount()
        {
            // Re-probes the model and the checksum form on each call.
            this.IsTIFlag = IsTIModel();
            if (this.IsTIFlag)
            {
                return GetRecordAmountTI();
            }
            else
            {
                FirmwareInfo firmware = GetFirmwareInfo();
                // Firmware revisions 10 to 37 use the directly read ring buffer; every other
                // revision, like TI models, uses the indexed count command.
                if (firmware.FirmwareRev >= 10 && firmware.FirmwareRev < 38)
                    return GetRecordAmountNotTI();
                else
                    return GetRecordAmountTI();
            }

        }

        private int GetRecordAmountTI()
        {
            byte[] rxCmd;
            // Command 0x2B: the checksum form expects 8 reply bytes and the other form 7. The
            // count is byte 3 high and byte 2 low, so bytes 0x5F and 0x01 give 351.
            if (IsHasCheckSum) rxCmd = connection.SendAndReceive(new byte[] { 0x51, 0x2B, 0x00, 0x00, 0x00, 0x00, 0xA3 }, 8); else rxCmd = connection.SendAndReceiveNoChecksum(new byte[] { 0x51, 0x2B, 0x00, 0x00, 0x00, 0x00, 0xA3 }, 7, 1);
            int recordAmount = (rxCmd[3] << 8) + rxCmd[2];
            log.Debug("Storage Number : " + recordAmount);

            return recordAmount;
        }

        private int GetRecordAmountNotTI()
        {
            byte[] rxCmd;
            // Reads the count at 0x94, the newest index at 0x96 and the oldest at 0x98, each low
            // byte first; 0xFFFF in either index is treated as 0.
            if (IsHasCheckSum) rxCmd = base.GetMemoryData(0x94, 0x00); else rxCmd = GetMemoryData(0x94, 0x00);
            int recordAmount = (rxCmd[1] << 8) + rxCmd[0];
            if (IsHasCheckSum) rxCmd = base.GetMemoryData(0x96, 0x00); else rxCmd = GetMemoryData(0x96, 0x00);
            this.NewestIdx = (rxCmd[1] << 8) + rxCmd[0];
            if (this.NewestIdx == 0xFFFF) this.NewestIdx = 0;
            if (IsHasCheckSum) rxCmd = base.GetMemoryData(0x98, 0x00); else rxCmd = GetMemoryData(0x98, 0x00);
            this.OldestIdx = (rxCmd[1] << 8) + rxCmd[0];
            if (this.OldestIdx == 0xFFFF) this.OldestIdx = 0;
            this.TotalIdx = recordAmount;

            return recordAmount;

        }

        public override AbstractRecord GetRecord(int recIndex, MeterUserNo userNo)
        {
            return GetRecord(recIndex);
        }

        public AbstractRecord GetRecord(int recIndex)
        {
            if (IsTIModel())
            {
                return GetRecordTI(recIndex);
            }
            else
            {
                FirmwareInfo firmware = GetFirmwareInfo();
                if (firmware.FirmwareRev >= 10 && firmware.FirmwareRev < 38)
                    return GetRecordNotTI(recIndex);
                else
                    return GetRecordTI(recIndex);
            }
        }

        private AbstractRecord GetRecordTI(int recIndex)
        {
            int low = 0;
            int high = 0;
            // The index is split into low and high bytes, so 300 gives low 44 and high 1; values
            // up to 255 need no high byte.
            if (recIndex > 255)
            {
                low = recIndex & 0xff;
                high = recIndex >> 8;
            }
            else
            {
                low = recIndex;
            }
            byte[] rxCmd, rxCmd2;
            if (IsHasCheckSum)
            {
                // Commands 0x25 and 0x26 return the first and the second four bytes of the same
                // record, at reply positions 2 to 5.
                rxCmd = connection.SendAndReceive(new byte[] { 0x51, 0x25, (byte)low, (byte)high, 0x00, 0x00, 0xA3 }, 8, 1);
                rxCmd2 = connection.SendAndReceive(new byte[] { 0x51, 0x26, (byte)low, (byte)high, 0x00, 0x00, 0xA3 }, 8, 1);
            }
            else
            {
                rxCmd = connection.SendAndReceiveNoChecksum(new byte[] { 0x51, 0x25, (byte)low, (byte)high, 0x00, 0x00, 0xA3 }, 7, 1);
                rxCmd2 = connection.SendAndReceiveNoChecksum(new byte[] { 0x51, 0x26, (byte)low, (byte)high, 0x00, 0x00, 0xA3 }, 7, 1);
            }


            byte[] rxCmdtmp = new byte[8];
            //Memory data 0~3
            rxCmdtmp[0] = rxCmd[2];
            rxCmdtmp[1] = rxCmd[3];
            rxCmdtmp[2] = rxCmd[4];
            rxCmdtmp[3] = rxCmd[5];
            //Memory data 4~7
            rxCmdtmp[4] = rxCmd2[2];
            rxCmdtmp[5] = rxCmd2[3];
            rxCmdtmp[6] = rxCmd2[4];
            rxCmdtmp[7] = rxCmd2[5];
            // Bit 7 of record byte 2 picks the type: clear gives BloodGlucose, set gives
            // BloodPressure.
            if ((rxCmdtmp[2] & 0x80) / 0x80 == 0)
            {
                return new BloodGlucose(rxCmdtmp);
            }
            else
            {
                return new BloodPressure(rxCmdtmp);
            }
        }

        private AbstractRecord GetRecordNotTI(int recIndex)
        {
            byte low = 0, high = 0;
            int MemIndex = 0;
            byte[] rxCmdtmp = new byte[8];
            //計算MemoryIndex
            if (this.OldestIdx == 0x00)
            {
                // With OldestIdx 0, records count back from the newest: NewestIdx 5 and recIndex 2
                // give 0x500 + 3 * 8 = 0x518. A recIndex above NewestIdx here makes the address
                // negative, and Convert.ToByte below then throws OverflowException.
                MemIndex = MemoryBase + (this.NewestIdx - recIndex) * MemoryOffset;
            }
            else if (this.OldestIdx > 0x00)
            {
                // After wrap-around, indexes past NewestIdx are counted from the end of the
                // MaxRecord ring: NewestIdx 3, OldestIdx 4 and recIndex 10 give 0x500 + (351 + 4 -
                // 10) * 8 = 0xFC8.
                if (recIndex > this.NewestIdx)
                    MemIndex = MemoryBase + (MaxRecord + this.OldestIdx - recIndex) * MemoryOffset;
                else
                    MemIndex = MemoryBase + (this.NewestIdx - recIndex) * MemoryOffset;
            }

            //依MemoryIndex計算出所要讀取記錄的記憶體LOW,HIGH address , 共需讀取四次
            byte[] rxCmd;
            // Each memory read returns two bytes, so four reads at MemIndex, +2, +4 and +6 fill
            // the eight record bytes.
            for (int i = 0; i < 4; i++)
            {
                low = System.Convert.ToByte(((MemIndex + 2 * i) & 0xff));
                high = System.Convert.ToByte(((MemIndex + 2 * i) >> 8));
                if (IsHasCheckSum) rxCmd = base.GetMemoryData(low, high); else rxCmd = GetMemoryData(low, high);
                rxCmdtmp[2 * i] = rxCmd[0];
                rxCmdtmp[2 * i + 1] = rxCmd[1];
            }
            if ((rxCmdtmp[2] & 0x80) / 0x80 == 0)
            {
                return new BloodGlucose(rxCmdtmp);
            }
            else
            {
                return new BloodPressure(rxCmdtmp);
            }
        }

        public void ClearAllRecords()
        {
            this.ClearAllRecords(MeterUserNo.CurrentUser);
        }

        public override void ClearAllRecords(MeterUserNo userNo)
        {
            // TI models, and firmware outside 10 to 37, use the base class clear.
            if (IsTIModel())
            {
                base.ClearAllRecords(MeterUserNo.CurrentUser);
            }

            else
            {
                //not ti
                FirmwareInfo firmware = GetFirmwareInfo();
                if (firmware.FirmwareRev >= 10 && firmware.FirmwareRev < 38)
                {
                    if (IsHasCheckSum)
                    {
                        // Command 0x32 sets the oldest (0x98) and newest (0x96) index words to
                        // 0xFFFF and the count (0x94) to 0, which GetRecordAmountNotTI then reads
                        // back as 0, 0 and 0.
                        connection.SendAndReceive(new byte[] { 0x51, 0x32, 0x98, 0x00, 0xff, 0xff, 0xA3 }, 8, 1);
                        connection.SendAndReceive(new byte[] { 0x51, 0x32, 0x96, 0x00, 0xff, 0xff, 0xA3 }, 8, 1);
                        connection.SendAndReceive(new byte[] { 0x51, 0x32, 0x94, 0x00, 0x00, 0x00, 0xA3 }, 8, 1);

                    }
                    else
                    {
                        // Same three steps in the same order, in the command layout used without
                        // checksums.
                        connection.SendAndReceiveNoChecksum(new byte[] { 0x51, 0x98, 0x3E, 0x00, 0xff, 0xff, 0xA3 }, 7, 1);
                        connection.SendAndReceiveNoChecksum(new byte[] { 0x51, 0x96, 0x3C, 0x00, 0xff, 0xff, 0xA3 }, 7, 1);
                        connection.SendAndReceiveNoChecksum(new byte[] { 0x51, 0x94, 0x3A, 0x00, 0x00, 0x00, 0xA3 }, 7, 1);
                    }
                }
                else
                {
                    base.ClearAllRecords(MeterUserNo.CurrentUser);
                }
            }
        }

        public override FirmwareInfo GetFirmwareInfo()
        {
            // Probes the checksum form first, so IsHasCheckSum is current for the branch below.
            checkHasCheckSum();

            if (IsHasCheckSum)
            {
                return base.GetFirmwareInfo();
            }
            else
            {
                byte[] rxCmd = connection.SendAndReceiveNoChecksum(new byte[] { 0x51, 0x29, 0x00, 0x00, 0x00, 0x00, 0xA3 }, 7, 1);
                // The date is packed: day in the low 5 bits of byte 2, month from the top 3 bits
                // of byte 2 plus bit 0 of byte 3 as bit 3, year from the upper 7 bits of byte 3
                // plus 2000. Bytes 0x6F and 0x2B give day 15, month 11 and year offset 21.
                int Day = rxCmd[2] & 0x1f;
                int Month = (rxCmd[2] >> 5) + ((rxCmd[3] & 0x01) << 3);
                int Year = (rxCmd[3] >> 1) + 2000;
                int MaskRev = rxCmd[4];
                int FWRev = rxCmd[5];

                return new FirmwareInfo(string.Format("{0:D4}", Year), string.Format("{0:D2}", Month), string.Format("{0:D2}", Day), MaskRev, FWRev);
            }
        }

        public override System.DateTime GetDateTime()
        {
            checkHasCheckSum();
            byte[] rxCmd;
            // tx23 is sent in whichever checksum form the probe found.
            if (IsHasCheckSum) rxCmd = connection.SendAndReceive(MeterCmdUtil.tx23, 8, 1); else rxCmd = connection.SendAndReceiveNoChecksum(MeterCmdUtil.tx23, 7, 1);

            int Day = rxCmd[2] & 0x1f;
            int Month = (rxCmd[2] >> 5) + ((rxCmd[3] & 0x01) << 3);
            int Year = (rxCmd[3] >> 1) + 2000;
            // Same date packing as GetFirmwareInfo; the minute is the low 6 bits of byte 4 and the
            // hour the low 5 bits of byte 5.
            int Minute = rxCmd[4] & 0x3f;
            int Hour = rxCmd[5] & 0x1f;

            // Seconds are always 0; an out-of-range field, such as month 0, makes the DateTime
            // constructor throw ArgumentOutOfRangeException.
            DateTime SystemTime = new DateTime(Year, Month, Day, Hour, Minute, 0);

            log.Debug("Get System Clock Time : " + SystemTime.ToString("yyyy/MM/dd HH:mm:ss"));

            return SystemTime;
        }

        public override void SetDateTime(System.DateTime dateTime)
        {
            log.Debug("Set System Clock Time : " + dateTime.ToString("yyyy/MM/dd HH:mm:ss"));
            int Year = dateTime.Year;
            int Month = dateTime.Month;
            int Day = dateTime.Day;
            int Hour = dateTime.Hour;
            int Minute = dateTime.Minute;
            byte[] sndCmd = new byte[7] { 0x51, 0x33, 0, 0, 0, 0, 0xA3 };
            // Inverse of GetDateTime's packing: day 15, month 11, year offset 21 give byte 2 = (3
            // << 5) + 15 = 0x6F and byte 3 = (21 << 1) + 1 = 0x2B. Only years 2000 to 2127 fit the
            // 7-bit field, and seconds are dropped.
            sndCmd[2] = (byte)(((Month & 0x7) << 5) + Day);
            sndCmd[3] = (byte)(((Year - 2000) << 1) + (Month >> 3));
            sndCmd[4] = (byte)Minute;
            sndCmd[5] = (byte)Hour;

          
            // Command 0x33 is sent in whichever checksum form the probe finds.
            checkHasCheckSum();
            if (IsHasCheckSum) connection.SendAndReceive(sndCmd, 8, 1); else connection.SendAndReceiveNoChecksum(sndCmd, 7, 1);
        }
        #endregion
    }
}
