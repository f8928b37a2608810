using System;
using TeldaLor.PcLink.Connection;
using TeldaLor.PcLink.Meter.Record;

namespace TeldaLor.PcLink.Meter
{
    /// <summary>
    /// Blood pressure meter (and BP / glucose 2-in-1): records by 0x25/0x26 with checksum.
    /// Record byte 2 bit 7 set: BloodPressure; clear: BloodGlucose2in1 (as Td3213 tells them apart).
    /// </summary>
    public class GenBpmMeter : AbstractMeter
    {
        public GenBpmMeter(AbstractConnection connection)
            : base(connection)
        {
        }

        public GenBpmMeter(AbstractConnection connection, Int32 txOneByteDelayInMs,
            Int32 txCommandDelayInMs, Int32 rxTimeoutInMS, Int32 retryTimes)
            : base(connection, txOneByteDelayInMs, txCommandDelayInMs, rxTimeoutInMS, retryTimes)
        {
        }

        public override AbstractRecord GetRecord(Int32 recIndex, MeterUserNo userNo)
        {
            return ToRecord(ReadRecordBytes(recIndex, userNo));
        }

        protected virtual AbstractRecord ToRecord(Byte[] package)
        {
            if ((package[2] & 0x80) == 0)
                return new BloodGlucose2in1(package);
            return new BloodPressure(package);
        }
    }
}
