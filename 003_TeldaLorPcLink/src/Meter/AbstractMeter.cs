/*
 * Drives a meter over an AbstractConnection using seven-byte command frames that start with 0x51,
 * carry a command code and four data bytes, and end with 0xA3. Most operations build one or more
 * frames, pass them to connection.SendAndReceive and decode data bytes 2 to 5 of the reply.
 * GetMeterInfo caches the identity reply in meterInfo, and IsSingleUserMeter, GetMeterType and
 * ClearAllRecords all reach it through that cache, so only the first of them queries the device.
 * Reading records is split across calls: GetAllRecord asks the virtual GetRecordAmount for a
 * count, then calls the subclass's GetRecord once per index, and GetRecord can use
 * ReadRecordBytes.
 */
using System;
using System.Collections.Generic;
using System.Text;
using TeldaLor.PcLink.Connection;
using TeldaLor.PcLink.Meter.Record;
using log4net;

namespace TeldaLor.PcLink.Meter
{
    public abstract class AbstractMeter
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(AbstractMeter));
        /// <summary>
        /// Identity from command 0x24. It is null until the first GetMeterInfo call and is reused
        /// after that.
        /// </summary>
        protected MeterInfo meterInfo;
        protected AbstractConnection connection;

        public AbstractMeter(AbstractConnection connection)
        {
            this.connection = connection;
        }

        /// <summary>
        /// Writes the timing and retry settings straight onto the passed connection object, so they
        /// stay in effect for anything else that shares that connection.
        /// </summary>
        public AbstractMeter(AbstractConnection connection, Int32 txOneByteDelayInMs,
            Int32 txCommandDelayInMs, Int32 rxTimeoutInMS, Int32 retryTimes) : this(connection)
        {
            this.connection.TxOneByteDelayInMs = txOneByteDelayInMs;
            this.connection.TxCommandDelayInMs = txCommandDelayInMs;
            this.connection.RxTimeoutInMs = rxTimeoutInMS;
            this.connection.RetryTimes = retryTimes;
        }

        /// <summary>
        /// return true if connection passed.
        /// </summary>
        /// <returns></returns>
        public Boolean Connect()
        {
            return connection.ConnectMeter();
        }

        public void Disconnect()
        {
            connection.DisconnectMeter();
        }

        public virtual MeterType GetMeterType()
        {
            String projectNumber = GetMeterInfo().ProjectNo;
            // Enum.Parse throws ArgumentException when no MeterType member is named "Td" followed
            // by the project number.
            return (MeterType)Enum.Parse(typeof(MeterType), "Td" + projectNumber);
        }

        public virtual MeterInfo GetMeterInfo()
        {
            if (this.meterInfo == null)
            {
                // Only the first call reaches the meter; later calls return the cached object
                // without a round trip.
                Byte[] rxBytes = connection.SendAndReceive(new Byte[] { 0x51, 0x24, 0x00, 0x00, 0x00, 0x00, 0xA3 }, 8);

                //----- 分析PRODUCT_MODEL , MAIN_VERSION_INT
                String projectNumber = String.Format("{0:X2}", rxBytes[3]) + String.Format("{0:X2}", rxBytes[2]);
                // The project number is reply byte 3 then byte 2, each printed as two hex digits,
                // so 0x01 and 0x02 give "0201". The sub model is the character 0x40 plus byte 4,
                // so 1 gives "A".
                String subModel = "" + (Char)(0x40 + rxBytes[4]);
                Int32 userNumber = rxBytes[5];
                this.meterInfo = new MeterInfo(projectNumber, subModel, userNumber);
                log.Debug(this.meterInfo);
            }
            return this.meterInfo;
        }

        public virtual FirmwareInfo GetFirmwareInfo()
        {
            // Command 0x29 packs the build date the same way GetDateTime does. Day is the low five
            // bits of byte 2. Month is the top three bits of byte 2, with bit 0 of byte 3 as its
            // fourth bit. Year is the remaining seven bits of byte 3 added to 2000.
            Byte[] rx29 = connection.SendAndReceive(new Byte[] { 0x51, 0x29, 0x00, 0x00, 0x00, 0x00, 0xA3 }, 8);

            //----- 分析DataByte3
            Int32 day = rx29[2] & 0x1F;
            Int32 month = (rx29[2] >> 5) + ((rx29[3] & 0x01) << 3);
            Int32 year = (rx29[3] >> 1) + 2000;

            Int32 maskRev = rx29[4];
            Int32 firmwareRev = rx29[5];
            // The date parts are only zero-padded, not checked, so a month value up to 15 passes
            // through as it was decoded.
            return new FirmwareInfo(String.Format("{0:D4}", year), String.Format("{0:D2}", month),
                String.Format("{0:D2}", day), maskRev, firmwareRev);
        }
        /// <summary>
        /// 0000 0000 - 0003 FFFF (EEPROM - User)
        /// </summary>
        public virtual Byte[] GetMemoryData(Byte lowByteAddress, Byte highByteAddress)
        {
            Byte[] txBytes, rxBytes;

            // Command 0x22 sends the 16-bit address low byte first. Only reply bytes 4 and 5 are
            // kept, in reply order.
            txBytes = new Byte[] { 0x51, 0x22, 0x00, 0x00, 0x00, 0x00, 0xA3 };
            txBytes[2] = lowByteAddress;
            txBytes[3] = highByteAddress;
            rxBytes = connection.SendAndReceive(txBytes, 8); 

            Byte[] returnBytes = new Byte[2];
            returnBytes[0] = rxBytes[4];
            returnBytes[1] = rxBytes[5];
            log.Debug("Memory(EEPROM) Data : " + MeterCmdUtil.ConvertToHexString(returnBytes));
            return returnBytes;
        }

        public virtual DateTime GetDateTime()
        {
            Byte[] rx23 = connection.SendAndReceive(MeterCmdUtil.tx23, 8);

            //----- 分析DataByte2,DataByte3
            Int32 day = rx23[2] & 0x1F;
            // Example: byte 2 = 0x9F with bit 0 of byte 3 set gives day 0x1F = 31, and month 0x9F
            // >> 5 = 4 plus 8 = 12.
            Int32 month = (rx23[2] >> 5) + ((rx23[3] & 0x01) << 3);
            Int32 year = (rx23[3] >> 1) + 2000;

            // Minute keeps six bits and hour keeps five. Seconds are not in the reply, so the
            // result always has zero seconds.
            Int32 minuteOfHour = rx23[4] & 0x3F;
            Int32 hourOfDay = rx23[5] & 0x1F;

            // DateTime throws ArgumentOutOfRangeException when a decoded field is impossible, such
            // as month 0 or minute 60.
            DateTime systemTime = new DateTime(year, month, day, hourOfDay, minuteOfHour, 0);
            log.Debug("Get System Clock Time : "+systemTime.ToString("yyyy/MM/dd HH:mm:ss"));
            return systemTime;
        }

        public virtual void SetDateTime(DateTime dateTime)
        {
            log.Debug("Set System Clock Time : " + dateTime.ToString("yyyy/MM/dd HH:mm:ss"));
            Int32 year = dateTime.Year;
            Int32 month = dateTime.Month;
            Int32 dayOfMonth = dateTime.Day;
            Int32 hourOfDay = dateTime.Hour;
            Int32 minuteOfHour = dateTime.Minute;

            Byte[] wTxCmd = new Byte[7];
            wTxCmd[0] = 0x51;
            wTxCmd[1] = 0x33;
            // Reverses the GetDateTime packing. Month bits 0 to 2 go into bits 5 to 7 above the
            // day, and month bit 3 goes into bit 0 of byte 3. The year offset fills bits 1 to 7,
            // so only years 2000 to 2127 survive the byte cast.
            wTxCmd[2] = (Byte)(((month & 0x07) << 5) + dayOfMonth);
            wTxCmd[3] = (Byte)(((year - 2000) << 1) + (month >> 3));
            // Seconds are dropped, so the meter clock is set to the minute.
            wTxCmd[4] = (Byte)minuteOfHour;
            wTxCmd[5] = (Byte)hourOfDay;
            wTxCmd[6] = 0xA3;

            // The reply is not inspected; only an exception from the exchange signals failure.
            connection.SendAndReceive(wTxCmd, 8);
        }

        /// <summary>
        /// 取出預設User的測量筆數。
        /// </summary>
        /// <returns>預設User的測量筆數</returns>
        public virtual Int32 GetRecordAmount(MeterUserNo userNo)
        {
            //區分多(5)User/單User Meter.
            if (IsSingleUserMeter())
            {
                // Single-user meters are always asked for the CurrentUser code, whatever was
                // passed in.
                userNo = MeterUserNo.CurrentUser;
            }

            Byte[] txBytes;
            Byte[] rxBytes;

            txBytes = new Byte[] { 0x51, 0x2B, 0x00, 0x00, 0x00, 0x00, 0xA3 };
            txBytes[2] = (Byte)userNo;
            rxBytes = connection.SendAndReceive(txBytes, 8);
            // The count is little-endian: bytes 0x2C and 0x01 give 0x012C = 300.
            Int32 storageNumber = rxBytes[3] << 8 | rxBytes[2];

            log.Debug("User(0:CurrentUser , 1:User1 , 2:User2 , 3:User3 , 4:User4) : " + (Int32)userNo);
            log.Debug("Storage Number : " + storageNumber);
            return storageNumber;
        }

        public virtual List<AbstractRecord> GetAllRecord(MeterUserNo userNo)
        {
            List<AbstractRecord> recordList = new List<AbstractRecord>();
            // The virtual call matters here. Td3018_527 overrides it to load the ring indices that
            // its GetRecord needs before the loop runs. A count of zero returns an empty list.
            Int32 numberOfStorageData = this.GetRecordAmount(userNo);
            for (Int32 recIndex = 0; recIndex < numberOfStorageData; recIndex++)
            {
                // Each index costs the round trips of one GetRecord call, so the total time grows
                // linearly with the count.
                recordList.Add(GetRecord(recIndex, userNo));
            }
            return recordList;
        }

        public virtual Int32 GetCurrentUserRecordAmount()
        {
            return GetRecordAmount(MeterUserNo.CurrentUser);
        }

        public virtual AbstractRecord GetCurrentUserRecord(Int32 recIndex)
        {
            return GetRecord(recIndex, MeterUserNo.CurrentUser);
        }

        public virtual List<AbstractRecord> GetCurrentUserAllRecord()
        {
            return GetAllRecord(MeterUserNo.CurrentUser);
        }

        public virtual Boolean PowerOff()
        {
            try
            {
                //none return
                connection.SendAndReceive(MeterCmdUtil.tx50, 8, 1);
                return true;
            }
            catch (Exception e)
            {
                log.Debug(e.Message);
                return false;
            }
        }

        public virtual void ClearAllRecords(MeterUserNo userNo)
        {
             // IsSingleUserMeter goes through GetMeterInfo. Single-user meters clear with the
             // fixed tx52 frame, or with the unlock-and-write sequence for project "4237".
             // Multi-user meters send command 0x52 with the user code in byte 2.
             if (IsSingleUserMeter())
             {
                 //For TD-4108, TD-4118, TD-4116, TD-4119, TD-4204, TD-4205, hang on first then goto command 52 to clear all.
                 if (meterInfo == null)
                     connection.SendAndReceive(MeterCmdUtil.tx52, 8);
                 else
                     if (meterInfo.ProjectNo == "4237" && meterInfo.SubModel.ToUpper() == "")
                     {
                         //TD-4237
                         //hang on first.  then goto command 52 to clear all.
                        Unlock(0x37, 0x42); //0x4233,7

                        // Unlock is sent first. These two writes then put 0xFFFF into addresses
                        // 0x00FC and 0x00FE.
                        WriteData(0xFC, 0x00, 0xFF, 0xFF);
                        WriteData(0xFE, 0x00, 0xFF, 0xFF);
                     }
                     else
                        connection.SendAndReceive(MeterCmdUtil.tx52, 8);
             }
             else
             {
                 Byte[] txBytes = new Byte[] { 0x51, 0x52, 0x00, 0x00, 0x00, 0x00, 0xA3 };
                 txBytes[2] = (Byte)userNo;
                 connection.SendAndReceive(txBytes, 8);
             }
        }

        public virtual String GetSerialNumber()
        {
            // The result is 16 lowercase hex digits: reply 0x28 bytes 5 down to 2, then reply 0x27
            // bytes 5 down to 2.
            Byte[] rx27 = connection.SendAndReceive(MeterCmdUtil.tx27, 8);
            Byte[] rx28 = connection.SendAndReceive(MeterCmdUtil.tx28, 8);

            StringBuilder serialNumber = new StringBuilder();
            serialNumber.Append(String.Format("{0:x2}", rx28[5]));
            serialNumber.Append(String.Format("{0:x2}", rx28[4]));
            serialNumber.Append(String.Format("{0:x2}", rx28[3]));
            serialNumber.Append(String.Format("{0:x2}", rx28[2]));
            serialNumber.Append(String.Format("{0:x2}", rx27[5]));
            serialNumber.Append(String.Format("{0:x2}", rx27[4]));
            serialNumber.Append(String.Format("{0:x2}", rx27[3]));
            serialNumber.Append(String.Format("{0:x2}", rx27[2]));
            log.Debug("Serial Number : " + serialNumber.ToString());
            return serialNumber.ToString();
        }

        public virtual void SetSerialNumber(String serialNo)
        {
            if (serialNo.Length != 16)
            {
                // Only the length is checked here. A pair that is not hex makes Byte.Parse throw
                // FormatException before anything is sent.
                throw new System.FormatException("SerialNo length must be 16");
            }
            Byte[] serialBytes = new Byte[8];
            // Pairs are stored in reverse order, so the first pair lands in serialBytes[7].
            Int32 serialByteIndex = 7;
            for (Int32 substringIndex = 0;
                substringIndex < 16;
                substringIndex = substringIndex + 2)
            {
                serialBytes[serialByteIndex] = Byte.Parse(serialNo.Substring(substringIndex, 2), System.Globalization.NumberStyles.HexNumber);
                serialByteIndex--;
            }

            Byte[] txBytes = new Byte[] { 0x51, 0x38, 0x00, 0x00, 0x00, 0x00, 0xA3 };
            // Command 0x38 receives the first four pairs and 0x37 the last four, each in reverse
            // pair order. This mirrors the byte order GetSerialNumber reads from replies 0x28 and
            // 0x27.
            txBytes[2] = serialBytes[4];
            txBytes[3] = serialBytes[5];
            txBytes[4] = serialBytes[6];
            txBytes[5] = serialBytes[7];
            connection.SendAndReceive(txBytes, 8);

            txBytes = new Byte[] { 0x51, 0x37, 0x00, 0x00, 0x00, 0x00, 0xA3 };
            txBytes[2] = serialBytes[0];
            txBytes[3] = serialBytes[1];
            txBytes[4] = serialBytes[2];
            txBytes[5] = serialBytes[3];
            connection.SendAndReceive(txBytes, 8);

        }

        public virtual Boolean WriteData(Byte lowByteAddress, Byte hiByteAddress, Byte lowByteData, Byte hiByteData)
        {
            // Command 0x32 writes one 16-bit word, with address and data each sent low byte first.
            // It returns true whenever SendAndReceive returns without throwing.
            Byte[] txBytes = new Byte[] { 0x51, 0x32, 0x00, 0x00, 0x00, 0x00, 0xA3 };
            txBytes[2] = lowByteAddress;
            txBytes[3] = hiByteAddress;
            txBytes[4] = lowByteData;
            txBytes[5] = hiByteData;
            connection.SendAndReceive(txBytes, 8);
            return true;
        }
        public virtual void Unlock(Byte lowByteData, Byte hiByteData)
        {
            // Command 0xBD with two data bytes. ClearAllRecords sends it before its WriteData
            // calls.
            Byte[] txBytes = new Byte[] { 0x51, 0xBD, 0x00, 0x00, 0x00, 0x00, 0xA3 };
            txBytes[2] = lowByteData;
            txBytes[3] = hiByteData;
            connection.SendAndReceive(txBytes, 8);
        }
        public abstract AbstractRecord GetRecord(Int32 recIndex, MeterUserNo userNo);

        /// <summary>
        /// 8 record bytes: data bytes of 0x25 then 0x26 (D0/D1 index, 0 = newest; D3 user).
        /// </summary>
        protected Byte[] ReadRecordBytes(Int32 recIndex, MeterUserNo userNo)
        {
            // Single-user meters are always read as user 0.
            Byte user = IsSingleUserMeter() ? (Byte)0 : (Byte)userNo;
            Byte[] rx25 = connection.SendAndReceive(new Byte[] { 0x51, 0x25, (Byte)(recIndex & 0xFF), (Byte)(recIndex >> 8), 0x00, user, 0xA3 }, 8);
            Byte[] rx26 = connection.SendAndReceive(new Byte[] { 0x51, 0x26, (Byte)(recIndex & 0xFF), (Byte)(recIndex >> 8), 0x00, user, 0xA3 }, 8);
            // Both commands carry the same parameters. The result puts the four data bytes of 0x25
            // before those of 0x26, the layout that Temperature's byte constructor decodes.
            return new Byte[] { rx25[2], rx25[3], rx25[4], rx25[5], rx26[2], rx26[3], rx26[4], rx26[5] };
        }

        protected Boolean IsSingleUserMeter()
        {
            // After the first call both checks read the cached meterInfo. A user count of 0 or 1
            // means single user; any other count means multi-user.
            if (GetMeterInfo().UserNumber == 0)
                //4、5、6、7、8、9、13 - 0/5、16 - 0/1/2/3/4/5、17/18/20/21/23 - 0、29 - Always Single user
                return true;
            else
                if (GetMeterInfo().UserNumber == 1)
                    //4237 - "" - User (測8筆time 0 err-8)、t007CPES43 - User
                    return true;

            return false;
        }
    }
}
