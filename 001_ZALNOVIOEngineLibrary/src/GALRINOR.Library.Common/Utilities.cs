using System.Configuration;

namespace GALRINOR.Library.Common.Config
{
    public static class Utilities
    {
        /// <summary>Command timeout in seconds: appSettings "CommandTimeout", 30 when it is not set.</summary>
        public static int GetCommandTimeoutConfigValue()
        {
            int seconds;
            return int.TryParse(ConfigurationManager.AppSettings["CommandTimeout"], out seconds) ? seconds : 30;
        }
    }
}
