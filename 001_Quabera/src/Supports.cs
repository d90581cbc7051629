/*
 * Caches the reader's supported function codes once, at construction, and answers capability
 * questions by looking codes up in that list. Reader must create SystemControl before Supports,
 * because Init calls through it.
 */
using System;
using System.Linq;

namespace Quabera
{
    public class Supports
    {
        private Reader _reader;
        private ushort[] _functions;
        internal Supports(Reader r)
        {
            _reader = r;
            try
            {
                Init();
            }
            catch(StxEtxException)
            {
                // A StxEtxException leaves an empty list, so every capability reports false. Other
                // exceptions propagate to the Reader constructor.
                _functions = new ushort[]{};
                // Ignore this, because we might have been in interface mode.
            }


        }
        public bool SmartRead { get { return Function(0x1068); } }
        public bool Tagbuffer { get { return Function(0x1070); } }
        public bool Fifo { get { return Function(0x1078); } }
        public bool LedControl { get { return Function(0x2003); } }
        public bool RealTimeClock { get { return Function(0x200A); } }
        public bool Multiplexer { get { return Function(0x200C); } }
        public bool Buzzer { get { return Function(0x200F); } }
        public bool Display { get { return Function(0x2010); } }




        public bool Function(ushort fn)
        {
            // Checks only the cached list; the device is not asked again.
            return _functions.Contains(fn);
        }
        private void Init()
        {
            if (_functions == null)
            {
                _functions = _reader.SystemControl.GetSupportedFunctionNumbers();
            }
        }

    }
}
