/*
 * Base for decoded meter records. Subclass constructors fill the raw bytes and measurement time,
 * and ToString prints that time with the raw bytes in hex.
 */
using System;

namespace TeldaLor.PcLink.Meter.Record
{
    public abstract class AbstractRecord
    {
        protected Byte[] recordRawBytes;
        protected DateTime measureDateTime;

        public DateTime MeasureDateTime
        {
            get { return measureDateTime; }
        }

        public Byte[] RecordRawBytes
        {
            get { return recordRawBytes; }
        }

        public override string ToString()
        {
            return "MeasureTime:" + this.MeasureDateTime + ",RawData:" + MeterCmdUtil.ConvertToHexString(this.recordRawBytes);
        }
    }
}
