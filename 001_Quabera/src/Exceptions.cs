/*
 * Exception types raised by Reader's request handling. They cover a SYN-prefixed error reply, a
 * missing ACK, a nonzero XOR checksum over the received frame, and an echoed function code that
 * differs from the request.
 */
using System;

namespace Quabera
{
    public class StxEtxException : ApplicationException
    {
        /// <summary>
        /// Error code read from two hex digits of the SYN reply. Its enum name also serves as the
        /// exception message.
        /// </summary>
        StxEtxError _code;
        internal StxEtxException(StxEtxError code)
            : base(code.ToString())
        {
            _code = code;
        }
        internal StxEtxException()
            : base(StxEtxError.UnspecifiedError.ToString())
        {
            _code = StxEtxError.UnspecifiedError;
        }
        public StxEtxError Code { get { return _code; } }   

    }
    public class StxEtxChecksumException : ApplicationException
    {
        public StxEtxChecksumException()
        { }
    }
    public class StxEtxFramingException : ApplicationException
    {
        public StxEtxFramingException()
        { }
    }
    public class StxEtxFunctionMismatchException : ApplicationException
    {
        public StxEtxFunctionMismatchException()
        { }
    }
}
