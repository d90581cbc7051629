/*
 * Implements Connection over a TCP socket, connecting in the constructor to a "host" or
 * "host:port" target with port 2101 as the fallback. Text goes out as ASCII bytes and comes back
 * one byte at a time, each byte cast to a char. Timeout sets the stream's read timeout, so it
 * needs an open stream.
 */
using System.IO;
using System.Text;
using System.Net.Sockets;

namespace Quabera {
    class TcpConnection : Connection {
        const ushort DEFAULT_PORT = 2101;
        TcpClient _client;
        NetworkStream _stream;
        string _hostname;
        int _dstport = DEFAULT_PORT;

        internal TcpConnection(string dst) : base() {
            // Only the first two parts are used; a non-numeric port makes int.Parse throw before
            // any connection is tried.
            string[] target = dst.Split(':');
            _hostname = target[0];
            if (target.Length > 1)
                _dstport = int.Parse(target[1]);
            Open();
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
            _client = new TcpClient(_hostname, _dstport);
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
            // Drops the terminator: stop "\r" reading "AB\r" returns "AB"; only stop[0] is
            // compared.
            return result.Substring(0, result.Length - 1);
        }

        public override char ReadChar() {
            int byt = _stream.ReadByte();
            // ReadByte returns -1 once the peer closes the stream.
            if (byt < 0)
                throw new EndOfStreamException();
            return (char)byt;
        }
    }
}
