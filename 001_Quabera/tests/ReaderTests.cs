/*
 * Runs the Reader API as xUnit tests against one StandIn, started by a static initializer on a
 * loopback address with one Gen2 tag and one ISO 15693 tag in its field. xUnit builds a new
 * instance for each test, so each test opens its own Reader and Dispose closes it. The StandIn
 * keeps what earlier tests wrote, so tests that read back the tag buffer or FIFO clear it first.
 */
using System;
using System.IO.Ports;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading.Tasks;
using Quabera;
using ReaderStandIn;
using Xunit;

// Every job of the library, through Reader against the reader stand-in on a loopback address.
public class ReaderTests : IDisposable
{
    const string Address = "127.0.0.3";
    /// <summary>
    /// 24 hex digits make six words, so the StandIn's PC word is 6 &lt;&lt; 11 = 0x3000, and its
    /// inventory entries read "3000" + Epc.
    /// </summary>
    const string Epc = "300833B2DDD9014000000000";
    const string IsoUid = "E004010012345678";
    static readonly StandIn standIn = Start();
    readonly Reader reader = new Reader(Address);

    static StandIn Start()
    {
        Environment.SetEnvironmentVariable("QUABERA_DISCOVERY_IP", Address);
        // Tag specs are kind:id[:memory]. The ISO tag's 16 hex digits of memory form two 8-digit
        // blocks, so block 1 is 44556677 and block 2 is out of range.
        StandIn s = new StandIn(IPAddress.Parse(Address), new[] { "gen2:" + Epc, "iso:" + IsoUid + ":0011223344556677" });
        s.Start();
        return s;
    }

    public void Dispose()
    {
        reader.Close();
    }

    [Fact]
    public void ConnectsAndTalksStxEtx()
    {
        Reader r = new Reader(Address + ":2101");
        r.Timeout = 2000;
        Assert.Equal(2000, r.Timeout);
        Assert.Equal(Address + ":2101", r.TargetName);
        Assert.StartsWith("1001" + StandIn.Name + "/", r.StxEtxRequest("1001"));
        r.Close();
        Assert.False(r.IsConnected);
        r.Open();
        Assert.True(r.IsConnected);
        Assert.Equal("1002", r.StxEtxRequest("1002"));
        r.Close();
    }

    /// <summary>
    /// A sound reply naming 1001 fails as a function mismatch, so the opening request is not 1001.
    /// 100E with the checksum's low bit flipped fails the BCC check, a 0x15 lead fails framing, and
    /// a frame cut before ETX ends the stream.
    /// </summary>
    [Theory]
    [InlineData('\x06', "1001", 0, typeof(StxEtxFunctionMismatchException))]
    [InlineData('\x06', "100E", 1, typeof(StxEtxChecksumException))]
    [InlineData('\x15', "100E", 0, typeof(StxEtxFramingException))]
    [InlineData('\x06', "100E", 0, typeof(System.IO.EndOfStreamException), true)]
    public void RejectsFaultyReplies(char lead, string reply, int bccError, Type expected, bool closesMidReply = false)
    {
        string frame = lead + "\x02" + reply + "\x03";
        // The BCC is the XOR of every character, lead byte included, seeded with bccError, so a
        // value of 1 flips its lowest bit.
        frame += (char)(frame.Aggregate(bccError, (c, f) => c ^ f));
        if (closesMidReply)
            frame = frame.Remove(frame.Length - 2);
        TcpListener peer = new TcpListener(IPAddress.Loopback, 0);
        peer.Start();
        Task.Run(() =>
        {
            using (TcpClient c = peer.AcceptTcpClient())
            {
                NetworkStream s = c.GetStream();
                while (s.ReadByte() != 3) { }
                s.ReadByte();
                s.Write(frame.Select(f => (byte)f).ToArray(), 0, frame.Length);
            }
        });
        // The constructor already exchanges a frame, so the fault surfaces there.
        Assert.Throws(expected, () => new Reader("127.0.0.1:" + ((IPEndPoint)peer.LocalEndpoint).Port));
        peer.Stop();
    }

    [Fact]
    public void ReportsDeviceErrors()
    {
        StxEtxException e = Assert.Throws<StxEtxException>(() => reader.StxEtxRequest("9999"));
        Assert.Equal(StxEtxError.InvalidFunctionNumber, e.Code);
        // An unknown UID gets status 1n, and block 2 of the two-block tag gets 8n. Assert.Throws
        // needs exactly Exception, not a subclass.
        Assert.Throws<Exception>(() => reader.Iso15693.ReadBlock(0, new Uid("E0040100FFFFFFFF")));
        Assert.Throws<Exception>(() => reader.Iso15693.ReadBlock(2, new Uid(IsoUid)));
        // No tag has EPC DEAD, so the StandIn answers 1n, which comes back as a status instead of
        // an exception.
        Assert.Equal(ReturnStatus.NoLabel, reader.Gen2.WriteSingleBlock(AddressMode.Addressed, Gen2Bank.User, 0, 1, "DEAD"));
    }

    [Fact]
    public void FindsReaders()
    {
        Device found = null;
        NetworkDiscovery discovery = new NetworkDiscovery(IPAddress.Any, 500);
        discovery.DeviceFound += d => found = d;
        // StartSearch returns a thread, and joining it makes sure the StandIn's reply has raised
        // DeviceFound before the asserts run.
        discovery.StartSearch().Join();
        Assert.Equal(StandIn.Name, found.Name);
        Device device = Assert.Single(Reader.GetTcpIpPorts(500));
        Assert.Equal(Address, device.Address.ToString());
        Reader r = new Reader(device);
        Assert.True(r.IsConnected);
        r.Close();
        Assert.Equal(SerialPort.GetPortNames(), Reader.GetSerialPorts().Select(d => d.Port));
        Assert.Throws<NotSupportedException>(() => Reader.GetUsbPorts());
    }

    [Fact]
    public void ControlsTheSystem()
    {
        SystemControl sc = reader.SystemControl;
        sc.InterfaceTest();
        sc.SetBaudRate(115200);
        Assert.Equal(TagType.Iso15693 | TagType.EpcGen2, sc.GetSupportedTagTypes());
        Assert.Contains((ushort)0x6F3F, sc.GetSupportedFunctionNumbers());
        Assert.True(sc.IsSupportedFunction(0x1068));
        Assert.False(sc.IsSupportedFunction(0x2010));
        Assert.True(reader.Supports.Fifo);
        Assert.False(reader.Supports.Display);
        sc.EditSystemSetting(0x21, 0x1234);
        Assert.Equal(0x1234, sc.RequestSystemSetting((GlobalSetting)0x21));
        Assert.Equal(51, sc.ReadSerial().Week);
        DeviceInfo info = sc.ReadDeviceInfo();
        Assert.Equal(StandIn.Name + " (v3.10)", info.ToString());
    }

    [Fact]
    public void ControlsPeriphery()
    {
        PeripheryControl pc = reader.PeripheryControl;
        pc.LedControl(0x05);
        pc.RelayControl(0x0003, 0x0001);
        pc.DigitalOutputControl(0x00F0, 0x00A5);
        // Only masked output bits change: (0 & ~0xF0) | (0xA5 & 0xF0) = 0xA0. The StandIn reports
        // the low byte of its outputs as its inputs.
        Assert.Equal(0xA0, pc.ReadDigitalInputs());
        DateTime time = new DateTime(2026, 12, 16, 10, 20, 30);
        pc.WriteClock(time);
        // The StandIn stores only the offset from its own clock, so the read time runs on from the
        // written one, and five seconds covers the delay.
        Assert.InRange(pc.ReadClock(), time, time.AddSeconds(5));
        pc.SetAntennaMux(new MuxStep(1, 2, 3, 4));
        Assert.Equal(new MuxStep(1, 2, 3, 4), pc.GetAntennaMuxStatus());
        pc.Buzzer(100);
    }

    [Fact]
    public void BuffersTags()
    {
        TagBuffer tb = reader.Tagbuffer;
        tb.Clear();
        tb.SetFilter(0x01);
        tb.AddItem(0x01, IsoUid);
        Assert.Equal(1, tb.GetItemCount());
        Assert.Equal("01" + IsoUid, tb.ReadItem(0));
        tb.Freeze();
        tb.Recover();
        tb.Clear();
        Assert.Equal(0, tb.GetItemCount());
    }

    [Fact]
    public void ConfiguresSmartReadInChunks()
    {
        SmartRead sr = reader.SmartRead;
        // This makes 120 hex characters. The StandIn's 1069 keeps the text before a given offset
        // plus a chunk of given length, so the round trip matches only with in-order chunks and
        // correct offsets.
        string configuration = string.Concat(Enumerable.Range(0, 30).Select(i => i.ToString("X4")));
        sr.SetConfiguration(configuration);
        Assert.Equal(configuration, sr.GetConfiguration());
        sr.Suspend();
        sr.Resume();
        Assert.Equal("FAST", sr.SwitchConfiguration("FAST"));
        Assert.Equal("FAST", sr.QueryConfiguration());
    }

    [Fact]
    public void UsesFifo()
    {
        Fifo fifo = reader.Fifo;
        fifo.Discard();
        fifo.Write("0102");
        Assert.Equal(4u, fifo.GetUsedSize());
        Assert.True(fifo.GetTotalSize() >= 4);
        Assert.Equal("01", fifo.Peek(2));
        Assert.Equal("0102", fifo.Read(4));
        Assert.Equal(0u, fifo.GetUsedSize());
    }

    [Fact]
    public void ReadsIso15693Tags()
    {
        Iso15693Tag tag = (Iso15693Tag)Assert.Single(reader.Iso15693.CreateAndGetInventory().Tags);
        Assert.Equal(IsoUid, tag.Uid.ToString());
        Assert.Equal(0x44556677UL, tag.ReadBlock(1));
    }

    [Fact]
    public void AccessesGen2Tags()
    {
        Gen2 gen2 = reader.Gen2;
        Assert.Equal(1, gen2.CreateInventory(false));
        Assert.Equal(new[] { "3000" + Epc }, gen2.GetInventory());
        Assert.Equal("3000" + Epc, gen2.GetSingleId(0));
        // With (true, false), entries come without the 3000 PC word; with (false, true), they keep
        // it.
        Assert.Equal(new[] { Epc }, gen2.CreateAndGetInventory(true, false));
        Assert.Equal(new[] { "3000" + Epc }, gen2.CreateAndGetInventory(false, true));
        Assert.Equal(ReturnStatus.OK, gen2.WriteSingleBlock(AddressMode.Addressed, Gen2Bank.User, 2, 0xBEEF, Epc));
        // A non-addressed read from block 2 returns the written 0xBEEF and the untouched block 3
        // as 0.
        Assert.Equal(new ushort[] { 0xBEEF, 0 }, gen2.ReadMultipleBlocks(AddressMode.NonAddressed, Gen2Bank.User, 2, 2));
    }

    [Fact]
    public void ConvertsUids()
    {
        Uid uid = new Uid("0A0B");
        Assert.Equal("0A0B", uid.ToString());
        // The indexer gives bytes in order, the long cast reads them big-endian, and an odd digit
        // count throws FormatException.
        Assert.Equal(0x0B, uid[1]);
        Assert.Equal(0x0A0B, (long)uid);
        Assert.Throws<FormatException>(() => new Uid("0A0"));
        Assert.StartsWith("Quabera STX/ETX .NET Library (v", Util.GetLibraryInfo());
    }
}
