namespace Quabera
{
    /// <summary>
    /// Defines behavior of GEN2 commands which performs on a specific GEN2 tag
    /// </summary>
    public enum AddressMode : byte
    {
        /// <summary>
        /// Command performs on each tag of the inventory block
        /// </summary>
        NonAddressed = 0,
        /// <summary>
        /// Command performs on a specific tag by its EPC
        /// </summary>
        Addressed,
        Selected
    }
}
