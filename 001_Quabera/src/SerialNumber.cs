/*
 * Serial number parsed from eight decimal digits: two for year, two for week and four for the
 * running number. For example, "12345678" gives 12, 34 and 5678.
 */
namespace Quabera
{
    public struct SerialNumber
    {
        private byte _year;
        private byte _week;
        private ushort _serial;
        
        internal SerialNumber(string src)
        {
            _year = byte.Parse(src.Substring(0, 2));
            _week = byte.Parse(src.Substring(2, 2));
            _serial = ushort.Parse(src.Substring(4, 4));
        }

        public byte Year { get { return _year; } }
        public byte Week { get { return _week; } }
        public ushort Serial { get { return _serial; } }

    }
}
