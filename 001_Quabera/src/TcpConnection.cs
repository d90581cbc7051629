using System.Text;
using System.Net.Sockets;

namespace Quabera {
    class TcpConnection : Connection {
        const ushort _port = 2101;
        TcpClient _client;
        NetworkStream _stream;
        string _name;

        internal TcpConnection(string hostname) : base() {
            _client = new TcpClient(hostname, _port);
            _name = hostname;
            _stream = _client.GetStream();
        }

        public override bool IsOpen {
            get {
                return _client.Client.Connected;
            }
        }

        public override bool CanNegotiate {
            get {
                return false;
            }
        }

        public override int Timeout {
            get {
                return _stream.ReadTimeout;
            }

            set {
                _stream.ReadTimeout = value;
            }
        }

        public override void Open() {
            _client.Connect(_name, _port);
            _stream = _client.GetStream();
        }

        public override void Close() {
            _stream.Close();
            _client.Close();
        }

        public override void Write(string src) {
            byte[] buf = Encoding.ASCII.GetBytes(src);
            _stream.Write(buf, 0, buf.Length);
        }

        public override string ReadTo(string stop) {
            char byt;
            string result = "";
            do {
                byt = this.ReadChar();
                result += byt;
            } while (byt != stop[0]);
            return result.Substring(0, result.Length - 1);
        }

        public override char ReadChar() {
            return (char)_stream.ReadByte();
        }
    }
}
