/*
 * Holds a UID as a byte array built from a hex string, two digits per byte, or taken as a given
 * array without copying; it prints back as uppercase hex and converts to a long.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Quabera {
    public class Uid : IEnumerable {
        private byte[] data;

        public Uid (string uid) {
            // An odd length cannot split into byte pairs, so it is rejected before parsing.
            if ((uid.Length & 1) == 1) {
                throw new FormatException();
            }
            data = new byte[uid.Length / 2];
            for (int i = 0; i < uid.Length; i += 2) {
                data[i / 2] = byte.Parse(uid.Substring(i, 2), System.Globalization.NumberStyles.HexNumber);
            }
        }

        public Uid (byte[] uid) {
            data = uid;
        }

        public override string ToString() {
            StringBuilder builder = new StringBuilder();
            foreach (var value in data) {
                builder.Append(value.ToString("X2"));
            }
            return builder.ToString();
        }

        public byte this[int index] {
            get {
                return data[index];
            }
        }

        public static explicit operator long (Uid uid) {
            // Folds bytes most significant first: bytes 01 02 give 1*256+2 = 258; only eight bytes
            // fit in a long.
            long result = 0;
            foreach (byte value in uid) {
                result = result * 256 + value;
            }
            return result;
        }

        public IEnumerator GetEnumerator() {
            return data.GetEnumerator();
        }
    }
}
