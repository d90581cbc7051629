using System;
using System.Net;
using System.Threading;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.IO.Ports;

namespace Quabera
{
    public class Reader
    {
        #region Control Characters
        private const char STX = '\x2';
        private const char ETX = '\x3';
        private const char ACK = '\x6';
        private const char NAK = '\x15';
        private const char SYN = '\x16';
        private const char ESC = '\x1b';
        #endregion

        private Connection _connection;
        private Supports _supports;
        private SystemControl _systemcontrol;
        private PeripheryControl _peripherycontrol;
        private TagBuffer _tagbuffer;
        private SmartRead _smartread;
        private Fifo _fifo;
        private Iso15693 _iso15693;
        private Gen2 _gen2;
        private string _targetname;
        // Targetname ist z.b. 
        // COM13 für Serielle Schnittstelle 13
        // 192.168.100.200:2101 für LAN Schnittstelle
        // Strategie prüf einfach nur den Port, also für 203.0.113.1:2001 den Port 2001, für COM13 den Port 13 usw.
        public Reader(string dst)
            : this(dst, InitStrategy.Auto)
        { }

        public Reader(string dst, InitStrategy strategy, bool esc = true)
        {
            _targetname = dst;
            _connection = Connection.Create(dst);

            if (esc)
            {
                StxEtxEsc();
            }

            _systemcontrol = new SystemControl(this);
            _peripherycontrol = new PeripheryControl(this);
            _tagbuffer = new TagBuffer(this);
            _smartread = new SmartRead(this);
            _fifo = new Fifo(this);
            _iso15693 = new Iso15693(this);
            _gen2 = new Gen2(this);
            _supports = new Supports(this);


        }
        public Reader(Device dst, InitStrategy strategy = InitStrategy.FindFastest, bool esc = true)
            :this(dst.Target, strategy, esc)
        { }
        public Reader()
            : this(AutoPort())
        { }

        #region Properties
        public Supports Supports { get { return _supports; } }
        public SystemControl SystemControl { get { return _systemcontrol; } }
        public PeripheryControl PeripheryControl { get { return _peripherycontrol; } }
        public TagBuffer Tagbuffer { get { return _tagbuffer; } }
        public SmartRead SmartRead { get { return _smartread; } }
        public Fifo Fifo { get { return _fifo; } }
        public Iso15693 Iso15693 { get { return _iso15693; } }
        public Gen2 Gen2 { get { return _gen2; } }
        #endregion
        #region Protocol Functions
        public string StxEtxRequest(string cmd)
        {
            _connection.Write(STX + cmd + ETX + Checksum(STX + cmd + ETX));
            string response = StxEtxWaitResponse(true);
            if (response.Substring(0, 4).ToUpper() != cmd.Substring(0, 4).ToUpper())
                throw new StxEtxFunctionMismatchException();
            return response;



        }
        public string StxEtxWaitResponse(bool ack)
        {
            string s;
            s = _connection.ReadTo(ETX.ToString());
            s += ETX;
            s += _connection.ReadChar();

            if (s.StartsWith(SYN.ToString()))
            {
                throw new StxEtxException((StxEtxError)byte.Parse(s.Substring(6, 2), NumberStyles.HexNumber));
            }
            else if (ack && !s.StartsWith(ACK.ToString()))
            {
                throw new StxEtxFramingException();
            }
            else if (!('\x0' == Checksum(s)))
            {
                throw new StxEtxChecksumException();
            }
            return s.Substring(2, s.Length - 4);

        }
        private char Checksum(string src)
        {

            char c = (char)0;
            char[] chars = src.ToCharArray();
            for (int i = 0; i < src.Length; i++)
            {
                c ^= chars[i];
            }
#if DEBUG
            System.Diagnostics.Debug.WriteLine(string.Format("{1} - {0}", (byte)c, src));
#endif
            return c;
        }
        internal protected void StxEtxEsc()
        {
            _connection.Write(ESC.ToString());
            Thread.Sleep(250);
        }
        #endregion



        public static Device[] GetSerialPorts()
        {
            List<Device> l = new List<Device>();
            foreach (string port in SerialPort.GetPortNames())
            {
                l.Add(new Device { Port = port });
            }
            return l.ToArray();
        }
        public static Device[] GetUsbPorts()
        {
            switch (Environment.OSVersion.Platform)
            {
                case PlatformID.Win32NT:
                    return ReaderPortWindows.GetUsbPorts();
                case PlatformID.Unix:
                    throw new NotSupportedException();
                case PlatformID.WinCE:
                default:
                    throw new NotSupportedException();
            }
        }
        public static Device[] GetTcpIpPorts(int timeout = 1000)
        {
            return NetworkDiscovery.Search(IPAddress.Any, timeout, false);
        }
        public static Device[] GetPorts(int timeout = 1000)
        {
            List<Device> l = new List<Device>();
            l.AddRange(GetUsbPorts());
            l.AddRange(GetTcpIpPorts(timeout));
            return l.ToArray();
        }
        public void Close()
        {
            if (_connection.IsOpen)
            {
                _connection.Close();
            }
        }
        public void Open()
        {
            if (!(_connection.IsOpen))
            {
                _connection.Open();
            }
        }
        public bool IsConnected { get { return _connection.IsOpen; } }
        public string TargetName { get { return _targetname; }}
        public int Timeout { get { return _connection.Timeout; } set { _connection.Timeout = value; } }
        

        
        #region static
        private static string AutoPort()
        {
            Device[] devs = GetUsbPorts();
            if (devs.Length == 0)
            {
                throw new IOException();
            }
            return devs[0].Port;
        }
        #endregion
    }
}
