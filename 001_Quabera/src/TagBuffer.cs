using System;

namespace Quabera {
    /// <summary>
    /// Internal buffer for tag reflections of a reader.
    /// </summary>
    public class TagBuffer {
        private Reader _reader;

        internal TagBuffer(Reader reader) {
            _reader = reader;
        }

        /// <summary>
        /// Reads a buffer item.
        /// </summary>
        /// <param name="index">Index of the item, starts with 0.</param>
        /// <exception cref="StxEtxException">Thrown if an error occurred during the request.</exception>
        /// <returns>Buffer item</returns>
        public string ReadItem(ushort index) {
            return _reader.StxEtxRequest("1070" + index.ToString("X4")).Substring(4);
        }

        /// <summary>
        /// Adds an item to the buffer.
        /// </summary>
        /// <param name="type">Type: see our protocol documentation.</param>
        /// <param name="data">Data as hex string.</param>
        /// <exception cref="StxEtxException">Thrown if an error occurred during the request.</exception>
        public void AddItem(byte type, string data) {
            _reader.StxEtxRequest("1071" + type.ToString("X2") + data);
        }

        /// <summary>
        /// Gets how many items are in the buffer.
        /// </summary>
        /// <exception cref="StxEtxException">Thrown if an error occurred during the request.</exception>
        /// <returns>Count</returns>
        public ushort GetItemCount() {
            return UInt16.Parse(_reader.StxEtxRequest("1072").Substring(4), System.Globalization.NumberStyles.HexNumber);
        }
        
        /// <summary>
        /// Clears the buffer.
        /// </summary>
        /// <exception cref="StxEtxException">Thrown if an error occurred during the request.</exception>
        public void Clear() {
            _reader.StxEtxRequest("1073");
        }

        /// <summary>
        /// Sets a filter (which items are buffered).
        /// </summary>
        /// <param name="filter">Filter value.</param>
        /// <exception cref="StxEtxException">Thrown if an error occurred during the request.</exception>
        public void SetFilter(byte filter) {
            _reader.StxEtxRequest("1075" + filter.ToString("X2"));
        }

        public void Recover() {
            _reader.StxEtxRequest("E008");
        }

        public void Freeze() {
            _reader.StxEtxRequest("E009");
        }
    }
}
