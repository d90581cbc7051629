/*
 * Builds EPC Gen2 command frames as hex text, sends them through Reader.StxEtxRequest and parses
 * the hex replies. Multi-byte fields are written as fixed-width uppercase hex. The addressed
 * overloads append the tag uid at the end, while the others append an empty string. Inventory
 * replies are a run of entries, each a protocol-control word followed by the EPC, and are split
 * using the EPC length held in the top five bits of that word. MuxStep is the antenna multiplexer
 * setting read and written by PeripheryControl.
 */
using System.Collections.Generic;
using System.Linq;
using System.Globalization;

namespace Quabera
{
    /// <summary>
    /// Each field is sent and received as a single hex digit, so the frame layout holds only for
    /// values 0 to 15.
    /// </summary>
    public struct MuxStep
    {
        public byte Power;
        public byte Phase;
        public byte PrimaryPort;
        public byte SecondaryPort;
        public MuxStep(byte power, byte phase, byte primary, byte secondary)
        {
            Power = power;
            Phase = phase;
            PrimaryPort = primary;
            SecondaryPort = secondary;
        }
    }
    // Diese Klasse beinhaltet EPCGlobal Funktionen
    public class Gen2
    {
        private Reader _reader;
        internal Gen2(Reader reader)
        {
            _reader = reader;
        }

        // Aufteilung in zwei Funktionen für Addressed und Nonaddressed
        // da es nicht sinnvoll ist einen unsupported Modus anzubieten
        public ushort[] ReadMultipleBlocks(AddressMode mode, Gen2Bank bank, ushort start, byte count)
        {
            return ReadMultipleBlocks(mode, bank, start, count, "");
        }
        public ushort[] ReadMultipleBlocks(AddressMode mode, Gen2Bank bank, ushort start, byte count, string uid)
        {
            // The frame is 4F38, then the address-mode flag, the bank's hex-formatted value
            // without its first digit, start as four hex digits and count as two, then the uid.
            string s = _reader.StxEtxRequest("4F38" + 
                Util.GetAddressedModeFlag(mode)
                + bank.ToString("X").Substring(1)
                + start.ToString("X4") + count.ToString("X2") + uid);
            return Util.ParseWordDataBlocks(s.Substring(4));
        }
        
        public ReturnStatus WriteSingleBlock(AddressMode mode, Gen2Bank bank, ushort block, ushort data)
        {
            return WriteSingleBlock(mode, bank, block, data, "");
        }
        public ReturnStatus WriteSingleBlock(AddressMode mode, Gen2Bank bank, ushort block, ushort data, string uid)
        {
            string s = _reader.StxEtxRequest("5F38" +
            Util.GetAddressedModeFlag(mode)
            + bank.ToString("X").Substring(1)
            + block.ToString("X4") + data.ToString("X4") + uid);
            // The status is the single hex digit right after the function code.
            return (ReturnStatus)byte.Parse(s.Substring(4,1), NumberStyles.HexNumber);
        }
       
        public ushort CreateInventory(bool cumulative)
        {
            string s = _reader.StxEtxRequest("6F3C" + GetInventoryParam(cumulative));
            // Skips two payload characters and returns the next four, parsed as hex.
            return ushort.Parse(s.Substring(6, 4), NumberStyles.HexNumber);
        }

        public string[] GetInventory()
        {
            string s = _reader.StxEtxRequest("6F3D");
            // Drops the function code and four more characters before the entry list.
            // CreateAndGetInventory drops six.
            s = s.Substring(8);
            return ParseInventoryResponse(s);
        }

        public string GetSingleId(ushort index)
        {
            string s = _reader.StxEtxRequest("6F3E" + index.ToString("X4"));
            return s.Substring(4);
        }

        public string[] CreateAndGetInventory(bool cumulative, bool pc)
        {
            string s = _reader.StxEtxRequest("6F3F" + GetInventoryParam(cumulative));
            s = s.Substring(10);
            return ParseInventoryResponse(s, pc);
        }

        private char GetInventoryParam(bool cumulative)
        {
            return (cumulative ? 'c' : 's');
        }
        
        /// <summary>
        /// Example: a PC word of 3000 gives 0x3000 &gt;&gt; 11 = 6 words, so the entry spans 4 + 24
        /// characters. With pc set it is kept whole, and without it only the last 24 characters are
        /// kept. Empty input yields an empty array.
        /// </summary>
        private string[] ParseInventoryResponse(string src, bool pc = true)
        {
            List<string> l = new List<string>();
            while (src.Length > 0)
            {
                int i = GetEpcLength(src);
                if (pc)
                    l.Add(src.Substring(0, 4 + (4 * i)));
                else
                    l.Add(src.Substring(4, 4 * i));
                src = src.Substring(4*(i+1));
            }
            return l.ToArray();
        }

        private int GetEpcLength(string src)
        {
            ushort s = ushort.Parse(src.Substring(0, 4), NumberStyles.HexNumber);
            return (s >> 11);
        }
    }
}
