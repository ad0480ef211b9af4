namespace ZALNOVIO.Licensing.Library
{
    public static class LicenseConstants
    {
        /// <summary>Licence modules that can be enabled for a monitored computer, stored by name.</summary>
        public enum LicenseModuleFixedName
        {
            SQLServerMonitoring,
            WMIMonitoring
        }
    }
}
