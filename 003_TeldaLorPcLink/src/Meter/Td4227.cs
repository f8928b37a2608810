using System;
using TeldaLor.PcLink.Connection;

namespace TeldaLor.PcLink.Meter
{
    /// <summary>
    /// TD-4227: identifies itself by 0x24 and speaks the GenBgmMeter protocol.
    /// </summary>
    public class Td4227 : GenBgmMeter
    {
        public Td4227(AbstractConnection connection, Int32 txOneByteDelayInMs,
            Int32 txCommandDelayInMs, Int32 rxTimeoutInMS, Int32 retryTimes)
            : base(connection, txOneByteDelayInMs, txCommandDelayInMs, rxTimeoutInMS, retryTimes)
        {
        }
    }
}
