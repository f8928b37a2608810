/*
 * Tries every serial port the system lists, first at 19200 and then at 9600 baud, by opening an
 * RS232Connection with a 500 ms receive timeout and calling ConnectMeter. The first port and rate
 * that answer are written to the ref arguments and true is returned. On failure both ref arguments
 * keep their values. Each probe connection is disconnected in the finally block, including the one
 * that succeeded, so the caller must connect again with the values found.
 */
using System;
using System.IO.Ports;
using log4net;

namespace TeldaLor.PcLink.Connection
{
    public static class ConnectionParamUtil
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(ConnectionParamUtil));
        private static readonly BaudRateType[] probeBaudRates = { BaudRateType.BR19200, BaudRateType.BR9600 };

        /// <summary>
        /// Finds the serial port and baud rate where a meter answers the alive probe; false when none does.
        /// </summary>
        public static bool DetectStollmannBTParam(ref string portName, ref BaudRateType baudRate)
        {
            foreach (string port in SerialPort.GetPortNames())
            {
                foreach (BaudRateType rate in probeBaudRates)
                {
                    RS232Connection connection = null;
                    try
                    {
                        connection = new RS232Connection(port, rate);
                        connection.RxTimeoutInMs = 500;
                        if (connection.ConnectMeter())
                        {
                            portName = port;
                            baudRate = rate;
                            return true;
                        }
                    }
                    catch (Exception ex)
                    {
                        log.Debug(port + " " + rate + ": " + ex.Message);
                        // A failure to create the connection skips the remaining baud rates of
                        // that port and moves to the next port.
                        if (ex is Exceptions.CreateConnectionException)
                            break;
                    }
                    finally
                    {
                        if (connection != null)
                            connection.DisconnectMeter();
                    }
                }
            }
            return false;
        }
    }
}
