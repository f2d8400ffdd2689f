/*
 * Sends a Wake-on-LAN magic packet over UDP. WakeUp turns the MAC text into six bytes through
 * GetMAC, binds a broadcast-enabled socket to the chosen local adapter address or to any address,
 * connects it to the target network address and port, and then sends the packet.
 */
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Net;
using System.Net.Sockets;

namespace WOL
{
    public class RendaroWOLLibrary
    {
        public static void WakeUp(string MAC, string Network = "255.255.255.255", int UDPPort = 9, int TTL = 128, string Adapter = "")
        {
            UdpClient Client;
            byte[] MACData;
            // The packet is 102 bytes: six bytes of 0xFF followed by sixteen copies of the
            // six-byte MAC.
            byte[] UDPData = new byte[102];
            int i, j;
            IPEndPoint iep;

            try
            {
                MACData = GetMAC(MAC);

                if (string.IsNullOrEmpty(Adapter))
                {
                    iep = new IPEndPoint(IPAddress.Any, UDPPort);
                }
                else
                {
                    iep = new IPEndPoint(IPAddress.Parse(Adapter), UDPPort);
                }

                Client = new UdpClient();
                // Address reuse lets the bind succeed even when another socket already holds the
                // same local port.
                Client.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, true);
                Client.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Broadcast, true);
                Client.ExclusiveAddressUse = false;
                Client.Client.Bind(iep);
                Client.Connect(Network, UDPPort);
                Client.EnableBroadcast = true;
                // The checked cast throws OverflowException when TTL is outside the short range.
                Client.Ttl = checked((short)TTL);

                // Create Magic Packet
                for (i = 0; i <= 5; i++)
                {
                    UDPData[i] = 255;
                }

                // Starting at 1 places the copies after the 0xFF header, so i=16, j=5 writes the
                // last index, 101.
                for (i = 1; i <= 16; i++)
                {
                    for (j = 0; j <= 5; j++)
                    {
                        UDPData[i * 6 + j] = MACData[j];
                    }
                }

                // Send the packet
                Client.Send(UDPData, UDPData.Length);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        public static void Shutdown(string Host)
        {
            return;
        }

        private static byte[] GetMAC(string Mac)
        {
            byte[] MacData = new byte[6];
            int i;

            // Removing spaces, colons and dashes turns "AA:BB-CC DD:EE:FF" into twelve hex digits.
            string MyMac = Strings.Replace(Mac, " ", "");
            MyMac = Strings.Replace(MyMac, ":", "");
            MyMac = Strings.Replace(MyMac, "-", "");

            for (i = 0; i <= 5; i++)
            {
                // The "&H" prefix makes the pair parse as hex, and Mid is 1-based, so i=2 reads
                // characters 5 and 6.
                MacData[i] = Conversions.ToByte("&H" + Strings.Mid(MyMac, i * 2 + 1, 2));
            }

            return MacData;
        }
    }
}
