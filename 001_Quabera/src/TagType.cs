using System;

namespace Quabera {
    /// <summary>
    /// Specifies a tag/table of a tag
    /// </summary>
    [Flags]
    public enum TagType : uint {
        Pcf7930 = 0x01,
        Hitag1 = 0x02,
        Unique = 0x04,
        Titan = 0x08,
        Hitag2 = 0x80,
        ICode = 0x200,
        Iso15693 = 0x800,
        Iso11784 = 0x1000,
        EpcGen2 = 0x40000
    }
}
