/*
 * Points both service addresses at the one address given, then, when a fifth argument is present,
 * dismisses that notification before listing the application's active notifications. Results are
 * read synchronously through Result, so a transport or token failure surfaces as an
 * AggregateException rather than the Failed message.
 */
using System;
using Velnorel.AutoUpdate.ApiClient.Library;

// Lists an application's active notifications; given a notification id, dismisses it first.
// Usage: Example.exe <service address> <application code> <licence id> <user> [notification id]
class Program
{
    static int Main(string[] args)
    {
        if (args.Length < 4)
        {
            Console.WriteLine("Usage: Example.exe <service address> <application code> <licence id> <user> [notification id]");
            return 2;
        }
        // The client reads these static addresses at call time, so they must be set before the
        // first call; here one address serves both identity and notifications.
        Constants.ApiDefaults.VPTCloudIdentityWebServicesUri = args[0];
        Constants.ApiDefaults.VPTCloudNotificationWebServicesUri = args[0];
        var client = new VelnorelAutoUpdateApiClient();

        if (args.Length > 4)
        {
            var dismissed = client.DismissNotification(int.Parse(args[4]), args[2], args[3]).Result;
            Console.WriteLine(dismissed.Success ? "Dismissed " + args[4] : "Dismiss failed: " + dismissed.ErrorMessage);
        }

        // The null version number is sent as an empty query value.
        var reply = client.GetActiveApplicationNotifications(args[1], args[2], null, args[3]).Result;
        if (!reply.Success)
        {
            Console.WriteLine("Failed: " + reply.ErrorMessage);
            // ValidationErrors may be null on failure, so an empty array stands in for the loop.
            foreach (var error in reply.ValidationErrors ?? new Velnorel.AutoUpdate.ApiClient.Library.Models.ValidationError[0])
            {
                Console.WriteLine("  {0}: {1}", error.PropertyName, error.ErrorMessage);
            }
            return 1;
        }
        foreach (var n in reply.Result)
        {
            Console.WriteLine("{0}\t{1}\t{2}\t{3}", n.NotificationId, n.NotificationTypeFixedName, n.NotificationAgingString, n.DownloadUri);
        }
        return 0;
    }
}
