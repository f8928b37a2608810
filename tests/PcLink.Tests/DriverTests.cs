/*
 * Tests meter detection and record decoding through a scripted fake connection, plus
 * discovery-event parsing on a dongle object built without a constructor. Meter answers by command
 * byte: 0x24 gives the model number, 0x25 and 0x26 give the two halves of the record chosen by
 * byte 2, and all else gives zeros. MeterManager then picks the driver class from that model
 * number.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.Serialization;
using System.Text;
using TeldaLor.PcLink.Connection;
using TeldaLor.PcLink.Exceptions;
using TeldaLor.PcLink.Meter;
using TeldaLor.PcLink.Meter.Record;
using Xunit;

namespace PcLink.Tests
{
    public class DriverTests
    {
        static FakeMeterConnection Meter(int project, params byte[][] records)
        {
            var c = new FakeMeterConnection();
            c.Answer = tx =>
            {
                switch (tx[1])
                {
                    // The model number goes low byte first: 0x4255 is sent as 0x55 then 0x42.
                    case 0x24: return FakeMeterConnection.Reply(0x24, (byte)(project & 0xFF), (byte)(project >> 8), 0, 0);
                    case 0x25: case 0x26:
                        // 0x25 returns bytes 0 to 3 of the record and 0x26 bytes 4 to 7.
                        var r = records[tx[2]]; int o = tx[1] == 0x25 ? 0 : 4;
                        return FakeMeterConnection.Reply(tx[1], r[o], r[o + 1], r[o + 2], r[o + 3]);
                    default: return FakeMeterConnection.Reply(tx[1], 0, 0, 0, 0);
                }
            };
            return c;
        }

        [Theory]
        [InlineData(0x4255, typeof(GenBgmMeter))]
        [InlineData(0x4243, typeof(Td4243))]
        [InlineData(0x4209, typeof(Td4222))]
        [InlineData(0x4227, typeof(Td4227))]
        [InlineData(0x3215, typeof(Td3213))]
        [InlineData(0x3261, typeof(GenBpmMeter))]
        [InlineData(0x1261, typeof(GenThermoMeter))]
        public void ModelReplyChoosesDriver(int project, Type driver)
        {
            Assert.Equal(driver, MeterManager.GetConnectedMeter(Meter(project)).GetType());
        }

        [Fact]
        public void NoMeterOrUnknownModelThrows()
        {
            // With no handler and no queued reply, every Receive times out, which surfaces as
            // ConnectToMeterException, as does the unknown model 0x9999.
            Assert.Throws<ConnectToMeterException>(() => MeterManager.GetConnectedMeter(new FakeMeterConnection()));
            Assert.Throws<ConnectToMeterException>(() => MeterManager.GetConnectedMeter(Meter(0x9999)));
        }

        [Fact]
        public void BpAnd2in1AndThermoRecords()
        {
            // December 2024, day 25: (12 & 7) << 5 | 25 is 153, and 24 << 1 | 1 is 49, carrying
            // month bit 3.
            byte[] date = { (12 & 7) << 5 | 25, 24 << 1 | 1 };
            var bp = new byte[] { date[0], date[1], 0x80 | 30, 8, 120, 95, 80, 70 };
            var glu = new byte[] { date[0], date[1], 31, 8, 110, 0, 0, 1 };
            // The two records differ in byte 2: 0x80 is set on the first, which is read back as
            // BloodPressure, and not on the second, which is read back as BloodGlucose2in1.
            var meter = MeterManager.GetConnectedMeter(Meter(0x3261, bp, glu));
            Assert.Equal(120, ((BloodPressure)meter.GetRecord(0, MeterUserNo.User1)).Systolic);
            var g = (BloodGlucose2in1)meter.GetRecord(1, MeterUserNo.User1);
            Assert.Equal(new object[] { 110, BloodParameter1.AC, 31 }, new object[] { g.Glucose, g.BloodPara1, g.MeasureDateTime.Minute });
            var t = MeterManager.GetConnectedMeter(Meter(0x1261, new byte[] { date[0], date[1], 5, 9, 0x6F, 1, 0xE1, 0 })).GetRecord(0, MeterUserNo.CurrentUser);
            // Bytes 0x6F, 0x01 form 0x016F, which is 367 tenths, so 36.7.
            Assert.Equal(36.7m, ((Temperature)t).ObjectTemperature);
        }

        [Fact]
        public void Td3213WithoutChecksumReadsFirmwareAndRecordCount()
        {
            var c = new FakeMeterConnection();
            // Each reply echoes bytes 1 to 3 and ends 0xA5 without a checksum byte, 7 bytes in
            // all. It carries 5 in byte 4 when byte 2 is 0x94, and 20 in byte 5 for command 0x29.
            c.Answer = tx => new byte[] { 0x51, tx[1], tx[2], tx[3], (byte)(tx[2] == 0x94 ? 5 : 0), (byte)(tx[1] == 0x29 ? 20 : 0), 0xA5 };
            Assert.Equal(5, new Td3213(c, 0, 0, 100, 1).GetRecordAmount());
        }

        [Fact]
        public void DongleDiscoveryEventGivesAddressAndName()
        {
            var dongle = (ISSCDongleConnection)FormatterServices.GetUninitializedObject(typeof(ISSCDongleConnection));
            const BindingFlags nonPublic = BindingFlags.NonPublic | BindingFlags.Instance;
            // Without a constructor the list is null, so the parser would have nowhere to add the
            // found device.
            typeof(ISSCDongleConnection).GetField("macInfoList", nonPublic).SetValue(dongle, new List<MacInfo>());
            // 04 C2 2A, data type, RSSI, address (low byte first), filter status, 16-byte name
            var ev = new List<byte> { 0x04, 0xC2, 42, 0x00, 0xC5, 0x66, 0x55, 0x44, 0x33, 0x22, 0x11, 0, 0 };
            // The name is zero-padded to 32 bytes, and the parser must drop the padding to give
            // "TD4238".
            ev.AddRange(Encoding.ASCII.GetBytes("TD4238".PadRight(32, '\0')));
            typeof(ISSCDongleConnection).GetMethod("CmdDiscoveryParse_0xC2", nonPublic, null, new[] { typeof(List<byte>) }, null).Invoke(dongle, new object[] { ev });
            // The address bytes 66 55 44 33 22 11 arrive low first and read back as
            // "112233445566".
            Assert.Equal(new[] { "112233445566", "TD4238" }, new[] { dongle.getMacList[0].macAds, dongle.getMacList[0].deviceName });
        }
    }
}
