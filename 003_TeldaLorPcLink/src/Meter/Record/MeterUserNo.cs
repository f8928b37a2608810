/*
 * Holds the record layer's shared constants: user slots, temperature sites, glucose units,
 * measurement status, blood test parameters, IHB status, scale users, time format and gender. They
 * are plain values with no logic.
 */
namespace TeldaLor.PcLink.Meter.Record
{
    public enum MeterUserNo
    {
        CurrentUser = 0,
        User1 = 1,
        User2 = 2,
        User3 = 3,
        User4 = 4
    }
    public enum TemperatureType
    {
        Ear = 0,
        Forehead = 1,
        Rectal = 2,
        Armpit = 3,
        ObjectSurface = 4,
        Room = 5
    }
    public enum BGUnitEnum
    {
        mgDL = 0,
        mmolL = 1,
    }
    public enum BloodMeasuredStatus
    {
        Normal = 0,
        /// <summary>
        /// Invalid is the only negative value, so it comes before Normal when statuses are ordered
        /// by value.
        /// </summary>
        Invalid = -1,
        Low = 1,
        High = 2,
        UnDefine = 3,
    }
    public enum BloodParameter1 : byte
    {
        Gen = 0,
        AC = 1,
        PC = 2,
        QC = 3,
        Exercise = 4,
        BedTime = 5
    }
    /// <summary>
    /// These values have gaps, so they can't be used as array indexes.
    /// </summary>
    public enum BloodParameter2
    {
        Glucose = 0,
        HCT = 6,
        Ketone = 7,
        UA = 8,
        CHOL = 9,
        HB = 11,
        Lactate = 12,
    }

    /// <summary>
    /// The values 0 to 3 match the two-bit IHB field that BloodPressure decodes.
    /// </summary>
    public enum IHBStatusEnum
    {
        Normal = 0,
        TachycardiaOrBradycardia = 1,  
        VariedHeartRate = 2,         
        AtrailFibrillation = 3,         
    }

    public enum BW255XSeriealsUserNo
    {
        /// <summary>
        /// Each code is the user index plus one; P0 is 1.
        /// </summary>
        P0 = 1,
        P1 = 2,
        P2 = 3,
        P3 = 4,
        P4 = 5,
        P5 = 6,
        P6 = 7,
        P7 = 8,
        P8 = 9,
        P9 = 10

    }
    public enum TimeExpEnum
    {
        Exp24 = 0,
        Exp12 = 1
    }
    public enum WeightScaleGenderType
    {
        Female = 0x00,
        Male = 0x01,
        NotDefined = 0x02
    }
}
