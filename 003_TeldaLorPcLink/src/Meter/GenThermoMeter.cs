/*
 * Reads thermometer records through the GetRecord of GenBpmMeter, overriding ToRecord so every
 * package becomes a Temperature without testing byte 2.
 */
using System;
using TeldaLor.PcLink.Connection;
using TeldaLor.PcLink.Meter.Record;

namespace TeldaLor.PcLink.Meter
{
    /// <summary>
    /// Thermometer: as GenBpmMeter, every record a Temperature.
    /// </summary>
    public class GenThermoMeter : GenBpmMeter
    {
        public GenThermoMeter(AbstractConnection connection)
            : base(connection)
        {
        }

        protected override AbstractRecord ToRecord(Byte[] package)
        {
            return new Temperature(package);
        }
    }
}
