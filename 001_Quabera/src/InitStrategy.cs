/*
 * Byte-coded strategy values; Auto and PresetConfig are aliases sharing values of Default and
 * AssumeSelected.
 */
namespace Quabera {
    public enum InitStrategy : byte {
        Default = 0x00,
        AssumeSelected = 0x01,
        VerifySelected = 0x02,
        DetectCurrent = 0x03,
        NegotiateSelected = 0x04,
        FindFastest = 0x05,
        Auto = Default,
        PresetConfig = AssumeSelected
    }
}
