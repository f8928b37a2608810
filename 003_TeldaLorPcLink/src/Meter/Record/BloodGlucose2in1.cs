namespace TeldaLor.PcLink.Meter.Record
{
    /// <summary>
    /// Glucose reading of a blood pressure / glucose 2-in-1 meter; bytes as BloodGlucose.
    /// </summary>
    public class BloodGlucose2in1 : BloodGlucose
    {
        public BloodGlucose2in1(byte[] rx25Andrx26DataBytes) : base(rx25Andrx26DataBytes)
        {
        }

        public int Glucose
        {
            get { return this.Value; }
        }
    }
}
