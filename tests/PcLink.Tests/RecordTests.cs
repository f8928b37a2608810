/*
 * Decodes 8-byte meter records and a 26-byte scale record, all dated 25 December 2024 at 08:30.
 * Flag bits are OR'd into the minute and hour bytes.
 */
using System;
using TeldaLor.PcLink.Meter.Record;
using Xunit;

namespace PcLink.Tests
{
    public class RecordTests
    {
        // 2024-12-25 08:30 packed as the meter does: b0=(month&7)<<5|day, b1=(year-2000)<<1|month>>3
        static readonly byte[] When = { (12 & 7) << 5 | 25, 24 << 1 | 1, 30, 8 };
        static byte[] Rec(byte b2Flags, byte b3Flags, params byte[] tail)
        {
            // Flags share the minute and hour bytes, so b2Flags 0xC0 leaves the minute at 30.
            return new byte[] { When[0], When[1], (byte)(When[2] | b2Flags), (byte)(When[3] | b3Flags), tail[0], tail[1], tail[2], tail[3] };
        }

        [Fact]
        public void DecodesRecords()
        {
            var at = new DateTime(2024, 12, 25, 8, 30, 0);
            var bp = new BloodPressure(Rec(0xC0, 0x00, 135, 100, 85, 72));
            // Tail bytes 135, 100, 85 and 72 decode as systolic 135, diastolic 85 and pulse 72;
            // 100 is not read into these, and the 0xC0 flags give arrhythmia.
            Assert.Equal(new object[] { at, 135, 85, 72, true }, new object[] { bp.MeasureDateTime, bp.Systolic, bp.Diastolic, bp.Pulse, bp.IsArrhythmia });
            var t = new Temperature(Rec(0x40, 0x00, 0x75, 0x01, 0xE1, 0x00));
            // 0x0175 is 373, so 37.3; 0x00E1 is 225, so 22.5; flag 0x40 gives Forehead.
            Assert.Equal(new object[] { at, 37.3m, 22.5m, TemperatureType.Forehead }, new object[] { t.MeasureDateTime, t.ObjectTemperature, t.AmbientTemperature, t.ObjectType });
            var bg = new BloodGlucose(Rec(0, 0, 0x2C, 0x01, 7, 2));
            // 0x2C, 0x01 give 0x012C, which is 300; tail bytes 7 and 2 decode as Ketone and PC.
            Assert.Equal(new object[] { at, 300, BloodParameter2.Ketone, BloodParameter1.PC }, new object[] { bg.MeasureDateTime, bg.Value, bg.BloodPara2, bg.BloodPara1 });
            var empty = new BloodGlucose(new byte[] { 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF, 0xFF });
            // An all-0xFF record keeps the raw value 0xFFFF and is marked Invalid.
            Assert.Equal(0xFFFF, empty.Value);
            Assert.Equal(BloodMeasuredStatus.Invalid, empty.MeasuredStatus);
            // The scale record's date sits at bytes 4 to 9 as year, month, day, minute, then hour.
            var scale = new byte[26]; scale[4] = 24; scale[5] = 12; scale[6] = 25; scale[7] = 8; scale[8] = 30; scale[9] = 8;
            var ws = new WeightScale(scale);
            Assert.Equal(new object[] { at, 7, BW255XSeriealsUserNo.P7 }, new object[] { ws.MeasureDateTime, ws.Code, ws.Code_255XSeries });
        }
    }
}
