/*
 * Reader configuration commands, each sent as one StxEtxRequest. The exception is Suspend, which
 * sends a bare ESC and waits 250 ms without reading a reply.
 */
namespace Quabera
{
    public class SmartRead
    {
        private Reader _reader;
        internal SmartRead(Reader reader)
        {
            _reader = reader;
        }

        public string GetConfiguration()
        {
            return _reader.StxEtxRequest("1068").Substring(4);
        }
        /// <summary>
        /// Sends src in pieces of up to 64 characters, each with its offset and length as four hex
        /// digits. For example, 150 characters go as (0000,0040), (0040,0040) and (0080,0016). An
        /// empty string sends nothing.
        /// </summary>
        public void SetConfiguration(string src)
        {
            ushort index = 0;
            ushort chunklength = 64;
            while (index < src.Length)
            {
                if (index + chunklength > src.Length)
                {
                    chunklength = (ushort)(src.Length - index);
                }
                _reader.StxEtxRequest("1069" + index.ToString("X4") + chunklength.ToString("X4") + src.Substring(index, chunklength));
                index += chunklength;
            }
        }

        public void Suspend()
        {
            _reader.StxEtxEsc();
        }
        public void Resume()
        {
            _reader.StxEtxRequest("1074");
        }
        public string QueryConfiguration()
        {
            return _reader.StxEtxRequest("1076").Substring(4);
        }
        public string SwitchConfiguration(string name)
        {
            return _reader.StxEtxRequest("1077" + name).Substring(4);
        }
        
    }
}
