/*
 * Calls the notification service over one shared HttpClient. Each public call builds a request
 * against VPTCloudNotificationWebServicesUri, and SendAsync first fetches a fresh bearer token
 * from the identity service's connect/token endpoint with the client-credentials grant, then sends
 * the request and deserializes the JSON body into the response type. No token is reused between
 * calls, so every call costs two HTTP round trips. A failed token or notification request surfaces
 * as HttpRequestException.
 */
using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using System.Threading.Tasks;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Velnorel.AutoUpdate.ApiClient.Library.Models;

namespace Velnorel.AutoUpdate.ApiClient.Library
{
    /// <summary>
    /// Client of the notification service. Each call takes a bearer token from the identity service
    /// (OAuth2 client credentials) and reads the addresses from Constants.ApiDefaults at call time.
    /// </summary>
    public class VelnorelAutoUpdateApiClient : VelnorelAutoUpdateApiClientBase, IVelnorelAutoUpdateApiClient
    {
        /// <summary>
        /// One client serves all instances and calls; only per-request headers are set, never its
        /// default headers.
        /// </summary>
        private static readonly HttpClient http = new HttpClient();

        public async Task<GetActiveApplicationNotificationsQueryResponse> GetActiveApplicationNotifications(string applicationCode, string licenseUniqueId, string applicationVersionNumber, string username)
        {
            // Null arguments become empty values, so all four parameters are always in the query
            // string; for example a null version gives "applicationVersionNumber=&username=...".
            var query = "api/notifications/active?applicationCode=" + Uri.EscapeDataString(applicationCode ?? string.Empty)
                + "&licenseUniqueId=" + Uri.EscapeDataString(licenseUniqueId ?? string.Empty)
                + "&applicationVersionNumber=" + Uri.EscapeDataString(applicationVersionNumber ?? string.Empty)
                + "&username=" + Uri.EscapeDataString(username ?? string.Empty);
            return await SendAsync<GetActiveApplicationNotificationsQueryResponse>(new HttpRequestMessage(HttpMethod.Get, NotificationUri(query)));
        }

        public async Task<DismissNotificationResponse> DismissNotification(int notificationId, string licenseUniqueId, string username)
        {
            // The anonymous type's property names give the JSON keys notificationId,
            // licenseUniqueId and username.
            var body = JsonConvert.SerializeObject(new { notificationId, licenseUniqueId, username });
            var request = new HttpRequestMessage(HttpMethod.Post, NotificationUri("api/notifications/dismiss"))
            {
                Content = new StringContent(body, Encoding.UTF8, "application/json")
            };
            return await SendAsync<DismissNotificationResponse>(request);
        }

        private static Uri NotificationUri(string relative)
        {
            return new Uri(new Uri(Constants.ApiDefaults.VPTCloudNotificationWebServicesUri), relative);
        }

        private static async Task<T> SendAsync<T>(HttpRequestMessage request)
        {
            // The token is fetched before the request is sent, so a failed token request throws
            // and the notification request never goes out.
            request.Headers.Authorization = new AuthenticationHeaderValue("Bearer", await GetTokenAsync());
            using (var response = await http.SendAsync(request))
            {
                var text = await response.Content.ReadAsStringAsync();
                response.EnsureSuccessStatusCode();
                return JsonConvert.DeserializeObject<T>(text);
            }
        }

        private static async Task<string> GetTokenAsync()
        {
            var form = new FormUrlEncodedContent(new Dictionary<string, string>
            {
                { "grant_type", "client_credentials" },
                { "client_id", Constants.ApiDefaults.VPTCloudNotificationWebServicesClientId },
                { "client_secret", Constants.ApiDefaults.VPTCloudNotificationWebServicesClientSecret }
            });
            var tokenUri = new Uri(new Uri(Constants.ApiDefaults.VPTCloudIdentityWebServicesUri), "connect/token");
            using (var response = await http.PostAsync(tokenUri, form))
            {
                var text = await response.Content.ReadAsStringAsync();
                if (!response.IsSuccessStatusCode)
                {
                    // The message carries the numeric status and the identity service's reply
                    // text.
                    throw new HttpRequestException("Token request failed (" + (int)response.StatusCode + "): " + text);
                }
                // The token is the access_token property of the JSON reply; a body that is not a
                // JSON object makes JObject.Parse throw.
                return (string)JObject.Parse(text)["access_token"];
            }
        }
    }
}
