/*
 * Parses a device-information reply into a name, a version and an interface flag; the reply still
 * starts with its four-character function code. The constructor dispatches on that code. A reply
 * starting with neither 102D nor 1001 leaves all three at null or false.
 */
using System;
using System.Linq;

namespace Quabera
{
    public class DeviceInfo
    {
        internal DeviceInfo(string src)
        {
            if (src.StartsWith("102D"))
                Parse102DResponse(src);
            else if (src.StartsWith("1001"))
                Parse1001Response(src);
        }
        bool _isinterface;
        public bool IsInterface { get { return _isinterface; } }
        string _name;
        public string Name { get { return _name; } }
        string _version;
        public string Version { get { return _version; } }

        /// <summary>
        /// Fields after the code are separated by '/'. If the first field is four characters ending
        /// in X, the name comes from the third field instead. The version is the second field's
        /// first two digits without leading zeros, a dot, then the next two digits, so "0312"
        /// becomes "3.12".
        /// </summary>
        private void Parse1001Response(string src)
        {
            string[] items = src.Substring(4).Split(new char[] { '/' });
            if (items[0].Substring(3) == "X")
                _name = items[2];
            else
                _name = items[0];
            _version = items[1].Substring(0, 2).TrimStart(new char[] { '0' }) + "." + items[1].Substring(2, 2);
            _isinterface = false;
        }

        /// <summary>
        /// Name and version are taken verbatim. The third field, if there is one, marks an
        /// interface when it contains INTF.
        /// </summary>
        private void Parse102DResponse(string src)
        {
            string[] items = src.Substring(4).Split(new char[] { '/' });
            _name = items[0];
            _version = items[1];
            if (items.Length > 2)
            {
                _isinterface = items[2].Contains("INTF");
            }
            else
                _isinterface = false;
        }
        public override string ToString()
        {
            return Name + " (v" + _version + ")";
        }
    }
}
