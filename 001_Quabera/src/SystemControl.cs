/*
 * System-level commands: interface test, baud rate, capability queries, settings, serial number
 * and device info. Each sends one Reader.StxEtxRequest and parses the payload that follows the
 * echoed four-character function code, mostly as hex.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Globalization;

namespace Quabera
{
    public class SystemControl
    {
        private Reader _reader;
        internal SystemControl(Reader reader)
        {
            _reader = reader;

        }

        public void InterfaceTest()
        {
            _reader.StxEtxRequest("1002");
        }
        public void SetBaudRate(int baudrate)
        {
            ushort br;
            // 115200 and 230400 map to the codes FFFF and FFFE. Any other rate up to 65535 is sent
            // as its own value, so 9600 goes as "2580", and larger rates throw
            // NotSupportedException.
            switch (baudrate)
            {
                case 115200:
                    br = 0xffff;
                    break;
                case 230400:
                    br = 0xfffe;
                    break;
                default:
                    if (baudrate > UInt16.MaxValue)
                        throw new NotSupportedException();
                    br = (ushort)baudrate;
                    break;
            }
            _reader.StxEtxRequest("1003" + br.ToString("X4"));
            // see the specification - pkt.1003 for an explanation
            InterfaceTest();
        }
        public TagType GetSupportedTagTypes()
        {
            string s = _reader.StxEtxRequest("100A").Substring(4);
            uint u;
            // A four-digit payload is one 16-bit mask. A longer payload is two words, low word
            // first, so 00010002 gives 0x00020001.
            if (s.Length == 4)
            {
                // retro-compatibility with 11.06
                u = uint.Parse(s, NumberStyles.HexNumber);
            }
            else
                u = uint.Parse(s.Substring(0, 4), NumberStyles.HexNumber) + (uint.Parse(s.Substring(4, 4), NumberStyles.HexNumber) << 16);
            // See EPCGlobal Specification for explanation of the encoding scheme
            return (TagType)u;
        }
        public ushort[] GetSupportedFunctionNumbers()
        {
            string s;
            List<ushort> l = new List<ushort>();
            s = _reader.StxEtxRequest("100E").Substring(4);
            // The payload is a run of four-hex-digit function codes; an empty payload gives an
            // empty array.
            while (s.Length > 0)
            {
                l.Add(ushort.Parse(s.Substring(0, 4), NumberStyles.HexNumber));
                s = s.Substring(4);
            }
            return l.ToArray();
        }
        public bool IsSupportedFunction(ushort fn)
        {
            // True when the reply carries anything beyond the echoed function code.
            return _reader.StxEtxRequest("100E" + fn.ToString("X4")).Length > 4;
        }

        public ushort RequestSystemSetting(GlobalSetting key)
        {
            // The key is sent as two hex digits, and the reply is parsed as hex.
            return ushort.Parse(_reader.StxEtxRequest("1010" + ((byte)key).ToString("X2")).Substring(4), NumberStyles.HexNumber);
        }
        public void EditSystemSetting(byte key, ushort value)
        {
            _reader.StxEtxRequest("1011" + key.ToString("X2") + value.ToString("X4"));
        }
        public SerialNumber ReadSerial()
        {
            string s = _reader.StxEtxRequest("1019");
            return new SerialNumber(s.Substring(4));
        }
        public DeviceInfo ReadDeviceInfo()
        {
            string s = _reader.StxEtxRequest("102D");
            // A reply of six characters or fewer gives null. Otherwise the whole reply, code
            // included, goes to DeviceInfo, which dispatches on that code.
            if (s.Length > 6)
                return new DeviceInfo(s);
            else
                return null;
        }
    }
}
