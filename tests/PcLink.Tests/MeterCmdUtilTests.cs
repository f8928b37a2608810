/*
 * Checks framing through the fake connection: the checksum appended to a sent command, and each
 * way a reply is refused.
 */
using System;
using TeldaLor.PcLink.Exceptions;
using Xunit;

namespace PcLink.Tests
{
    public class MeterCmdUtilTests
    {
        [Fact]
        public void FrameIsSentWithChecksumAndGoodReplyAccepted()
        {
            var c = new FakeMeterConnection();
            c.Replies.Enqueue(FakeMeterConnection.Reply(0x24, 0x55, 0x42, 0x01, 0x00));
            var info = c.GetMeterInfo();
            // The checksum is the low byte of the sum: 0x51 + 0x24 + 0xA3 is 0x118, so 0x18.
            Assert.Equal(new byte[] { 0x51, 0x24, 0, 0, 0, 0, 0xA3, 0x18 }, c.Sent[0]);
            // Reply data 0x55, 0x42 reads as "4255", the second byte first.
            Assert.Equal("4255", info.ProjectNo);
        }

        [Fact]
        public void BadRepliesAreRefused()
        {
            var tx = new byte[] { 0x51, 0x23, 0, 0, 0, 0, 0xA3 };
            var good = FakeMeterConnection.Reply(0x23, 1, 2, 3, 4);
            var badSum = (byte[])good.Clone(); badSum[7]++;
            var c = new FakeMeterConnection();
            c.Replies.Enqueue(badSum);
            // In order, refused are a wrong checksum, a reply naming command 0x24 to a 0x23
            // request, a reply ending 0xA3 instead of 0xA5, and the same bad ending on the
            // no-checksum path.
            Assert.Throws<CheckSumException>(() => c.SendAndReceive(tx, 8));
            c.Replies.Enqueue(FakeMeterConnection.Reply(0x24, 1, 2, 3, 4));
            Assert.Throws<MeterCommandException>(() => c.SendAndReceive(tx, 8));
            var noA5 = TeldaLor.PcLink.Meter.MeterCmdUtil.AppendOneByteCheckSumToCmd(new byte[] { 0x51, 0x23, 1, 2, 3, 4, 0xA3 });
            c.Replies.Enqueue(noA5);
            Assert.Throws<MeterCommandException>(() => c.SendAndReceive(tx, 8));
            c.Replies.Enqueue(new byte[] { 0x51, 0x23, 1, 2, 3, 4, 0xA3 });
            Assert.Throws<MeterCommandException>(() => c.SendAndReceiveNoChecksum(tx, 7, 1));
        }
    }
}
