namespace Quabera {
    /// <summary>
    /// Key of a system setting, as sent by SystemControl.RequestSystemSetting
    /// </summary>
    public enum GlobalSetting : byte {
    }
}
