/*
 * Dismiss response carrying only the inherited success, error and validation fields.
 */
namespace Velnorel.AutoUpdate.ApiClient.Library.Models
{
    public class DismissNotificationResponse : AbstractPayloadResponse
    {
    }
}
