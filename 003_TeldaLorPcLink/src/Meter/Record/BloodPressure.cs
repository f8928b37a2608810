/*
 * Holds one blood pressure and heart rate reading, built either from given values or by unpacking
 * an 8-byte record. The byte constructor sets the measure time and raw bytes on the base record,
 * then fills the reading and its flags from fixed bit positions. The properties are read-only, so
 * a reading never changes after it is built. ToString joins every value with the raw bytes as hex
 * for debugging.
 */
using System;
using System.Linq;
using log4net;

namespace TeldaLor.PcLink.Meter.Record
{    
    /// <summary>
    /// Blood Pressure & HeartRate Data
    /// <para>BP Meter Type : TD-3132/3213/3250/3252/3258/3265/4206</para>
    /// </summary>
    public class BloodPressure : AbstractRecord
    {
        #region Field
        private static readonly ILog log = LogManager.GetLogger(typeof(BloodPressure));

        private int systolic;
        private int diastolic;
        private int meanPreasure;
        private int pulse;

        private bool isArrhythmia;
        private IHBStatusEnum ihbStatus;
        private bool isAvg;
        #endregion

        #region Constructor
        /// <summary>
        /// Stores the given values as they are; recordRawBytes is not set here.
        /// </summary>
        public BloodPressure(DateTime measureDateTime, int systolic, int diastolic, int meanPreasure, int pulse,
            bool isArrhythmia, IHBStatusEnum ihb, bool isAvg)
        {
            this.measureDateTime = measureDateTime;
            this.systolic = systolic;
            this.diastolic = diastolic;
            this.meanPreasure = meanPreasure;
            this.pulse = pulse;
            this.isArrhythmia = isArrhythmia;
            this.ihbStatus = ihb;
            this.isAvg = isAvg;
        }
        /// <summary>
        /// Convert to BloodPressure from byte[]
        /// </summary>
        /// <param name="rx25Andrx26DataBytes">byte array</param>
        public BloodPressure(byte[] rx25Andrx26DataBytes)
        {
            // The array must hold at least 8 bytes, since the reading uses indexes 0 to 7.
            this.recordRawBytes = rx25Andrx26DataBytes;
            // Day is the low five bits of byte 0.
            int day = rx25Andrx26DataBytes[0] & 0x1F;
            // Month joins byte 0's top three bits with byte 1's bit 0 as its fourth bit. Example:
            // byte 0 = 0x6F gives day 15 and 3 from the top bits; if byte 1's bit 0 is set, 8 is
            // added, so month is 11.
            int month = (rx25Andrx26DataBytes[0] >> 5) + ((rx25Andrx26DataBytes[1] & 0x01) << 3);
            // Year is byte 1's upper seven bits plus 2000, so it ranges from 2000 to 2127.
            int year = (rx25Andrx26DataBytes[1] >> 1) + 2000;
            // Bits 0 to 5 of byte 2 hold the minute; bit 6 is the arrhythmia flag.
            int minute = rx25Andrx26DataBytes[2] & 0x3F;
            // Bits 0 to 4 of byte 3 hold the hour; bits 5 and 6 hold the IHB status and bit 7
            // marks an average.
            int hour = rx25Andrx26DataBytes[3] & 0x1F;
            // A day, month, hour or minute out of range makes DateTime throw, so a bad record
            // fails here and no reading is built.
            this.measureDateTime = new DateTime(year, month, day, hour, minute, 0);

            // Byte 5 holds the mean pressure and byte 6 the diastolic, not the other way round.
            this.systolic = rx25Andrx26DataBytes[4];
            this.diastolic = rx25Andrx26DataBytes[6];
            this.meanPreasure = rx25Andrx26DataBytes[5];
            this.pulse = rx25Andrx26DataBytes[7];
            // Unless this bit is set, isArrhythmia keeps its default of false.
            if (((rx25Andrx26DataBytes[2] & 0x40) / 64) == 1)
            {
                isArrhythmia = true;
            }
            // Masking with 0x60 and dividing by 32 gives 0 to 3. Example: byte 3 = 0xC5 gives hour
            // 5 and 0x40 / 32 = 2, so VariedHeartRate.
            switch ((rx25Andrx26DataBytes[3] & 0x60) / 32)
            {
                case 0:
                    ihbStatus = IHBStatusEnum.Normal;
                    break;
                case 1:
                    ihbStatus = IHBStatusEnum.TachycardiaOrBradycardia;
                    break;
                case 2:
                    ihbStatus = IHBStatusEnum.VariedHeartRate;
                    break;
                case 3:
                    ihbStatus = IHBStatusEnum.AtrailFibrillation;
                    break;
                // This branch is never reached because the value is always 0 to 3.
                default:
                    break;
            }
            // In the 0xC5 example bit 7 is set, so the reading is marked as an average.
            if (((rx25Andrx26DataBytes[3] & 0x80) / 128) == 1)
            {
                isAvg = true;
            }   
        }
        #endregion

        #region Properties
        /// <summary>
        /// Systolic (high pressure)
        /// </summary>
        public int Systolic
        {
            get { return this.systolic; }
        }
        /// <summary>
        /// Diastolic (low pressure)
        /// </summary>
        public int Diastolic
        {
            get { return this.diastolic; }
        }
        /// <summary>
        /// Pulse
        /// </summary>
        public int Pulse
        {
            get { return this.pulse; }
        }
        /// <summary>
        /// MAP
        /// </summary>
        public int MeanPreasure
        {
            get { return this.meanPreasure; }
        }
        /// <summary>
        /// Arrhythmia status
        /// </summary>
        public bool IsArrhythmia
        {
            get { return this.isArrhythmia; }
        }
        /// <summary>
        /// avg
        /// </summary>
        public bool IsAvg
        {
            get { return this.isAvg; }
        }
         /// <summary>
        /// Arrhythmia status
        /// </summary>
        public IHBStatusEnum IHBStatus
        {
            get { return this.ihbStatus; }
        }
        #endregion

        #region Method
        /// <summary>
        /// Override toString() for Debug
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // The hex conversion is given recordRawBytes, which only the byte constructor sets.
            return "MeasureTime:"+this.MeasureDateTime+",Systolic:"+this.Systolic+",Diastolic:"+this.Diastolic
                + ",MAP:" + this.MeanPreasure + ",Pulse:" + this.Pulse+",Arrhy:"+this.IsArrhythmia
                +",Avg:"+this.IsAvg + ",IHB:" + this.ihbStatus
                + ",RawData:" + MeterCmdUtil.ConvertToHexString(this.recordRawBytes);
        }
        #endregion
    }
}
