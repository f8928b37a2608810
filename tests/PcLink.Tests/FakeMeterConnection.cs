/*
 * Send keeps one reply, taken from Answer when set or else from the Replies queue. The next
 * Receive hands that reply back once and clears it, so every Receive needs a Send before it.
 */
using System;
using System.Collections.Generic;
using TeldaLor.PcLink.Connection;
using TeldaLor.PcLink.Meter;

namespace PcLink.Tests
{
    // In-test connection: answers each frame from a handler (or a queue of replies) and records what was sent.
    class FakeMeterConnection : AbstractConnection
    {
        public readonly List<byte[]> Sent = new List<byte[]>();
        public readonly Queue<byte[]> Replies = new Queue<byte[]>();
        public Func<byte[], byte[]> Answer;
        byte[] pending;

        public FakeMeterConnection() { RetryTimes = 1; }

        public static byte[] Reply(byte cmd, byte d0, byte d1, byte d2, byte d3)
        {
            // A reply is 0x51, the command, four data bytes and 0xA5, then one checksum byte, 8
            // bytes in all.
            return MeterCmdUtil.AppendOneByteCheckSumToCmd(new byte[] { 0x51, cmd, d0, d1, d2, d3, 0xA5 });
        }

        public override bool ConnectMeter() { return IsMeterAlive(1); }
        public override void DisconnectMeter() { }
        public override void DisconnectBluetooth() { }
        public override void Send(byte[] txCmd)
        {
            if (txCmd[0] != 0x51) return; // resync zeros
            Sent.Add(txCmd);
            // When neither Answer nor Replies gives a reply, pending stays null and the next
            // Receive times out.
            pending = Answer != null ? Answer(txCmd) : Replies.Count > 0 ? Replies.Dequeue() : null;
        }
        public override void Send(string txCmd) { throw new NotSupportedException(); }
        public override byte[] Receive(int rxCmdLength) { return Receive(rxCmdLength, 0); }
        public override byte[] Receive(int rxCmdLength, int rxTimeoutInMS)
        {
            byte[] r = pending; pending = null;
            // A missing reply, or one shorter than the requested length, times out; a longer reply
            // is returned whole.
            if (r == null || r.Length < rxCmdLength) throw new TimeoutException("timeout");
            return r;
        }
        public override string Receive() { throw new NotSupportedException(); }
        protected override void ClearIOBuffer() { pending = null; }
    }
}
