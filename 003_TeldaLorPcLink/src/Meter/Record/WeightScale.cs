/*
 * Decodes a body scale measurement from a raw reply read at fixed offsets from byte 4 onward, or
 * builds one from values already known. Unlike Temperature, multi-byte values come high byte
 * first, and the timestamp uses one plain byte per field instead of packed bits. The user code is
 * kept two ways: Code counts from zero, while Code_255XSeries keeps the meter's one-based number
 * as an enum.
 */
using System;
using log4net;

namespace TeldaLor.PcLink.Meter.Record
{
    public class WeightScale : AbstractRecord
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(WeightScale));
        private Int32 code;
        private BW255XSeriealsUserNo code_255X;
        private WeightScaleGenderType gender = WeightScaleGenderType.NotDefined;

        private Int32 height;
        private Decimal weight;

        private Int32 age;
        private Decimal bmi;

        private Int32 bmr;
        private Decimal bf;

        public WeightScale(DateTime measureDateTime, Int32 code, WeightScaleGenderType gender,
            Int32 height, Decimal weight, Int32 age, Decimal bmi, Int32 bmr, Decimal bf)
        {
            this.measureDateTime = measureDateTime;
            this.code = code; 
            // Turns the zero-based code back into the one-based number, matching what the byte
            // constructor stores.
            this.code_255X = (BW255XSeriealsUserNo)(code + 1);
            this.gender = gender;
            this.height = height;
            this.weight = weight;
            this.age = age;
            this.bmi = bmi;
            this.bmr = bmr;
            this.bf = bf;
        }

        public WeightScale(Byte[] rx71Cmd)
        {
            this.recordRawBytes = rx71Cmd;
            //----- 分析DataByte3
            Int32 year = 2000 + rx71Cmd[4];
            Int32 month = rx71Cmd[5];
            Int32 day = rx71Cmd[6];
            Int32 hourOfDay = rx71Cmd[7];
            Int32 minuteOfHour = rx71Cmd[8];
            // Year is byte 4 added to 2000. DateTime throws ArgumentOutOfRangeException if a byte
            // is out of range, such as month 0.
            this.measureDateTime = new DateTime(year, month, day, hourOfDay, minuteOfHour, 0);

            //----- 分析DataByte4
            this.code = rx71Cmd[9]-1; //user no inital zero.
            this.code_255X = (BW255XSeriealsUserNo)rx71Cmd[9];
            // Byte 10 gives the gender: 0 is female, 1 is male, and any other value is NotDefined.
            switch (rx71Cmd[10])
            {
                case 0:
                    this.gender = WeightScaleGenderType.Female;
                    break;
                case 1:
                    this.gender = WeightScaleGenderType.Male;
                    break;
                default:
                    this.gender = WeightScaleGenderType.NotDefined;
                    break;
            }

            // Height and age are single bytes, so each ranges from 0 to 255.
            this.height = rx71Cmd[11];
            this.age = rx71Cmd[14];
            // Weight is big-endian tenths: bytes 0x02 and 0xBC give 0x02BC = 700, which is 70.0.
            // BMI and body fat scale the same way, while BMR at bytes 22 and 23 is a whole number.
            this.weight = (rx71Cmd[16] * 256 + rx71Cmd[17]) / 10.0M;
            this.bmi = (rx71Cmd[20] * 256 + rx71Cmd[21]) / 10.0M;
            this.bmr = rx71Cmd[22] * 256 + rx71Cmd[23];
            this.bf = (rx71Cmd[24] * 256 + rx71Cmd[25]) / 10.0M;
        }

        public Int32 Code
        {
            get { return this.code; }
        }

        public BW255XSeriealsUserNo Code_255XSeries
        {
            get { return this.code_255X; }
        }

        public WeightScaleGenderType Gender
        {
            get { return this.gender; }
        }

        public Int32 Height
        {
            get { return this.height; }
        }

        public Decimal Weight
        {
            get { return this.weight; }
        }

        public Int32 Age
        {
            get { return this.age; }
        }

        //Body Mass Index
        public Decimal BMI
        {
            get { return this.bmi; }
        }
        //Basal Metabolic Rate
        public Int32 BMR
        {
            get { return this.bmr; }
        }
        //Body Fat
        public Decimal BF
        {
            get { return this.bf; }
        }

        public override string ToString()
        {
            // Prints the one-based enum code, not the zero-based Code.
            return "MeasureTime:" + this.MeasureDateTime + ",Code:" + this.code_255X + ",Gender:" +
                this.Gender + ",Height:" + this.Height + ",Weight:" + this.Weight + ",Age:" + this.Age + ",BMI:" + this.BMI+ ",BMR:" + this.BMR + ",BF:" + this.BF + ",RawData:" + MeterCmdUtil.ConvertToHexString(this.recordRawBytes);
        }
    }
}
