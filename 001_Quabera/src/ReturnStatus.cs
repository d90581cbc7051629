/*
 * Twelve one-byte status codes for RFID requests, numbered consecutively from OK at 0x00 through
 * VerError at 0x0B, with no gaps.
 */
namespace Quabera {
    /// <summary>
    /// Standardized return status of RFID request
    /// </summary>
    public enum ReturnStatus : byte {
        OK = 0x00,
        NoLabel = 0x01,
        CrcError = 0x02,
        WeakCollision = 0x03,
        NoActOk = 0x04,
        WrongSnr = 0x05,
        Protected = 0x06,
        Failes = 0x07,
        NoBlock = 0x08,
        CmdError = 0x09,
        GenError = 0x0a,
        VerError = 0x0b
    }
}
