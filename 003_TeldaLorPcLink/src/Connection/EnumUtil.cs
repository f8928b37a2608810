/*
 * Holds the connection layer's shared constants: baud rates in two forms, module setting codes and
 * values, connection and status kinds, and timeout values. It also holds a small MAC and name pair
 * and the callback type used to report connectivity changes. None of these types has any logic of
 * its own.
 */
namespace TeldaLor.PcLink.Connection
{
    // Baudrate
    public enum BaudRateType
    {
        NotDefined = 0,
        BR9600 = 9600,
        BR19200 = 19200,
        BR38400 = 38400,
        BR57600 = 57600,
        BR115200 = 115200,
        /// <summary>
        /// These aliases reuse the values above, so turning a value back into a name may give
        /// either spelling.
        /// </summary>
        BaudNone = NotDefined,
        BaudRate9600 = BR9600,
        BaudRate19200 = BR19200,
        BaudRate38400 = BR38400,
        BaudRate57600 = BR57600,
        BaudRate115200 = BR115200,
    }
    public enum TFLAG
    {
        FALSE = 0,
        TRUE = 1
    }
    public enum CipherLabBaudRateType
    {
        BR2400 = 2400,
        BR4800 = 4800,
        BR9600 = 9600,
        BR19200 = 19200,
        BR38400 = 38400,
        BR57600 = 57600,
        BR115200 = 115200,

    }

    /// <summary>
    /// Unlike the enums above, these are byte codes rather than rates, counting up from 0x00 as the
    /// rate drops.
    /// </summary>
    public enum BaudRateEnum : byte
    {
        BR921600 = 0x00,
        BR460800 = 0x01,
        BR230400 = 0x02,
        BR115200 = 0x03,
        BR57600 = 0x04,
        BR38400 = 0x05,
        BR28800 = 0x06,
        BR19200 = 0x07,
        BR14400 = 0x08,
        BR9600 = 0x09,
        BR4800 = 0x0A,
        BR2400 = 0x0B
    }

    // module setting
    public enum ModuleSettingEnum : byte
    {
        BTDeviceName = 0x00,
        APPBundleSeedID = 0x01,
        APPBundleID = 0x02,
        APPProtocol = 0x03,
        LinkBackVisibility = 0x04,
        BaudRate = 0x05,
        Linkback_Times = 0x06,
        Link_Back_Loop_Setting = 0x07,
        Lose_Link_Linkback_Times = 0x08
    }
    public enum Linkback_Times_Enum : byte
    {
        Default = 0x0C,
        Disable = 0x00,
    }
    public enum Link_Back_Loop_Setting_Enum : byte
    {
        Enable = 0xFF,
        Disable = 0x00,
    }

    public enum Lose_Link_Linkback_Times_Enum : byte
    {
        Default = 0xFF,
        Disable = 0x00
    }

    public struct MacInfo
    {
        public string macAds;
        public string deviceName;
    }

    public enum BluetoothType
    {
        Type2,
        Type3
    }

    public enum HIDConnectionType
    {
        /// <summary>
        /// BTDongle has no explicit value, so it takes 2.
        /// </summary>
        UART = 1,
        BTDongle
    }

    public enum ISSCStatusEnum
    {
        Non,
        CommandSuccess,
        CommandFail,
        ConnectSuccess,
        ConnectFail,
        ConnectTimeout,
        DisconnectByUser,
        DisconnectByTimeout,
        CreatingNewLink,
        DiscoveryNewDevice,
        ATCmdSuccess,
        ATCmdFail,
        DiscoverySuccess,
        DiscoveryFail
    }


    public enum ISSCTimeoutEnum
    {
        /// <summary>
        /// LinkConfigTimeOut, LinkTerminateTimeOut and ATCMDWriteTimeOut share one value, so a
        /// value maps back to more than one name.
        /// </summary>
        LinkConfigTimeOut = 10000,
        LinkSetupTimeOut = 20000,
        LinkTerminateTimeOut = 10000,
        DiscoveryTimeOut = 45000,
        ATCMDTimeOut = 1000,
        ATCMDWriteTimeOut = 10000,
        ATByPassTimeOut = 3000
    }

    public delegate void MeterIsConnectedCallback(AbstractConnection connection);//connectivity changed delegate
}
