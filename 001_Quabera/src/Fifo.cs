/*
 * Thin wrapper over the reader's FIFO commands, function codes 1078 to 107D. Each call is one
 * Reader.StxEtxRequest and works with the payload after the echoed four-character code.
 */
using System.Globalization;

namespace Quabera
{
    public class Fifo
    {
        private Reader _reader;
        internal Fifo(Reader reader)
        {
            _reader = reader;
        }

        public uint GetTotalSize()
        {
            // The payload is parsed as hexadecimal.
            return uint.Parse(_reader.StxEtxRequest("1078").Substring(4), NumberStyles.HexNumber);
        }

        public uint GetUsedSize()
        {
            return uint.Parse(_reader.StxEtxRequest("1079").Substring(4), NumberStyles.HexNumber);
        }
        public string Read(ushort limit)
        {
            // The limit is sent as four hex digits, so 256 becomes "0100". Peek builds the same
            // frame under a different code.
            return _reader.StxEtxRequest("107A" + limit.ToString("X4")).Substring(4);
        }
        public void Write(string src)
        {
            _reader.StxEtxRequest("107B" + src);
        }
        public string Peek(ushort limit)
        {
            return _reader.StxEtxRequest("107C" + limit.ToString("X4")).Substring(4);
        }
        public void Discard()
        {
            _reader.StxEtxRequest("107D");
        }
        
        
    }
}
