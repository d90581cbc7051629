/*
 * Finds network readers by sending a fixed UDP probe to a multicast group and collecting replies
 * until the socket's receive timeout ends the wait. StartSearch sends the probe and starts a
 * background thread running SearchWait, which turns each 32-byte reply into a Device and raises
 * DeviceFound. The static Search resets a shared static list, wires a handler that fills it, joins
 * the thread and returns the list. Search therefore blocks until a receive error or timeout stops
 * the thread.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Net;
using System.Net.Sockets;
using System.Net.NetworkInformation;
using System.Threading;

namespace Quabera
{
    public class NetworkDiscovery
    {
        private const UInt16 MULTICAST_PORT = 2362;
        private const String MULTICAST_IP = "224.0.5.128";
        private const Int32 MULTICAST_TTL = 2;
        private byte[] MULTICAST_DATA = { 0x53, 0x43, 0x45, 0x4D, 0x00, 0x00, 0x00, 0x00};

        private Thread _thread;
        private Socket _socket;
        private IPAddress _local;

        private int _timeout = 5000;
        public event DeviceFoundHandler DeviceFound;



        /// <summary>
        /// Binds to the given local address on port 2362 with address reuse. The timeout becomes
        /// the receive timeout in milliseconds, and that timeout is what ends SearchWait.
        /// </summary>
        public NetworkDiscovery(IPAddress local, int timeout)
        {
            _socket = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);
            IPEndPoint iep = new IPEndPoint(local, MULTICAST_PORT);
            _socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1);
            _socket.Bind(iep);
            _timeout = timeout;
            _socket.ReceiveTimeout = _timeout;
            _local = local;
        }

        public Thread StartSearch()
        {
            
            // When the QUABERA_DISCOVERY_IP environment variable is set, it replaces the multicast
            // address as the probe destination.
            EndPoint iep = new IPEndPoint(IPAddress.Parse(Environment.GetEnvironmentVariable("QUABERA_DISCOVERY_IP") ?? MULTICAST_IP), MULTICAST_PORT);
            // Schicken 2 Anfragen (1 reicht wohl auch)
            try
            {
                _socket.SendTo(MULTICAST_DATA, 0, MULTICAST_DATA.Length, SocketFlags.None, iep);
                _socket.SendTo(MULTICAST_DATA, 0, MULTICAST_DATA.Length, SocketFlags.None, iep);
            }
            catch
            {
                // A failed send closes the socket before the error is rethrown, so this instance
                // cannot search again.
                _socket.Close();
                throw;
            }

            _thread = new Thread(new ThreadStart(SearchWait));
            _thread.Name = "MulticastThread";
            _thread.Start();
            return _thread;
        }

        private void SearchWait()
        {
            while(true)
            {
                EndPoint ep = new IPEndPoint(IPAddress.Any, MULTICAST_PORT);
                // The buffer matches the bytes already waiting, or is 32 when none are. A reply of
                // any other size is therefore read but skipped below.
                int backbufferlength = _socket.Available;
                if (backbufferlength == 0)
                    backbufferlength = 32;
                byte[] backbuffer = new byte[backbufferlength];
                try
                {
                    _socket.ReceiveFrom(backbuffer, backbufferlength, SocketFlags.None, ref ep);
                }
                catch  //For some reason this is also called, when timing out.
                {
                    // Any receive error, including the timeout, ends the loop, after which the
                    // socket is closed.
                    break;
                }
                Device d = new Device();
                IPAddress a = ((IPEndPoint)ep).Address;
                // Reply layout: bytes 0 to 5 are the MAC, and bytes 8 to 14 are an ASCII name with
                // surrounding whitespace trimmed.
                if (backbuffer.Length == 32)
                {
                    d.Address = a;
                    byte[] mac = new byte[6];
                    Array.Copy(backbuffer, 0, mac, 0, 6);

                    d.Mac = new PhysicalAddress(mac);
                    byte[] name = new byte[7];
                    Array.Copy(backbuffer, 8, name, 0, 7);
                    d.Name = Encoding.ASCII.GetString(name);
                    d.Name = d.Name.Trim();
                    if (DeviceFound != null)
                    {
                        DeviceFound(d);
                    }
                }
            }
            _socket.Close();

        }

        public delegate void DeviceFoundHandler(Device result);
        static List<Device> results;

        
        public static Device[] Search(IPAddress local, int timeout, bool first)
        {
            results = new List<Device>();
            NetworkDiscovery discovery = new NetworkDiscovery(local, timeout);
            discovery.DeviceFound += new DeviceFoundHandler(discovery_DeviceFound);
            discovery.StartSearch().Join();

            return results.ToArray();
        }
        /// <summary>
        /// Drops a reply whose IP address is already in the list, so each address appears once.
        /// </summary>
        static void discovery_DeviceFound(Device result)
        {
            bool first = true;
            foreach (Device d in results)
            {
                if (d.Address.Equals(result.Address))
                {
                    first = false;
                }
            }
            if (first)
                results.Add(result);
        }
    }
}
