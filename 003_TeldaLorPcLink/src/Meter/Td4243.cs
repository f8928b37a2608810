using System;
using TeldaLor.PcLink.Connection;
using TeldaLor.PcLink.Meter.Record;

namespace TeldaLor.PcLink.Meter
{
    /// <summary>
    /// Glucose meter without measuring-range commands: count by 0x2B, records by 0x25/0x26
    /// (checksum), each a BloodGlucose; status from the default glucose range.
    /// </summary>
    public class Td4243 : AbstractMeter
    {
        private const Int32 GlucoseLow = 20;
        private const Int32 GlucoseHigh = 600;

        public Td4243(AbstractConnection connection, Int32 txOneByteDelayInMs,
            Int32 txCommandDelayInMs, Int32 rxTimeoutInMS, Int32 retryTimes)
            : base(connection, txOneByteDelayInMs, txCommandDelayInMs, rxTimeoutInMS, retryTimes)
        {
        }

        public override AbstractRecord GetRecord(Int32 recIndex, MeterUserNo userNo)
        {
            BloodGlucose record = new BloodGlucose(ReadRecordBytes(recIndex, userNo));
            if (record.Value != 0xFFFF && record.BloodPara2 == BloodParameter2.Glucose)
                record.MeasuredStatus = record.Value < GlucoseLow ? BloodMeasuredStatus.Low
                    : record.Value > GlucoseHigh ? BloodMeasuredStatus.High : BloodMeasuredStatus.Normal;
            return record;
        }
    }
}
