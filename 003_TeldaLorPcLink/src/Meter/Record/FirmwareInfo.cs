/*
 * Holds the firmware details that AbstractMeter.GetFirmwareInfo decodes from command 0x29. The
 * build date is kept as zero-padded strings (four-digit year, two-digit month and day), alongside
 * the mask and firmware revision bytes. Nothing is parsed or checked here; values are stored as
 * given and only exposed through getters.
 */
using System;

namespace TeldaLor.PcLink.Meter.Record
{
    public class FirmwareInfo
    {
        private Int32 firmwareRev;
        private Int32 maskRev;
        private String year;
        private String month;
        private String day;

        public FirmwareInfo(String year, String month, String day, Int32 maskRev, Int32 firmwareRev)
        {
            this.year = year;
            this.month = month;
            this.day = day;
            this.maskRev = maskRev;
            this.firmwareRev = firmwareRev;
        }

        public String Year
        {
            get { return this.year; }
        }

        public String Month
        {
            get { return this.month; }
        }

        public String Day
        {
            get { return this.day; }
        }

        public Int32 MaskRev
        {
            get { return this.maskRev; }
        }

        public Int32 FirmwareRev
        {
            get { return this.firmwareRev; }
        }
    }
}
