/*
 * Gives each measurement kind a fixed numeric code; the codes aren't consecutive.
 */
namespace TeldaLor.PcLink.Meter.Record
{
    public enum MeasurementType
    {
        BG = 0x01,
        BP = 0x02,
        Ear = 0x3C,
        Forhead = 0x3D,
        SPO2 = 0x07,
        BW = 0x08
    }
}
