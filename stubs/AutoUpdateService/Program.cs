// Stand-in for the identity service and the notification web service that
// Velnorel.AutoUpdate.ApiClient.Library calls. It is not the real service: it serves one JSON data
// file on 127.0.0.1, issues bearer tokens for the client id and secret named in that file
// (OAuth2 client credentials), and keeps dismissals in memory while it runs.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace AutoUpdateService
{
    public class Program
    {
        private readonly JObject data;
        private readonly HttpListener listener = new HttpListener();
        private readonly HashSet<string> tokens = new HashSet<string>();
        private readonly HashSet<string> dismissed = new HashSet<string>();

        public Program(int port, string dataFile)
        {
            data = JObject.Parse(File.ReadAllText(dataFile));
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
        }

        public static void Main(string[] args)
        {
            var port = args.Length > 0 ? int.Parse(args[0]) : 5080;
            var dataFile = args.Length > 1 ? args[1] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "notifications.json");
            new Program(port, dataFile).Start();
            Console.WriteLine("Listening on http://127.0.0.1:{0}/ with {1}", port, dataFile);
            Thread.Sleep(Timeout.Infinite);
        }

        public void Start()
        {
            listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public void Stop()
        {
            listener.Close();
        }

        private void Serve()
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try { context = listener.GetContext(); }
                catch (HttpListenerException) { return; }
                catch (ObjectDisposedException) { return; }
                try { Handle(context); }
                catch (Exception ex) { Reply(context, 500, new JObject { ["error"] = ex.Message }); }
            }
        }

        private void Handle(HttpListenerContext context)
        {
            var request = context.Request;
            var path = request.Url.AbsolutePath.TrimEnd('/');
            var body = new StreamReader(request.InputStream, Encoding.UTF8).ReadToEnd();

            if (path == "/connect/token" && request.HttpMethod == "POST")
            {
                var form = System.Web.HttpUtility.ParseQueryString(body);
                if (form["grant_type"] != "client_credentials" || form["client_id"] != (string)data["clientId"] || form["client_secret"] != (string)data["clientSecret"])
                {
                    Reply(context, 400, new JObject { ["error"] = "invalid_client" });
                    return;
                }
                var token = Guid.NewGuid().ToString("N");
                lock (tokens) tokens.Add(token);
                // An OAuth2 client may treat the token as spent after expires_in seconds, but this
                // stub never drops a token, so it is accepted until the process stops.
                Reply(context, 200, new JObject { ["access_token"] = token, ["token_type"] = "Bearer", ["expires_in"] = 3600 });
                return;
            }

            var authorization = request.Headers["Authorization"] ?? string.Empty;
            bool known;
            // Only the exact prefix "Bearer " counts here, while HTTP treats the scheme name as
            // case-insensitive, so a standard server would also take "bearer ".
            lock (tokens) known = authorization.StartsWith("Bearer ") && tokens.Contains(authorization.Substring(7));
            if (!known)
            {
                Reply(context, 401, new JObject { ["error"] = "invalid_token" });
                return;
            }

            if (path == "/api/notifications/active" && request.HttpMethod == "GET")
            {
                var query = request.QueryString;
                var reply = Validate(new[] { "applicationCode", "licenseUniqueId", "username" }, name => query[name]);
                if (reply == null)
                {
                    var active = data["notifications"].Where(n => (string)n["ApplicationCode"] == query["applicationCode"]
                        && !IsDismissed((int)n["NotificationId"], query["licenseUniqueId"], query["username"]));
                    reply = new JObject { ["Success"] = true, ["Result"] = new JArray(active) };
                }
                Reply(context, 200, reply);
                return;
            }

            if (path == "/api/notifications/dismiss" && request.HttpMethod == "POST")
            {
                var args = JObject.Parse(body);
                var reply = Validate(new[] { "licenseUniqueId", "username" }, name => (string)args[name]);
                if (reply == null)
                {
                    var id = (int)args["notificationId"];
                    if (!data["notifications"].Any(n => (int)n["NotificationId"] == id))
                    {
                        reply = new JObject { ["Success"] = false, ["ErrorMessage"] = "Unknown notification id " + id + "." };
                    }
                    else
                    {
                        lock (dismissed) dismissed.Add(DismissKey(id, (string)args["licenseUniqueId"], (string)args["username"]));
                        reply = new JObject { ["Success"] = true };
                    }
                }
                Reply(context, 200, reply);
                return;
            }

            Reply(context, 404, new JObject { ["error"] = "not found" });
        }

        private static JObject Validate(string[] names, Func<string, string> valueOf)
        {
            var errors = names.Where(name => string.IsNullOrWhiteSpace(valueOf(name)))
                .Select(name => new JObject { ["PropertyName"] = name, ["ErrorMessage"] = name + " is required." }).ToList();
            if (errors.Count == 0) return null;
            return new JObject { ["Success"] = false, ["ErrorMessage"] = "Validation failed.", ["ValidationErrors"] = new JArray(errors) };
        }

        private bool IsDismissed(int id, string license, string user)
        {
            lock (dismissed) return dismissed.Contains(DismissKey(id, license, user));
        }

        private static string DismissKey(int id, string license, string user)
        {
            return id + "|" + license + "|" + user;
        }

        private static void Reply(HttpListenerContext context, int status, JObject body)
        {
            var bytes = Encoding.UTF8.GetBytes(body.ToString(Formatting.None));
            context.Response.StatusCode = status;
            context.Response.ContentType = "application/json";
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            context.Response.Close();
        }
    }
}
