/*
 * Tests that WakeUp sends the expected magic packet to a loopback listener and rejects bad MAC
 * text or TTL. Receive binds the listener before running the send action, so the datagram waits in
 * its buffer until read.
 */
using System;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using Xunit;

namespace WOL.Tests
{
    public class WakeUpTests
    {
        const int Port = 40009;

        static UdpReceiveResult Receive(Action send)
        {
            using (var listener = new UdpClient())
            {
                // WakeUp binds its own socket to this same port, so both sides need address reuse.
                listener.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, true);
                listener.Client.Bind(new IPEndPoint(IPAddress.Parse("127.0.0.2"), Port));
                send();
                var received = listener.ReceiveAsync();
                Assert.True(received.Wait(5000));
                return received.Result;
            }
        }

        [Fact]
        public void SendsMagicPacketFromTheAdapter()
        {
            byte[] mac = { 0x00, 0x1A, 0x2B, 0x3C, 0x4D, 0xFF };
            // Expected 102 bytes: six 0xFF, then the MAC repeated 16 times.
            var expected = Enumerable.Repeat((byte)0xFF, 6).Concat(Enumerable.Repeat(mac, 16).SelectMany(b => b)).ToArray();
            foreach (var text in new[] { "00:1A:2B:3C:4D:FF", "00-1a-2b-3c-4d-ff", "00 1A 2B 3C 4D FF" })
                Assert.Equal(expected, Receive(() => RendaroWOLLibrary.WakeUp(text, "127.0.0.2", Port)).Buffer);
            var fromAdapter = Receive(() => RendaroWOLLibrary.WakeUp("00:1A:2B:3C:4D:FF", "127.0.0.2", Port, 128, "127.0.0.3"));
            Assert.Equal(IPAddress.Parse("127.0.0.3"), fromAdapter.RemoteEndPoint.Address);
        }

        [Fact]
        public void BadMacOrTtlThrows()
        {
            // "5G" is not hex; the next MAC has only 10 hex digits.
            Assert.ThrowsAny<Exception>(() => RendaroWOLLibrary.WakeUp("00:1A:2B:3C:4D:5G", "127.0.0.2", Port));
            Assert.ThrowsAny<Exception>(() => RendaroWOLLibrary.WakeUp("00:1A:2B:3C:4D", "127.0.0.2", Port));
            // 40000 exceeds the short maximum 32767, so the checked TTL cast overflows.
            Assert.Throws<OverflowException>(() => RendaroWOLLibrary.WakeUp("00:1A:2B:3C:4D:5E", "127.0.0.2", Port, 40000));
        }
    }
}
