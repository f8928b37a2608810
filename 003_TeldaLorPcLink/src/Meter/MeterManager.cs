/*
 * Connects to a meter, reads its project number and picks a driver for it. Exact project numbers
 * are matched first and get model drivers built with the connection's timing settings. Any other
 * number falls back by its first digit to a general driver built from the connection alone. A
 * meter that does not connect, or a number starting with another digit, ends in
 * ConnectToMeterException.
 */
using System;
using TeldaLor.PcLink.Connection;
using TeldaLor.PcLink.Exceptions;
using TeldaLor.PcLink.Meter.Record;

namespace TeldaLor.PcLink.Meter
{
    public static class MeterManager
    {
        /// <summary>
        /// Connects, reads the model (0x24) and returns its driver: 1xxx thermometers, 3xxx blood
        /// pressure (and 2-in-1) meters, 4xxx glucose meters; throws when no meter or no driver fits.
        /// </summary>
        public static AbstractMeter GetConnectedMeter(AbstractConnection connection)
        {
            if (!connection.ConnectMeter())
                throw new ConnectToMeterException("no meter answers");
            string projectNo = connection.GetMeterInfo().ProjectNo;
            int tx = connection.TxOneByteDelayInMs, cmd = connection.TxCommandDelayInMs;
            int rx = connection.RxTimeoutInMs, retry = connection.RetryTimes;
            switch (projectNo)
            {
                case "4243":
                case "4223":
                    return new Td4243(connection, tx, cmd, rx, retry);
                case "4222":
                case "4209":
                case "4207":
                    return new Td4222(connection, tx, cmd, rx, retry);
                case "4227":
                    return new Td4227(connection, tx, cmd, rx, retry);
                case "3213":
                case "3215":
                    return new Td3213(connection, tx, cmd, rx, retry);
            }
            // Only reached when no exact case matched: "4201" gets GenBgmMeter here, while "4227"
            // never reaches this switch.
            switch (projectNo[0])
            {
                case '1':
                    return new GenThermoMeter(connection);
                case '3':
                    return new GenBpmMeter(connection);
                case '4':
                    return new GenBgmMeter(connection);
            }
            throw new ConnectToMeterException("no driver for meter " + projectNo);
        }
    }
}
