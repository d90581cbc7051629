/*
 * ISO 15693 tag commands. The inventory call yields Iso15693Tag objects bound to the reader, and
 * each tag forwards block reads to the reader's Iso15693 instance with its own uid.
 */
using System;
using System.Globalization;

namespace Quabera
{
    public class Iso15693Tag : Tag
    {
        public Iso15693Tag(Uid uid, Reader reader)
            : base(uid, TagType.Iso15693, reader)
        {
        }
        
        public ulong ReadBlock(byte block)
        {
            return _reader.Iso15693.ReadBlock(block, _uid);
        }
        
        

        
    }
    public class Iso15693
    {
        private Reader _reader;
        internal Iso15693(Reader reader)
        {
            _reader = reader;
        }
        public Inventory CreateAndGetInventory()
        {
            // After the first ten characters, the reply is a run of 16-character uids, one per
            // tag.
            string s = _reader.StxEtxRequest("6C24si");
            return ParseInventoryResponse(s.Substring(10));
        }

        public ulong ReadBlock(byte block, Uid uid)
        {
            // The block number goes as two hex digits, so 5 is sent as "05". A reply whose two
            // characters after the code are "0y" carries the block value in hex; any other reply
            // raises a plain Exception.
            string s = _reader.StxEtxRequest("4C20" + block.ToString("X2") + "na" + uid);
            if (s.Substring(4, 2) == "0y")
                return ulong.Parse(s.Substring(6), NumberStyles.HexNumber);
            else
                throw new Exception();
        }
       
       
        private Inventory ParseInventoryResponse(string src)
        {
            Inventory result = new Inventory();
            while (src.Length > 0)
            {
                result.Tags.Add(new Iso15693Tag(new Uid(src.Substring(0, 16)), _reader));
                src = src.Substring(16);
            }
            return result;
        }
    }
}
