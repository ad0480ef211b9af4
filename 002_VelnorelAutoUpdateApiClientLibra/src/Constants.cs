/*
 * Holds default service addresses and client credential strings as public static fields rather
 * than constants, so any caller can reassign them at runtime and every later reader in the process
 * sees the new value. Each address ends with a trailing slash.
 */
namespace Velnorel.AutoUpdate.ApiClient.Library
{
    public static class Constants
    {
        public static class ApiDefaults
        {
            public static string VPTCloudIdentityWebServicesUri = @"https://login.service.example/";
            public static string VPTCloudNotificationWebServicesUri = @"https://notifications.service.example/";
            public static string VPTCloudNotificationWebServicesClientId = @"<NOTIFICATION_CLIENT_ID>";
            public static string VPTCloudNotificationWebServicesClientSecret = @"<NOTIFICATION_CLIENT_SECRET>";
            public static string VPTCloudAutoUpdateWebServicesUri = @"https://updates.service.example/";
            public static string VPTAutoUpdateClientId = @"<AUTO_UPDATE_CLIENT_ID>";
            public static string VPTAutoUpdateClientSecret = @"<AUTO_UPDATE_CLIENT_SECRET>";
        }
    }
}
