/*
 * Integration tests start a local update service on a random port, loaded from a notifications
 * file, and point the client's identity and notification endpoints at it. They then check listing,
 * per-user dismissal, argument validation and a rejected client secret. The unit tests check the
 * notification model's aging text and its URI getters. xUnit builds a new ApiClientTests for each
 * test, so each test gets its own service, which Dispose stops.
 */
using System;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Threading.Tasks;
using Velnorel.AutoUpdate.ApiClient.Library;
using Velnorel.AutoUpdate.ApiClient.Library.Models;
using Xunit;

public class ApiClientTests : IDisposable
{
    private const string Suite = AutoUpdateApiClientConstants.ApplicationCodes.VelnorelPerformanceSuite;
    private readonly AutoUpdateService.Program service;
    private readonly VelnorelAutoUpdateApiClient client = new VelnorelAutoUpdateApiClient();

    public ApiClientTests()
    {
        // Next excludes its upper bound, so the port falls between 20000 and 39999.
        var port = new Random().Next(20000, 40000);
        service = new AutoUpdateService.Program(port, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "notifications.json"));
        service.Start();
        // These defaults are static and shared by every client, so each constructor overwrites
        // them to reach its own service.
        Constants.ApiDefaults.VPTCloudIdentityWebServicesUri = "http://127.0.0.1:" + port + "/";
        Constants.ApiDefaults.VPTCloudNotificationWebServicesUri = "http://127.0.0.1:" + port + "/";
    }

    public void Dispose()
    {
        service.Stop();
    }

    [Fact]
    public async Task ListsTheActiveNotificationsOfAnApplication()
    {
        var reply = await client.GetActiveApplicationNotifications(Suite, "LIC-1", "5.1", "ann");

        Assert.True(reply.Success);
        Assert.Equal(new[] { 101, 102 }, reply.Result.Select(n => n.NotificationId));
        Assert.Equal(new Uri("https://downloads.service.example/suite/5.2/setup.exe"), reply.Result.First().DownloadUri);
    }

    [Fact]
    public async Task DismissedNotificationIsLeftOutForThatLicenceAndUserOnly()
    {
        var dismissed = await client.DismissNotification(101, "LIC-1", "ann");

        Assert.True(dismissed.Success);
        // A null version still lists notifications. The same licence under another user still sees
        // 101, which shows dismissal is keyed by licence and user together.
        Assert.Equal(new[] { 102 }, (await client.GetActiveApplicationNotifications(Suite, "LIC-1", null, "ann")).Result.Select(n => n.NotificationId));
        Assert.Equal(new[] { 101, 102 }, (await client.GetActiveApplicationNotifications(Suite, "LIC-1", null, "bob")).Result.Select(n => n.NotificationId));
    }

    [Fact]
    public async Task BlankArgumentsComeBackAsValidationErrors()
    {
        var reply = await client.GetActiveApplicationNotifications("", "LIC-1", null, " ");

        Assert.False(reply.Success);
        Assert.Null(reply.Result);
        // The empty string and the whitespace username both count as blank, and the errors come
        // back in parameter order.
        Assert.Equal(new[] { "applicationCode", "username" }, reply.ValidationErrors.Select(e => e.PropertyName));
    }

    [Fact]
    public async Task DismissingAnUnknownIdFailsWithAMessage()
    {
        var reply = await client.DismissNotification(999, "LIC-1", "ann");

        Assert.False(reply.Success);
        Assert.Contains("999", reply.ErrorMessage);
    }

    [Fact]
    public async Task AWrongClientSecretGetsNoToken()
    {
        var secret = Constants.ApiDefaults.VPTCloudNotificationWebServicesClientSecret;
        Constants.ApiDefaults.VPTCloudNotificationWebServicesClientSecret = "wrong";
        try
        {
            await Assert.ThrowsAsync<HttpRequestException>(() => client.DismissNotification(101, "LIC-1", "ann"));
        }
        finally
        {
            // The secret is static, so it is restored in finally to keep it from leaking into
            // tests that run later.
            Constants.ApiDefaults.VPTCloudNotificationWebServicesClientSecret = secret;
        }
    }
}

public class ApplicationNotificationTests
{
    [Theory]
    [InlineData(1, "1 minute ago")]
    [InlineData(45, "45 minutes ago")]
    [InlineData(90, "2 hours ago")]
    [InlineData(216, "4 hours ago")]
    [InlineData(1500, "1 day ago")]
    [InlineData(4320, "3 days ago")]
    public void AgingTextPicksTheUnitAndItsSingularForm(int minutesOld, string expected)
    {
        // The extra second keeps the age just past the whole minute count. The expected text
        // implies rounding to the nearest unit: 90 minutes is 1.5 hours and reads "2 hours", and
        // 1500 minutes is about 1.04 days and reads "1 day".
        var notification = new ApplicationNotification { CreatedDate = DateTimeOffset.Now.AddMinutes(-minutesOld).AddSeconds(-1) };

        Assert.Equal(expected, notification.NotificationAgingString);
    }

    [Fact]
    public void UriGettersGiveNullOnBlankAndThrowOnMalformedText()
    {
        // A blank text gives a null Uri, while malformed text throws only when its getter is read.
        var notification = new ApplicationNotification { DownloadURL = " ", DetailsURL = "not a uri", ReleaseNotesURL = "https://x.example/notes" };

        Assert.Null(notification.DownloadUri);
        Assert.False(notification.HasDownloadURL);
        Assert.Throws<UriFormatException>(() => notification.DetailsUri);
        Assert.Equal("https://x.example/notes", notification.ReleaseNotesUri.ToString());
    }
}
