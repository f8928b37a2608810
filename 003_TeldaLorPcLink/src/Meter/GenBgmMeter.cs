/*
 * Meter driver built on SendAndReceive: reads record counts, records, meter identity, unit and
 * time flags, and warning and measuring ranges, and clears records, branching on the project
 * number cached in meterInfo. GetRecordAmount resets the SpecRangeList cache. GetRecord then reads
 * each blood parameter type's range from the meter once and classifies record values as Low,
 * Normal, High or Invalid, falling back to the Spec defaults when that read fails. Most read
 * helpers report failure as false or null rather than throwing.
 */
using System;
using TeldaLor.PcLink.Meter.Record;
using log4net;
using System.Collections.Generic;

namespace TeldaLor.PcLink.Meter {
    public class GenBgmMeter : AbstractMeter {
        #region private fields

        /// <summary>
        /// Cache of measuring ranges with one entry per BloodParameter2 type. GetRecord fills it
        /// lazily and GetRecordAmount replaces it with an empty list, so ranges are read from the
        /// meter again after each count.
        /// </summary>
        private List<SpecRangeStruct> SpecRangeList;

        /// <summary>
        /// Defaults for GetRecord's classification, used for a parameter type when its range could
        /// not be read from the meter; callers can change them through the Spec properties.
        /// </summary>
        private int _SpecGlucoseLow = 20;       //先设置为默认旧血压计的血糖HI/LO ，获取型号后，若明确支持特殊计算公式型号，则从血压计内读取
        private int _SpecGlucoseHigh = 600;     //先设置为默认旧血压计的血糖HI/LO ，获取型号后，若明确支持特殊计算公式型号，则从血压计内读取
        private int _SpecKetoneLow = 3;         //同上
        private int _SpecKetoneHigh = 240;      //同上
        private int _SpecCHOLLow = 100;         //同上
        private int _SpecCHOLHigh = 400;        //同上
        private int _SpecUALow = 30;           //同上
        private int _SpecUAHigh = 200;         //同上
        private int _SpecLACLow = 3;          //同上
        private int _SpecLACHigh = 198;        //同上
        private int _SpecHbLow = 68;
        private int _SpecHbHigh = 240;
        private int _SpecHCTLow = 0;
        private int _SpecHCTHigh = 99;

        /// <summary>
        /// Byte values sent by SwitchMode; used only around the range query for project 4261.
        /// </summary>
        private enum ModuleModeEnum : byte
        {
            BGM = 0xBA,
            MCU = 0xCD
        }
 
        #endregion

        #region constructor
        public GenBgmMeter(Connection.AbstractConnection connection)
            : base(connection)
        {
        }

        /// <summary>
        /// 创建一个新的<code>GenBgmMeter</code>对象
        /// </summary>
        /// <param name="connection">连接对象</param>
        /// <param name="txOneByteDelayInMs">发送一个字节的延时时间</param>
        /// <param name="txCommandDelayInMs">发送一个命令的延时时间</param>
        /// <param name="rxTimeoutInMS">接收血压计数据返回的超时时间</param>
        /// <param name="retryTimes">命令重试次数</param>
        public GenBgmMeter(Connection.AbstractConnection connection, 
                int txOneByteDelayInMs, int txCommandDelayInMs, int rxTimeoutInMS, int retryTimes)
            : base(connection, txOneByteDelayInMs, txCommandDelayInMs, rxTimeoutInMS, retryTimes) {
        }

        #endregion

        #region BgmMeter 成员实现

        public int SpecGlucoseLow
        {
            set { _SpecGlucoseLow = value; }
            get { return _SpecGlucoseLow; }
        }

        public int SpecGlucoseHigh
        {
            set { _SpecGlucoseHigh = value; }
            get { return _SpecGlucoseHigh; }
        }

        public int SpecKetoneLow
        {
            set { _SpecKetoneLow = value; }
            get { return _SpecKetoneLow; }
        }

        public int SpecKetoneHigh
        {
            set { _SpecKetoneHigh = value; }
            get { return _SpecKetoneHigh; }
        }

        public int SpecCHOLLow
        {
            set { _SpecCHOLLow = value; }
            get { return _SpecCHOLLow; }
        }

        public int SpecCHOLHigh
        {
            set { _SpecCHOLHigh = value; }
            get { return _SpecCHOLHigh; }
        }

        public int SpecUALow
        {
            set { _SpecUALow = value; }
            get { return _SpecUALow; }
        }

        public int SpecUAHigh
        {
            set { _SpecUAHigh = value; }
            get { return _SpecUAHigh; }
        }

        public int SpecLACLow
        {
            set { _SpecLACLow = value; }
            get { return _SpecLACLow; }
        }

        public int SpecLACHigh
        {
            set { _SpecLACHigh = value; }
            get { return _SpecLACHigh; }
        }

        public int SpecHbLow
        {
            set { _SpecHbLow = value; }
            get { return _SpecHbLow; }
        }

        public int SpecHbHigh
        {
            set { _SpecHbHigh = value; }
            get { return _SpecHbHigh; }
        }

        public int SpecHCTLow
        {
            set { _SpecHCTLow = value; }
            get { return _SpecHCTLow; }
        }

        public int SpecHCTHigh
        {
            set { _SpecHCTHigh = value; }
            get { return _SpecHCTHigh; }
        }
        /// <summary>
        /// 取得当前血压计记录的条数
        /// </summary>
        /// <returns>当前血压计记录的条数</returns>
        public override int GetRecordAmount(MeterUserNo userNo) {

            // Single-user meters ignore the requested user and query the current one.
            if (IsSingleUserMeter()) {
                userNo = MeterUserNo.CurrentUser;
                //是单用户血压计的读血压记录无用户区分
            }
            //先将之前读取的测量范围特殊表清除
            SpecRangeList = new List<SpecRangeStruct>();
            // Starting from an empty cache makes the GetRecord calls that follow query each
            // parameter's range afresh.
            SpecRangeList.Clear();      //读取记录时会去读取测量范围特殊表，若此表为null，则重新读；
            // Both counts in the reply are low byte first: bytes 2 and 3 of 0x10 and 0x01 give
            // 0x0110, that is 272.
            byte[] ret = connection.SendAndReceive(new byte[] { 0x51, 0x2B, (byte)userNo, 0x00, 0x00, 0x00, 0xA3 }, 8);
            int amount = ret[3] << 8;
            amount = amount + ret[2];

            //读取血压计存储的总记录条数 ,包括空记录
            int totalamount = 0;
            totalamount = ret[5] << 8;
            totalamount = totalamount + ret[4];

            // The project number decides how the raw count is adjusted, so meter info is fetched
            // when the cached number is "0000".
            if (meterInfo.ProjectNo == "0000")
                meterInfo = GetMeterInfo();

            switch (meterInfo.ProjectNo) {
                // For these projects 0xFFFF means zero. Any other raw value is increased by one
                // and capped at 448, so raw 300 gives 301, and raw 447 and raw 500 both give 448.
                case "4255":
                case "4240":
                    if (amount == 0xFFFF)
                        amount = 0;
                    else
                        amount = amount + 1;
                    if (amount > 448)
                        amount = 448;
                    break;
                // Queries meter info afresh instead of using the cache. The same
                // 0xFFFF-or-plus-one rule applies, without the cap, when the fresh project number
                // is "0000" or the cached sub-model is D in either case.
                case "4230":
                    byte[] info = connection.SendAndReceive(new byte[] { 0x51, 0x24, 0x00, 0x00, 0x00, 0x00, 0xA3 }, 8);
                    string projectno = string.Format("{0:X2}", (info[3])) + string.Format("{0:X2}", (info[2]));
                    if (projectno == "0000" || meterInfo.SubModel.ToUpper() == "D") {
                        if (amount == 0xFFFF)
                            amount = 0;
                        else
                            amount = amount + 1;
                    }
                    break;
                // Otherwise a positive count exceeding the total by two or more is reduced by one:
                // count 12 with total 10 gives 11, while count 11 with total 10 stays 11.
                default:
                    if (amount > 0 && (amount - totalamount) > 1)
                    {
                        amount = amount - 1;
                    }
                    break;
            }

            return amount;
        }

        /// <summary>
        /// 取得当前血压计记录
        /// </summary>
        /// <param name="recIndex">要取得第几笔记录（0算起）</param>
        /// <returns>当前血压计记录</returns>
        public override AbstractRecord GetRecord(int recIndex, MeterUserNo userNo) {
            int index = 0;        //标准Flash读记录的索引值
            int indxext = 0;
            //处理大于255的索引值，因为血糖机的0x51 0x25指（读指定序号血糖记录指令）该指令的索引范围参数只占一字节，所以我们会对大于255的索引进行处理，使发送的0x51 0x25中的索引范围在（0-255）
            //当传入的入参recIndex大于255的时候,低8位对255取余，存储到index,高8位直接存储到indxext;当传入的入参recIndex小于255的时候,即用index直接存放入参收值
            if (recIndex > 255) {
                // Index 300 becomes 44 and 1, and index 256 becomes 0 and 1. A negative index, or
                // one of 65536 or more, makes Convert.ToByte throw OverflowException while the
                // command is built.
                index = recIndex & 0xFF;
                indxext = recIndex >> 8;
            } else
                index = recIndex;

            byte[] ret = null;
            byte[] ret2 = null;
            byte[] package = null;

            BloodGlucose record = null;

            int SpecLow = 0;
            int SpecHigh = 0;
            bool bSpecOK = false;
            bool bExistSpecCalc = false;

            // The userNo argument is overwritten, so both record queries use the current user
            // whatever the caller passed.
            userNo = MeterUserNo.CurrentUser;
            // The record is assembled from two 8-byte replies, to 0x25 and then 0x26, taking bytes
            // 2 to 5 of each in order.
            ret = connection.SendAndReceive(new byte[] { 0x51, 0x25, System.Convert.ToByte(index), System.Convert.ToByte(indxext), 0x00, System.Convert.ToByte(userNo), 0xA3 }, 8); //Old Send Get Record Command
            ret2 = connection.SendAndReceive(new byte[] { 0x51, 0x26, System.Convert.ToByte(index), System.Convert.ToByte(indxext), 0x00, System.Convert.ToByte(userNo), 0xA3 }, 8);

            package = new byte[8];
            package[0] = ret[2];//result ret[2];
            package[1] = ret[3];//recorddate month ret[3];
            package[2] = ret[4];//recorddata day ret[4];
            package[3] = ret[5];//recorddata time ret[5];
            package[4] = ret2[2];//recorddata report has para low byte ret2[2];
            package[5] = ret2[3];//recorddata report has para high byte ret2[3];
            package[6] = ret2[4];//recorddata report has marked low byte ret2[4];
            package[7] = ret2[5];//recorddata report has marked high byte ret2[5];

            record = new BloodGlucose(package);

            //读取特殊的测量范围
            if (record != null) {
                if (SpecRangeList == null) SpecRangeList = new List<SpecRangeStruct>();

                // An entry for this parameter type holds both the range and whether reading it
                // succeeded.
                for (int i = 0; i < SpecRangeList.Count; i++) {
                    if (SpecRangeList[i].SpecType == record.BloodPara2) {
                        bExistSpecCalc = true;
                        bSpecOK = SpecRangeList[i].bReadSpecRangeOK;
                        if (bSpecOK) {
                            SpecLow = SpecRangeList[i].LowValue;
                            SpecHigh = SpecRangeList[i].HighValue;
                        }

                        break;
                    }
                }

                // The first record of each type since the cache was reset queries the meter. A
                // failed read is cached too, so it is not retried until GetRecordAmount resets the
                // list.
                if (!bExistSpecCalc) //若特殊计算在 StructList 中则不是第一次记录，其计算结果已经保存了；
                {
                    SpecRangeStruct newStruct = new SpecRangeStruct();
                    newStruct.SpecType = record.BloodPara2;
                    newStruct.bReadSpecRangeOK = readMeasureRange(record.BloodPara2, ref SpecLow, ref SpecHigh);
                    newStruct.LowValue = SpecLow;
                    newStruct.HighValue = SpecHigh;
                    SpecRangeList.Add(newStruct);
                    bSpecOK = newStruct.bReadSpecRangeOK;
                }

                // For a type not listed in this switch, SpecLow and SpecHigh stay 0, so a value of
                // 0 counts as Normal and anything above it as High.
                if (!bSpecOK)   //特殊测量释放失败，则用血压计中默认的 Warning Low/High
                {
                    switch (record.BloodPara2) {
                        case BloodParameter2.Glucose:
                            SpecLow = SpecGlucoseLow;
                            SpecHigh = SpecGlucoseHigh;
                            break;
                        case BloodParameter2.Ketone:
                            SpecLow = SpecKetoneLow;
                            SpecHigh = SpecKetoneHigh;
                            break;
                        case BloodParameter2.HCT:
                            SpecLow = SpecHCTLow;
                            SpecHigh = SpecHCTHigh;
                            break;
                        case BloodParameter2.CHOL:
                            SpecLow = SpecCHOLLow;
                            SpecHigh = SpecCHOLHigh;
                            break;
                        case BloodParameter2.HB:
                            SpecLow = SpecHbLow;
                            SpecHigh = SpecHbHigh;
                            break;
                        case BloodParameter2.Lactate:
                            SpecLow = SpecLACLow;
                            SpecHigh = SpecLACHigh;
                            break;
                        case BloodParameter2.UA:
                            SpecLow = SpecUALow;
                            SpecHigh = SpecUAHigh;
                            break;
                    }
                }

                // This check comes after the range lookup, so an empty record can still trigger a
                // range query.
                if (record.Value == 0xFFFF) {
                    record.MeasuredStatus = BloodMeasuredStatus.Invalid;
                    return record; //return a empty record

                }

                // Both limits count as Normal; with the glucose defaults 20 to 600, a value of 15
                // is Low, 600 is Normal and 650 is High.
                if (record.Value >= SpecLow && record.Value <= SpecHigh) {
                    record.MeasuredStatus = BloodMeasuredStatus.Normal;
                }
                else if (record.Value < SpecLow) {
                    record.MeasuredStatus = BloodMeasuredStatus.Low;
                }
                else if (record.Value > SpecHigh) {
                    record.MeasuredStatus = BloodMeasuredStatus.High;
                }
                else {
                    record.MeasuredStatus = BloodMeasuredStatus.Invalid;
                }
            }
            return record;
        }

        /// <summary>
        /// 取得血压计机种资讯
        /// </summary>
        /// <returns>血压计机种资讯</returns>
        public override MeterInfo GetMeterInfo() {
            string projectno = "";
            string version = null;
            int subModelIndex;
            byte[] rtn;

            try {
                // Same decoding as the connection's GetMeterInfo: project number from bytes 3 and
                // 2 in hex, version character from byte 4, and sub-model index from byte 5.
                byte[] ret = connection.SendAndReceive(new byte[] { 0x51, 0x24, 0x00, 0x00, 0x00, 0x00, 0xA3 }, 8);
                projectno = string.Format("{0:X2}", (ret[3])) + string.Format("{0:X2}", (ret[2]));

                // A "0000" reply switches to the 0x22 query with 0xC2, whose bytes 5 and 4 form a
                // decimal number padded to four digits. For example, 0x01 and 0x02 give 258,
                // written "0258"; the version becomes empty and the sub-model index 1.
                if (projectno == "0000") {
                    rtn = connection.SendAndReceive(new byte[] { 0x51, 0x22, 0xC2, 0x00, 0x00, 0x00, 0xA3 }, 8);
                    projectno = string.Format("{0:d4}", ((rtn[5]) * 256 + (rtn[4])));
                    version = string.Empty;
                    subModelIndex = 1;
                }
                else {
                    version = (char)(0x40 + (ret[4])) + "";
                    subModelIndex = ret[5];
                }

                // GetRecordAmount, ClearAllRecords and readMeasureRange later branch on this
                // cached value.
                meterInfo = new MeterInfo(projectno, version, subModelIndex);
                return meterInfo;
            }
            catch (Exception ex) {
                // An exception whose message contains "timeout", in any case, falls back to the
                // same 0x22 query. Any other exception is rethrown, and an exception from the
                // fallback query itself propagates.
                if (ex.Message.ToLower().Contains("timeout")) {
                    rtn = connection.SendAndReceive(new byte[] { 0x51, 0x22, 0xC2, 0x00, 0x00, 0x00, 0xA3 }, 8);
                    projectno = string.Format("{0:d4}", ((rtn[5]) * 256 + (rtn[4])));
                    version = string.Empty;
                    subModelIndex = 1;
                    meterInfo = new MeterInfo(projectno, version, subModelIndex);
                    return meterInfo;
                }
                else {
                    throw ex;
                }
            }
        }

        public override void ClearAllRecords(MeterUserNo userNo) {
            if (meterInfo == null)
                meterInfo = GetMeterInfo();
            switch (meterInfo.ProjectNo) {
                // Each listed project calls Unlock with the two bytes that GetMeterInfo formats as
                // its project number, low byte first, so "4255" passes 0x55 and 0x42. The 0x32
                // command is then sent with 0xFC and again with 0xFE. Any other project uses the
                // base class's clearing.
                case "4255"://Enspire 
                            //连发解锁命令 18s
                    Unlock(0x55, 0x42); //可连发
                                        //连发 清空最新序号记录命令 ，30s
                    connection.SendAndReceive(new byte[] { 0x51, 0x32, 0xFC, 0x00, 0xFF, 0xFF,0xA3 }, 8);
                    //连发 清空其他序号记录命令
                    connection.SendAndReceive(new byte[] { 0x51, 0x32, 0xFE, 0x00, 0xFF, 0xFF, 0xA3 }, 8);
                    //需要将记录及记录索引都清掉
                    break;
                
				//与P.Lus相同：
                //连发解锁命令 18s
                case "4232":
                    Unlock(0x32, 0x42); //可连发
                    //连发 清空最新序号记录命令 ，30s
                    connection.SendAndReceive(new byte[] { 0x51, 0x32, 0xFC, 0x00, 0xFF, 0xFF, 0xA3 }, 8);
                    //连发 清空其他序号记录命令
                    connection.SendAndReceive(new byte[] { 0x51, 0x32, 0xFE, 0x00, 0xFF, 0xFF, 0xA3 }, 8);
                    //需要将记录及记录索引都清掉
                    break;
                case "4230":
                    Unlock(0x30, 0x42); //可连发
                    //连发 清空最新序号记录命令 ，30s
                    connection.SendAndReceive(new byte[] { 0x51, 0x32, 0xFC, 0x00, 0xFF, 0xFF, 0xA3 }, 8);
                    //连发 清空其他序号记录命令
                    connection.SendAndReceive(new byte[] { 0x51, 0x32, 0xFE, 0x00, 0xFF, 0xFF, 0xA3 }, 8);
                    //需要将记录及记录索引都清掉
                    break;                               
                //与P.Lus相同：
                //连发解锁命令 18s
                case "4240":
                    Unlock(0x40, 0x42); //可连发
                    //连发 清空最新序号记录命令 ，30s
                    connection.SendAndReceive(new byte[] { 0x51, 0x32, 0xFC, 0x00, 0xFF, 0xFF, 0xA3 }, 8);
                    //连发 清空其他序号记录命令
                    connection.SendAndReceive(new byte[] { 0x51, 0x32, 0xFE, 0x00, 0xFF, 0xFF, 0xA3 }, 8);
                    //需要将记录及记录索引都清掉
                    break;
                default:
                    base.ClearAllRecords(userNo);
                    break;
            }
        }
 
        #endregion


        #region  read/set BG system parameters

        /// <summary>
        /// read  system parameters
        /// </summary>
        /// <returns></returns>
        internal byte[] readBGSystemFlag() {
            // Callers test the result for null, which covers both a reply of the wrong length and
            // any exception during the exchange.
            try {
                byte[] ret = connection.SendAndReceive(new byte[] { 0x51, 0x21, 0x00, 0x00, 0x00, 0x00, 0xA3 }, 8);
                if (ret != null && ret.Length == 8)
                    return ret;
                else
                    return null;
            }
            catch {
                return null;
            }
        }

        /// <summary>
        /// read system flag ， include unit/time expersion 
        /// </summary>
        public bool readBGSystemFlag(ref BGSystemFlag sysFlag) {
            bool ret = false;
            // send flag
            byte[] package = readBGSystemFlag();
            // Bit 0 of byte 2 gives the unit and bit 3 the time expression. When the read fails,
            // sysFlag is left as passed and false is returned.
            if (package != null) {
                sysFlag.BGUnit = (BGUnitEnum)(package[2] & 0x01);
                sysFlag.TimeExpression = (TimeExpEnum)((package[2] & 0x08) >> 3);

                ret = true;
            }
            return ret;
        }

        /// <summary>
        /// set system flag，include unit/time expression
        /// </summary>
        /// <param name="sysFlag"></param>
        /// <returns></returns>
        private bool setBGSystemFlag(BGSystemFlag sysFlag) {
            bool ret = false;
            // Read-modify-write: reading the current flags first means only bits 0 and 3 of byte 2
            // change, while bytes 3 to 5 are sent back unchanged.
            byte[] flag = readBGSystemFlag();
            byte[] cmdFlag = new byte[7];
            if (flag != null && flag.Length == 8) {
                cmdFlag[0] = 0x51;       //<-- byte 0 : 51 -->
                cmdFlag[1] = 0x31;       //<-- byte 1: CMD -->
                // Example: current byte 0x09 with unit 0 and time expression 0 gives 0x08 after
                // this step and 0x00 after the next.
                cmdFlag[2] = Convert.ToByte((flag[2] & 0xFE) + (int)sysFlag.BGUnit);            //<-- byte 2 -->
                cmdFlag[2] = Convert.ToByte((cmdFlag[2] & 0xF7) + (((int)sysFlag.TimeExpression) << 3));//<-- byte 2 -->
                cmdFlag[3] = flag[3];       //<-- byte 3 -->
                cmdFlag[4] = flag[4];       //<-- byte 4 -->
                cmdFlag[5] = flag[5];       //<-- byte 5 -->
                cmdFlag[6] = 0xA3;       //<-- byte 6 : A3 -->

                // The write sits outside any try, so its failure propagates; success is judged
                // only by reading the flags again and comparing both fields.
                connection.SendAndReceive(cmdFlag, 8);
                byte[] readSystem = readBGSystemFlag();
                if (readSystem != null) {
                    BGSystemFlag readFlag = new BGSystemFlag();
                    readFlag.BGUnit = (BGUnitEnum)(readSystem[2] & 0x01);
                    readFlag.TimeExpression = (TimeExpEnum)((readSystem[2] & 0x08) >> 3);
                    if (readFlag.BGUnit == sysFlag.BGUnit && readFlag.TimeExpression == sysFlag.TimeExpression) {
                        ret = true;
                    }
                }

            }
            return ret;
        }

        #endregion

        #region read/set Warning range

        /// <summary>
        /// set warning range for Gen bg meter
        /// </summary>
        /// <param name="bgType"></param>
        /// <param name="LowerValue"></param>
        /// <param name="UpperValue"></param>
        /// <returns></returns>
        public bool setWarningRange(BloodParameter1 bgType, int LowerValue, int UpperValue) {
            bool ret = false;
            int readLow = 0;
            int readHigh = 0;
            switch (bgType) {
                case BloodParameter1.Gen:
                case BloodParameter1.AC:
                case BloodParameter1.PC:
                    // Each limit travels as one byte, so only values 1 to 255 with the upper above
                    // the lower are sent: (70, 180) is written, while (0, 180) or (180, 70)
                    // returns false with nothing sent.
                    if (LowerValue > 0 && LowerValue <= 0xFF && UpperValue > 0 && UpperValue <= 0xFF && UpperValue > LowerValue) {
                        // An exception from this write is not caught here and reaches the caller.
                        byte[] cmdFlag = connection.SendAndReceive(new byte[] { 0x51, 0x3F, (byte)bgType, 0x00, (byte)LowerValue, (byte)UpperValue, 0xA3 }, 8);
                        if (cmdFlag != null && cmdFlag.Length == 8) {
                            // Success requires the meter to report back exactly the values
                            // written.
                            ret = readWarningRange(bgType, ref readLow, ref readHigh);
                            if (ret && readLow == LowerValue && readHigh == UpperValue)
                                ret = true;
                            else
                                ret = false;
                        }
                    }
                    break;
                default:
                    break;
            }
            return ret;
        }


        /// <summary>
        /// read warning range from bg meter
        /// </summary>
        /// <param name="LowerValue"></param>
        /// <param name="UpperValue"></param>
        /// <returns></returns>
        public bool readWarningRange(BloodParameter1 bgType, ref int LowerValue, ref int UpperValue) {
            bool ret = false;
            try {
                // Only Gen, AC and PC are queried, and the limits come from reply bytes 4 and 5.
                // Any other type, or any exception, returns false and leaves the ref arguments
                // unchanged.
                switch (bgType) {
                    case BloodParameter1.Gen:
                    case BloodParameter1.AC:
                    case BloodParameter1.PC:
                        byte[] cmdFlag = connection.SendAndReceive(new byte[] { 0x51, 0x2F, (byte)bgType, 0x00, 0x00, 0x00, 0xA3 }, 8);
                        if (cmdFlag != null && cmdFlag.Length == 8) {
                            LowerValue = cmdFlag[4];
                            UpperValue = cmdFlag[5];
                            ret = true;
                        }
                        break;
                    default:
                        break;
                }
                return ret;
            }
            catch {
                return ret;
            }
        }
        #endregion

        #region read/set blood paramater special range

        /// <summary>
        /// Returns false for types outside the switch, when the reply does not echo 0x51, 0x2F,
        /// 0xA2 and the type code, when both limits are zero, or on any exception. lowValue and
        /// HighValue are written only on success.
        /// </summary>
        public bool readMeasureRange(BloodParameter2 bloodType, ref int lowValue, ref int HighValue) {
            bool bRet = false;
            byte[] cmdFlag = new byte[7];
            byte[] cmd2 = new byte[7];
            byte cmdType = 0;
            byte ModeExpOn = 0x1;
            // Saved before the try so the catch block can restore it after a failure in the 4261
            // path.
            int savedRxTimeout = this.connection.RxTimeoutInMs;
            try {
                // Each type maps to a code placed in byte 3 of the main query and a second byte
                // placed in byte 3 of the companion query.
                switch (bloodType) {
                    case BloodParameter2.Glucose:
                        cmdType = 0;
                        ModeExpOn = 0x1;
                        break;
                    case BloodParameter2.Ketone:
                        cmdType = 1;
                        ModeExpOn = 0x0;//规格书中规定 ModeExpOn（模式/Offset值正负）0:负 1：正 Offset使用类型
                        break;
                    case BloodParameter2.UA:
                        cmdType = 2;
                        ModeExpOn = 0x0;
                        break;
                    case BloodParameter2.CHOL:
                        cmdType = 3;
                        ModeExpOn = 0x0;
                        break;
                    case BloodParameter2.HB:
                        cmdType = 4;
                        ModeExpOn = 0x1;
                        break;
                    case BloodParameter2.Lactate:
                        cmdType = 5;
                        ModeExpOn = 0x0;
                        break;
                    case BloodParameter2.HCT:
                        cmdType = 6;
                        ModeExpOn = 0x0;
                        break;
                    default:
                        return false;
                }
                cmdFlag[0] = 0x51;       //<-- byte 0 : 51 -->
                cmdFlag[1] = 0x2F;
                cmdFlag[2] = 0xA2;
                cmdFlag[3] = cmdType;
                cmdFlag[4] = 0x0;
                cmdFlag[5] = 0x0;
                cmdFlag[6] = 0xA3;

                cmd2[0] = 0x51;       //<-- byte 0 : 51 -->
                cmd2[1] = 0x2F;
                cmd2[2] = 0xA2;
                cmd2[3] = ModeExpOn;
                cmd2[4] = 0x0;
                cmd2[5] = 0x0;
                cmd2[6] = 0xA3;

                if (meterInfo == null)
                    meterInfo = GetMeterInfo();
                switch (meterInfo.ProjectNo) {
                    case "4261":
                        // Project 4261 runs this query in BGM mode with a 1200 ms receive timeout,
                        // and then switches back to MCU mode and restores the saved timeout. If
                        // switching into BGM mode fails, nothing is sent and false is returned.
                        if (SwitchMode(ModuleModeEnum.BGM)) {
                            this.connection.RxTimeoutInMs = 1200;
                            byte[] back = connection.SendAndReceive(cmdFlag, 8);
                            if (back != null && back.Length == 8 && back[0] == 0x51 && back[1] == 0x2F && back[2] == 0xA2 && back[3] == cmdFlag[3]) {
                                if (back[4] == 0x00 && back[5] == 0x00) {
                                    bRet = false;
                                }
                                else {
                                    lowValue = back[4];
                                    HighValue = back[5];
                                    bRet = true;
                                }
                            }
                            SwitchMode(ModuleModeEnum.MCU);
                            this.connection.RxTimeoutInMs = savedRxTimeout;
                        }
                        break;
                    default: {
                            // Other projects send both queries; a reply whose limits equal those
                            // in the companion query's reply is treated as having no range.
                            byte[] back = connection.SendAndReceive(cmdFlag, 8);
                            byte[] back2 = connection.SendAndReceive(cmd2, 8);
                            if (back != null && back.Length == 8 && back[0] == 0x51 && back[1] == 0x2F && back[2] == 0xA2 && back[3] == cmdFlag[3]) {
                                if ((back[4] == 0x00 && back[5] == 0x00) || (back[4] == back2[4] && back[5] == back2[5])) {
                                    bRet = false;
                                }
                                else {
                                    lowValue = back[4];
                                    HighValue = back[5];
                                    // Glucose and CHOL limits are scaled by ten, so reply bytes 7
                                    // and 60 give 70 and 600.
                                    if (bloodType == BloodParameter2.Glucose || bloodType == BloodParameter2.CHOL) {
                                        lowValue *= 10;
                                        HighValue *= 10;
                                    }
                                    bRet = true;
                                }
                            }
                            break;
                        }
                }
                return bRet;
            }
            catch {
                // Only the 4261 path changed the mode and timeout, so only that path is undone
                // here.
                if (meterInfo != null && meterInfo.ProjectNo == "4261") {
                    SwitchMode(ModuleModeEnum.MCU);
                    this.connection.RxTimeoutInMs = savedRxTimeout;
                }
                return false;
            }
        }

        /// <summary>
        /// 切换模式
        /// </summary>
        /// <param name="mType">模式参数</param>
        /// <returns>设置成功返回 true，设置失败返回 false</returns>
        private bool SwitchMode(ModuleModeEnum mType) {
            // Sends the 0xBE command with the mode byte. Success means an 8-byte reply echoing
            // that byte at position 2; any exception gives false.
            bool bFlag = false;
            byte[] back = null;
            byte[] cmd = new byte[7];
            cmd[0] = 0x51;       //<-- byte 0 : 51 -->
            cmd[1] = 0xBE;  //<-- byte 1: CMD -->
            cmd[2] = (byte)mType;  //<-- byte 2 -->
            cmd[3] = 0;  //<-- byte 3 -->
            cmd[4] = 0;  //<-- byte 4 -->
            cmd[5] = 0;  //<-- byte 5 -->
            cmd[6] = 0xA3;//<-- byte 6 : A3 -->
            try {
                back = connection.SendAndReceive(cmd, 8);
                if (back != null && back.Length == 8) {
                    if (back[2] == (byte)mType) {
                        bFlag = true;
                    }
                }
               return bFlag;
            }
            catch {
                return false;
            }
        }

        /// <summary>
        /// One SpecRangeList entry. Entries are added once per type and never changed in place, so
        /// copying this value type on read does not matter.
        /// </summary>
        public struct SpecRangeStruct
        {
            public BloodParameter2 SpecType;
            public bool bReadSpecRangeOK;
            public int LowValue;
            public int HighValue;
        }
        #endregion
    }
}
