namespace Quabera
{
    /// <summary>
    /// Standardized error of a STX/ETX runtime exception
    /// </summary>
    public enum StxEtxError : byte {
        /// <summary>
        /// Unspecified error
        /// </summary>
        UnspecifiedError = 0x00,
        /// <summary>
        /// Common system error
        /// </summary>
        CommonSystemError = 0x01,
        /// <summary>
        /// Invalid function number
        /// </summary>
        InvalidFunctionNumber = 0x02,
        /// <summary>
        /// Function not supported
        /// </summary>
        FunctionNotSupported = 0x03,
        /// <summary>
        /// Syntax error in parameter
        /// </summary>
        SyntaxErrorInParameter = 0x04,
        /// <summary>
        /// Invalid parameter value
        /// </summary>
        InvalidParameterValue = 0x05,
        /// <summary>
        /// No log data available
        /// </summary>
        NoLogDataAvailable = 0x06,
        /// <summary>
        /// Device not ready
        /// </summary>
        DeviceNotReady = 0x08,
        /// <summary>
        /// Buffer overflow
        /// </summary>
        BufferOverflow = 0x09,
        /// <summary>
        /// Tag write/read error
        /// </summary>
        TagWriteReadError = 0x10,
        /// <summary>
        /// Password error
        /// </summary>
        PasswordError = 0x11,
        /// <summary>
        /// Error executing function
        /// </summary>
        ErrorExecutingFunction = 0x12,
        /// <summary>
        /// Antenna error
        /// </summary>
        AntennaError = 0x13,
        /// <summary>
        /// System overheat
        /// </summary>
        SystemOverheat = 0x14,
    }
}
