/*
 * Adds nothing to Td4243 and only passes the connection and timing values through, so these models
 * read and classify records as Td4243 does.
 */
using System;
using TeldaLor.PcLink.Connection;

namespace TeldaLor.PcLink.Meter
{
    /// <summary>
    /// TD-4222 family (4222, 4209, 4207): the Td4243 protocol.
    /// </summary>
    public class Td4222 : Td4243
    {
        public Td4222(AbstractConnection connection, Int32 txOneByteDelayInMs,
            Int32 txCommandDelayInMs, Int32 rxTimeoutInMS, Int32 retryTimes)
            : base(connection, txOneByteDelayInMs, txCommandDelayInMs, rxTimeoutInMS, retryTimes)
        {
        }
    }
}
