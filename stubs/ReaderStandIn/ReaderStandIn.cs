// Stand-in for the RFID reader device, which these machines lack. It speaks STX/ETX over
// TCP port 2101 and answers the discovery request on UDP port 2362 at one address, keeping
// what is written to it while it runs. The tags in its field come from its command line:
//   mono ReaderStandIn.exe <address> [gen2:<EPC hex>] [iso:<UID, 16 hex>[:<memory hex, 8 per block>]] ...
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace ReaderStandIn
{
    public class StandIn : IDisposable
    {
        public const string Name = "STANDIN";
        const char STX = '\x2', ETX = '\x3', ACK = '\x6', SYN = '\x16';
        const byte InvalidFunctionNumber = 0x02, SyntaxErrorInParameter = 0x04, InvalidParameterValue = 0x05, BufferOverflow = 0x09;
        const int FifoSize = 0x1000;

        class Refusal : Exception
        {
            public byte Code;
            public Refusal(byte code) { Code = code; }
        }

        class Gen2Tag
        {
            // banks: reserved, EPC (CRC, PC, up to 31 EPC words), TID, user
            public ushort[][] Banks = { new ushort[4], new ushort[33], new ushort[4], new ushort[16] };
            public Gen2Tag(string epc)
            {
                Banks[1][1] = (ushort)(epc.Length / 4 << 11);
                for (int i = 0; i < epc.Length / 4; i++)
                    Banks[1][2 + i] = Hex(epc.Substring(4 * i, 4));
            }
            public string Entry
            {
                get { return string.Concat(Banks[1].Skip(1).Take(1 + (Banks[1][1] >> 11)).Select(w => w.ToString("X4"))); }
            }
            public string Epc { get { return Entry.Substring(4); } }
        }

        readonly Dictionary<string, Func<string, string>> _functions;
        readonly List<Gen2Tag> _gen2 = new List<Gen2Tag>();
        readonly Dictionary<string, string> _iso = new Dictionary<string, string>();
        readonly Dictionary<string, ushort> _settings = new Dictionary<string, ushort>();
        readonly List<string> _tagbuffer = new List<string>();
        List<Gen2Tag> _inventory = new List<Gen2Tag>();
        string _fifo = "", _smartread = "", _configuration = "DEFAULT", _mux = "0000";
        ushort _outputs, _relays;
        TimeSpan _clock = TimeSpan.Zero;
        readonly IPAddress _address;
        readonly TcpListener _listener;
        readonly UdpClient _discovery;

        public StandIn(IPAddress address, IEnumerable<string> tags)
        {
            foreach (string tag in tags)
            {
                string[] t = tag.ToUpperInvariant().Split(':');
                if (t[0] == "GEN2")
                    _gen2.Add(new Gen2Tag(t[1]));
                else
                    _iso[t[1]] = t.Length > 2 ? t[2] : new string('0', 64);
            }
            _functions = new Dictionary<string, Func<string, string>>
            {
                { "1001", p => Name + "/0310" },
                { "1002", p => "" },
                { "1003", p => { Hex(p); return ""; } },
                { "100A", p => "08000004" },
                { "100E", p => p == "" ? string.Concat(_functions.Keys) : (_functions.ContainsKey(p) ? p : "") },
                { "1010", p => { ushort v; _settings.TryGetValue(p.Substring(0, 2), out v); return v.ToString("X4"); } },
                { "1011", p => { _settings[p.Substring(0, 2)] = Hex(p.Substring(2, 4)); return ""; } },
                { "1019", p => "26510001" },
                { "102D", p => Name + "/3.10" },
                { "1068", p => _smartread },
                { "1069", p => { _smartread = Chunk(_smartread, Hex(p.Substring(0, 4)), Hex(p.Substring(4, 4)), p.Substring(8)); return ""; } },
                { "1070", p => Item(_tagbuffer, Hex(p)) },
                { "1071", p => { Hex(p.Substring(0, 2)); _tagbuffer.Add(p); return ""; } },
                { "1072", p => _tagbuffer.Count.ToString("X4") },
                { "1073", p => { _tagbuffer.Clear(); return ""; } },
                { "1074", p => "" },
                { "1075", p => { Hex(p.Substring(0, 2)); return ""; } },
                { "1076", p => _configuration },
                { "1077", p => _configuration = p },
                { "1078", p => FifoSize.ToString("X8") },
                { "1079", p => _fifo.Length.ToString("X8") },
                { "107A", p => Fifo(Hex(p), true) },
                { "107B", p => { if (_fifo.Length + p.Length > FifoSize) throw new Refusal(BufferOverflow); _fifo += p; return ""; } },
                { "107C", p => Fifo(Hex(p), false) },
                { "107D", p => _fifo = "" },
                { "2003", p => { Hex(p.Substring(0, 2)); return ""; } },
                { "2004", p => (_outputs & 0xFF).ToString("X2") },
                { "2008", p => { _outputs = Masked(_outputs, p); return ""; } },
                { "2009", p => { _relays = Masked(_relays, p); return ""; } },
                { "200A", p => Clock(DateTime.Now + _clock) },
                { "200B", p => { _clock = ParseClock(p) - DateTime.Now; return ""; } },
                { "200C", p => _mux },
                { "200D", p => { Hex(p.Substring(0, 4)); _mux = p.Substring(0, 4); return ""; } },
                { "200F", p => { Hex(p.Substring(0, 4)); return ""; } },
                { "E008", p => "" },
                { "E009", p => "" },
                { "6C24", p => "0y" + _iso.Count.ToString("X4") + string.Concat(_iso.Keys) },
                { "4C20", p => ReadIsoBlock(Hex(p.Substring(0, 2)), p.Substring(4)) },
                { "6F3C", p => "0y" + Inventory(p).Count.ToString("X4") },
                { "6F3D", p => Entries() },
                { "6F3E", p => Item(_inventory, Hex(p)).Entry },
                { "6F3F", p => { Inventory(p); return "0y" + Entries(); } },
                { "4F38", p => Gen2Access(p, Hex(p.Substring(6, 2)), 8, (bank, start, count) => string.Concat(bank.Skip(start).Take(count).Select(w => "0y" + w.ToString("X4")))) },
                { "5F38", p => Gen2Access(p, 1, 10, (bank, block, count) => { bank[block] = Hex(p.Substring(6, 4)); return "0y"; }) },
            };
            _address = address;
            _listener = new TcpListener(address, 2101);
            _discovery = new UdpClient();
            _discovery.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, true);
            _discovery.Client.Bind(new IPEndPoint(address, 2362));
        }

        public void Start()
        {
            _listener.Start();
            Run(() => { while (true) { TcpClient c = _listener.AcceptTcpClient(); Run(() => Serve(c)); } });
            Run(Discovery);
        }

        public void Dispose()
        {
            _listener.Stop();
            _discovery.Close();
        }

        static void Run(ThreadStart body)
        {
            new Thread(() => { try { body(); } catch (SocketException) { } catch (ObjectDisposedException) { } }) { IsBackground = true }.Start();
        }

        void Discovery()
        {
            while (true)
            {
                IPEndPoint from = null;
                byte[] request = _discovery.Receive(ref from);
                if (Encoding.ASCII.GetString(request).StartsWith("SCEM"))
                {
                    byte[] reply = new byte[32];
                    reply[0] = 0x02;
                    Array.Copy(_address.GetAddressBytes(), 0, reply, 2, 4);
                    Encoding.ASCII.GetBytes(Name, 0, 7, reply, 8);
                    _discovery.Send(reply, reply.Length, from);
                }
            }
        }

        void Serve(TcpClient client)
        {
            using (client)
            {
                NetworkStream stream = client.GetStream();
                int b;
                while ((b = stream.ReadByte()) >= 0)
                {
                    if (b != STX)
                        continue; // ESC and anything outside a frame get no reply
                    StringBuilder request = new StringBuilder();
                    while ((b = stream.ReadByte()) != ETX)
                    {
                        if (b < 0)
                            return;
                        request.Append((char)b);
                    }
                    string frame = request.ToString(), reply;
                    bool checksum = stream.ReadByte() == Checksum(STX + frame + ETX);
                    lock (this)
                        reply = Answer(frame, checksum);
                    byte[] bytes = Encoding.GetEncoding("iso-8859-1").GetBytes(reply + Checksum(reply));
                    stream.Write(bytes, 0, bytes.Length);
                }
            }
        }

        string Answer(string request, bool checksum)
        {
            try
            {
                if (!checksum)
                    throw new Refusal(SyntaxErrorInParameter);
                string fn = request.Substring(0, Math.Min(4, request.Length)).ToUpperInvariant();
                if (!_functions.ContainsKey(fn))
                    throw new Refusal(InvalidFunctionNumber);
                return ACK.ToString() + STX + fn + _functions[fn](request.Substring(4)) + ETX;
            }
            catch (Exception e)
            {
                byte code = e is Refusal ? ((Refusal)e).Code : e is ArgumentOutOfRangeException ? InvalidParameterValue : SyntaxErrorInParameter;
                return SYN.ToString() + STX + "FFFF" + code.ToString("X2") + ETX;
            }
        }

        static char Checksum(string frame)
        {
            char c = '\0';
            foreach (char f in frame)
                c ^= f;
            return c;
        }

        static ushort Hex(string src)
        {
            return ushort.Parse(src, NumberStyles.HexNumber);
        }

        static T Item<T>(List<T> list, int index)
        {
            if (index >= list.Count)
                throw new Refusal(InvalidParameterValue);
            return list[index];
        }

        static string Chunk(string memory, int index, int length, string chunk)
        {
            if (chunk.Length != length)
                throw new Refusal(SyntaxErrorInParameter);
            if (index > memory.Length)
                throw new Refusal(InvalidParameterValue);
            return memory.Substring(0, index) + chunk;
        }

        string Fifo(int limit, bool remove)
        {
            string data = _fifo.Substring(0, Math.Min(limit, _fifo.Length));
            if (remove)
                _fifo = _fifo.Substring(data.Length);
            return data;
        }

        static ushort Masked(ushort current, string p)
        {
            ushort mask = Hex(p.Substring(0, 4));
            return (ushort)((current & ~mask) | (Hex(p.Substring(4, 4)) & mask));
        }

        static string Clock(DateTime t)
        {
            return string.Concat(new[] { t.Second, t.Minute, t.Hour, (int)t.DayOfWeek, t.Day, t.Month, t.Year % 100 }.Select(n => n.ToString("D2")));
        }

        static DateTime ParseClock(string p)
        {
            Func<int, int> n = i => int.Parse(p.Substring(i, 2));
            return new DateTime(2000 + n(12), n(10), n(8), n(4), n(2), n(0));
        }

        List<Gen2Tag> Inventory(string p)
        {
            if (p == "s")
                _inventory = new List<Gen2Tag>(_gen2);
            else if (p == "c")
                _inventory.AddRange(_gen2.Except(_inventory));
            else
                throw new Refusal(InvalidParameterValue);
            return _inventory;
        }

        string Entries()
        {
            return _inventory.Count.ToString("X4") + string.Concat(_inventory.Select(t => t.Entry));
        }

        string ReadIsoBlock(int block, string uid)
        {
            string memory;
            if (!_iso.TryGetValue(uid.ToUpperInvariant(), out memory))
                return "1n";
            if (8 * block + 8 > memory.Length)
                return "8n";
            return "0y" + memory.Substring(8 * block, 8);
        }

        // p: mode, bank digit, start block X4, the access's own parameters, and from index 'epc' on
        // the EPC of an addressed tag; each tag reached answers, or "1n" when none is.
        string Gen2Access(string p, int count, int epc, Func<ushort[], int, int, string> access)
        {
            IEnumerable<Gen2Tag> tags;
            if (p[0] == 'n')
                tags = _gen2;
            else if (p[0] == 'a')
                tags = _gen2.Where(t => t.Epc == p.Substring(epc).ToUpperInvariant());
            else
                throw new Refusal(InvalidParameterValue);
            int start = Hex(p.Substring(2, 4));
            string reply = "";
            foreach (Gen2Tag t in tags)
            {
                ushort[] bank = t.Banks[p[1] - '0'];
                reply += bank.Length < start + count ? "8n" : access(bank, start, count);
            }
            return reply == "" ? "1n" : reply;
        }

        static void Main(string[] args)
        {
            new StandIn(IPAddress.Parse(args[0]), args.Skip(1)).Start();
            Console.WriteLine(Name + " listening on " + args[0] + " (TCP 2101, UDP 2362)");
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
