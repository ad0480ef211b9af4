/*
 * Declares the client's two asynchronous calls: fetching active notifications for an application,
 * license, version and user, and dismissing one notification by id.
 */
using System.Threading.Tasks;
using Velnorel.AutoUpdate.ApiClient.Library.Models;

namespace Velnorel.AutoUpdate.ApiClient.Library
{
    public interface IVelnorelAutoUpdateApiClient
    {
        Task<GetActiveApplicationNotificationsQueryResponse> GetActiveApplicationNotifications(string applicationCode, string licenseUniqueId, string applicationVersionNumber, string username);

        Task<DismissNotificationResponse> DismissNotification(int notificationId, string licenseUniqueId, string username);
    }
}
