/*
 * Serial-port transport for Reader. The port opens at construction and is set to 9600 baud, no
 * parity and one stop bit with DTR raised. Each Connection member forwards to the SerialPort.
 */
using System.IO.Ports;
namespace Quabera
{
    class SerialConnection : Connection
    {
        SerialPort _port;

        internal SerialConnection(string portname)
        {
            _port = new SerialPort(portname);
            _port.Open();
            _port.DtrEnable = true;
            _port.BaudRate = 9600;
            _port.Parity = Parity.None;
            _port.StopBits = StopBits.One;
        }

        public override bool IsOpen { get { return _port.IsOpen; } }
        public override bool CanNegotiate { get { return true; } }
        /// <summary>
        /// Read timeout in milliseconds. It bounds the ReadTo and ReadChar calls that Reader uses
        /// to collect a reply.
        /// </summary>
        public override int Timeout
        {
            get
            {
                return _port.ReadTimeout;
            }
            set
            {
                _port.ReadTimeout = value;
            }
        }
        public override void Open()
        {
            _port.Open();
        }

        public override void Close()
        {
            _port.Close();
        }

        public override void Write(string src)
        {
            _port.Write(src);
        }

        public override string ReadTo(string stop)
        {
            return _port.ReadTo(stop);
        }

        public override char ReadChar()
        {
            // The port returns an int, which is narrowed here to a char.
            return (char)_port.ReadChar();
        }

    }
}
