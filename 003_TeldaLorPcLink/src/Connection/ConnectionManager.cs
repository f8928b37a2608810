/*
 * Static factory that forwards its arguments to the constructors of the RS232, StollmannBluetooth
 * and SiliconLabHID connection classes and returns the new object. The btType field, preset to
 * BluetoothType.Type3, supplies the Bluetooth type for the overload that takes a MAC string but no
 * type. The five-argument overload takes the type from the caller instead, and its parameter hides
 * the field.
 */
using System;
using log4net;

namespace TeldaLor.PcLink.Connection {
    public static class ConnectionManager {
        private static BluetoothType btType = BluetoothType.Type3;


        private static readonly ILog log = LogManager.GetLogger(typeof(ConnectionManager));

        public static RS232Connection CreateRS232Connection(String portName, BaudRateType baudRate) {
            return new RS232Connection(portName, baudRate);
        }
        public static RS232Connection CreateRS232Connection(String portName, bool isBT) {
            return new RS232Connection(portName, isBT);
        }

        public static StollmannBluetoothConnection CreateStollmannBTConnection(String macAddress, string portName, BaudRateType baudRate) {
            return new StollmannBluetoothConnection(macAddress, portName, baudRate);
        }

        /// <summary>
        /// Use this method to create connection only via Bluetooth.
        /// </summary>
        /// <param name="portName"></param>
        /// <param name="baudRate"></param>
        /// <returns></returns>
        public static StollmannBluetoothConnection CreateStollmannBTConnection(String portName, BaudRateType baudRate) {
            return new StollmannBluetoothConnection(portName, baudRate);
        }


        public static SiliconLabHIDConnection CreateSiliconLabHIDConnection(ushort meterVID, ushort meterPID, BaudRateType baudRate) {
            return new SiliconLabHIDConnection(meterVID, meterPID, baudRate);
        }
        public static SiliconLabHIDConnection CreateSiliconLabHIDConnection(ushort meterVID, ushort meterPID, HIDConnectionType conType) {
            return new SiliconLabHIDConnection(meterVID, meterPID, conType);
        }

        /// <summary>
        /// The Bluetooth type here comes from the static btType field, so every call through this
        /// overload gets the same type.
        /// </summary>
        public static SiliconLabHIDConnection CreateSiliconLabHIDConnection(ushort meterVID, ushort meterPID, string mac) {
            return new SiliconLabHIDConnection(meterVID, meterPID, mac, btType);
        }
        public static SiliconLabHIDConnection CreateSiliconLabHIDConnection(ushort meterVID, ushort meterPID) {
            return new SiliconLabHIDConnection(meterVID, meterPID);
        }

        public static SiliconLabHIDConnection CreateSiliconLabHIDConnection(ushort meterVID, ushort meterPID, string mac, BluetoothType btType) {
            return new SiliconLabHIDConnection(meterVID, meterPID, mac, btType);
        }
    }
}
