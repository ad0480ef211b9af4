/*
 * Names the envelope whose Result is the sequence of active notifications.
 */
using System.Collections.Generic;

namespace Velnorel.AutoUpdate.ApiClient.Library.Models
{
    public class GetActiveApplicationNotificationsQueryResponse : AbstractPayloadResponse<IEnumerable<ApplicationNotification>>
    { 
    }

}
