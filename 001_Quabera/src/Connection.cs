/*
 * Abstract transport that Reader writes framed command strings to and reads replies from, reading
 * up to a stop string and then a single character. Create picks the concrete transport from the
 * destination string and the running platform.
 */
using System;
namespace Quabera
{
    abstract class Connection
    {

        public abstract bool IsOpen { get; }
        public abstract bool CanNegotiate { get; }
        public abstract int Timeout { get; set; }
        public abstract void Open();
        public abstract void Close();
        public abstract void Write(string src);
        public abstract string ReadTo(string stop);
        public abstract char ReadChar();
        protected Connection()
        {
        }
        internal static Connection Create(string dst)
        {
            PlatformID p = Environment.OSVersion.Platform;

            // Serial is chosen only when the name fits the platform. For example, "com3" on
            // Windows NT gives a serial port, but the same name on Unix falls through to
            // TcpConnection.
            if (dst.ToUpper().StartsWith("COM") && p == PlatformID.Win32NT)
            {
                return new SerialConnection(dst);            
            }
            else if (dst.StartsWith("/dev/tty") && p == PlatformID.Unix)
            {
                return new SerialConnection(dst);
            }
            else
            {
                // externe serielle Schnittstelle über Netzwerk
                // dst muss sein im Format: <ip>:<port>
                return new TcpConnection(dst);
            }
        }
    }
}
