namespace Quabera
{
    /// <summary>
    /// RFID memory bank to write/read from
    /// </summary>
    public enum Gen2Bank : byte
    {
        Reserved = 0,
        Epc = 1,
        Tid = 2,
        User = 3,
    };
}
