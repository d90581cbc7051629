/*
 * Static helpers that report assembly versions, map an AddressMode to a one-letter flag, and pull
 * 16-bit words out of reply text.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Quabera {
    public class Util
    {
        public static string GetAssemblyVersion() {
            return (typeof(Reader)).Assembly.GetName().Version.ToString();
        }

        public static string GetAssemblyVersion (Object obj) {
            return obj.GetType().Assembly.GetName().Version.ToString();
        }

        public static string GetLibraryInfo() {
            // Uses the version of the assembly that defines Reader, not of the caller.
            return "Quabera STX/ETX .NET Library (v" + GetAssemblyVersion() + ")";
        }

        internal static char GetAddressedModeFlag(AddressMode mode) {
            switch (mode) {
                case AddressMode.NonAddressed:
                    return 'n';
                case AddressMode.Addressed:
                    return 'a';
                case AddressMode.Selected:
                    return 's';
                default:
                    // Any value outside the three named modes maps to a space.
                    return ' ';
            }
        }

        internal static UInt16[] ParseWordDataBlocks(string src) {
            List<UInt16> result = new List<UInt16>();
            // Walks two characters at a time: after a "0y" marker the next four hex digits form
            // one word, anything else is skipped; e.g. "0y12AB0y0001" gives 0x12AB and 0x0001.
            while (src.Length > 0) {
                if (src.StartsWith("0y")) {
                    result.Add(UInt16.Parse(src.Substring(2, 4), System.Globalization.NumberStyles.HexNumber));
                    src = src.Substring(6);
                } else {
                    src = src.Substring(2);
                }
            }
            return result.ToArray();
        }
    }
}
