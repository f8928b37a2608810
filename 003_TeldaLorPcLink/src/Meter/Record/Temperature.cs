/*
 * Decodes a thermometer reading from eight bytes in the layout AbstractMeter.ReadRecordBytes
 * produces, or builds one from values already known. The first four bytes hold the packed
 * timestamp and also the three bits that pick the measurement site. The last four hold the object
 * and ambient temperatures in tenths of a degree.
 */
using System;
using log4net;

namespace TeldaLor.PcLink.Meter.Record
{
    public class Temperature : AbstractRecord
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(Temperature));
        private Decimal objectTemperature;
        private Decimal ambientTemperature;
        private TemperatureType objectType;

        public Temperature(DateTime measureDateTime, Decimal objectTemperature, Decimal ambientTemperature, TemperatureType objectType)
        {
            this.measureDateTime = measureDateTime;
            this.objectTemperature = objectTemperature;
            this.ambientTemperature = ambientTemperature;
            this.objectType = objectType;
        }

        public Temperature(Byte[] rx25Andrx26DataBytes)
        {
            this.recordRawBytes = rx25Andrx26DataBytes;
            //----- 分析DataByte3
            Int32 day = rx25Andrx26DataBytes[0] & 0x1F;
            Int32 month = (rx25Andrx26DataBytes[0] >> 5) + ((rx25Andrx26DataBytes[1] & 0x01) << 3);
            Int32 year = (rx25Andrx26DataBytes[1] >> 1) + 2000;

            // The date uses the same packing as AbstractMeter.GetDateTime. Minute takes six bits
            // of byte 2 and hour five bits of byte 3, which leaves their top bits free for the
            // site code below.
            Int32 minuteOfHour = rx25Andrx26DataBytes[2] & 0x3F;
            Int32 hourOfDay = rx25Andrx26DataBytes[3] & 0x1F;

            // DateTime throws ArgumentOutOfRangeException if a decoded field is impossible, such
            // as an hour above 23.
            this.measureDateTime = new DateTime(year, month, day, hourOfDay, minuteOfHour, 0);

            //----- 分析DataByte4
            this.objectTemperature = (rx25Andrx26DataBytes[5]*256 + rx25Andrx26DataBytes[4]) / 10.0M;
            // Both temperatures are little-endian tenths: bytes 0x6E and 0x01 give 0x016E = 366,
            // which is 36.6.
            this.ambientTemperature = (rx25Andrx26DataBytes[7]*256 + rx25Andrx26DataBytes[6]) / 10.0M;


            // Site code = bit 5 of byte 3 times 4, plus bits 6 and 7 of byte 2, giving 0 to 7. For
            // example, bit 5 set and top bits 01 give 4 + 1 = 5, which is Room. Codes 6 and 7 fall
            // to the default and read as Ear, the same as 0.
            Int32 Bit1OfDataByte4 = (rx25Andrx26DataBytes[3] & 0x20) / 0x20;
            Int32 Bit2OfDataByte4 = (rx25Andrx26DataBytes[2] & 0xC0) / 0x40;
            switch (Bit1OfDataByte4 * 4 + Bit2OfDataByte4)
            {
                case 0:
                    this.objectType = TemperatureType.Ear;
                    break;

                case 1:
                    this.objectType = TemperatureType.Forehead;
                    break;

                case 2:
                    this.objectType = TemperatureType.Rectal;
                    break;

                case 3:
                    this.objectType = TemperatureType.Armpit;
                    break;

                case 4:
                    this.objectType = TemperatureType.ObjectSurface;
                    break;

                case 5:
                    this.objectType = TemperatureType.Room;
                    break;

                default:
                    this.objectType = TemperatureType.Ear;
                    break;
            }
        }

        public TemperatureType ObjectType
        {
            get { return this.objectType; }
        }

        public Decimal ObjectTemperature
        {
            get { return this.objectTemperature; }
        }

        public Decimal AmbientTemperature
        {
            get { return this.ambientTemperature; }
        }

        public override string ToString()
        {
            return "MeasureTime:" + this.MeasureDateTime + ",ObjectTemperature:" + this.objectTemperature + ",AmbientTemperature:" +
                this.AmbientTemperature + ",ObjectType:" + this.ObjectType + ",RawData:" + MeterCmdUtil.ConvertToHexString(this.recordRawBytes);
        }
    }
}
