/*
 * Carries one notification from the update service and derives display values from its raw fields:
 * Uri objects built on demand from the URL strings, flags telling whether each URL is present, and
 * a relative age text computed from CreatedDate against the local clock. Nothing is cached, so
 * each read rebuilds its value.
 */
using System;

namespace Velnorel.AutoUpdate.ApiClient.Library.Models
{
    public class ApplicationNotification
    {
        public int ApplicationId { get; set; }
        public int NotificationId { get; set; }
        public DateTimeOffset CreatedDate { get; set; }
        public string NotifyText { get; set; }
        public string NotificationTypeFixedName { get; set; }
        public string  DownloadURL { get; set; }
        public string ReleaseNotesURL { get; set; }
        public string DetailsURL { get; set; }
        public string VersionNumber { get; set; }
        public string ReleaseDescription { get; set; }
        public DateTime? ReleaseDate { get; set; }
        public int? CalculatedReleaseVersion { get; set; }



        /// <summary>
        /// Returns null for a null, empty or whitespace DetailsURL; otherwise the Uri constructor
        /// parses it and throws UriFormatException for a relative or malformed string, so callers
        /// can check HasDetailsURL first to avoid the null case.
        /// </summary>
        public Uri DetailsUri
        {
            get
            {
                if (!String.IsNullOrWhiteSpace(DetailsURL))
                {
                    return new Uri(DetailsURL);
                }
                else
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Same rule as DetailsUri: null when DownloadURL is blank, otherwise parsed again on every
        /// read.
        /// </summary>
        public Uri DownloadUri
        {
            get
            {
                if (!String.IsNullOrWhiteSpace(DownloadURL))
                {
                    return new Uri(DownloadURL);
                }
                else
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Same rule again, applied to ReleaseNotesURL.
        /// </summary>
        public Uri ReleaseNotesUri
        {
            get
            {
                if (!String.IsNullOrWhiteSpace(ReleaseNotesURL))
                {
                    return new Uri(ReleaseNotesURL);
                }
                else
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Uses the same whitespace test as ReleaseNotesUri, so true means that getter returns a
        /// Uri rather than null.
        /// </summary>
        public bool HasReleaseNotesURL
        {
            get
            {
                return !String.IsNullOrWhiteSpace(ReleaseNotesURL);
            }
        }

        public bool HasDownloadURL
        {
            get
            {
                return !String.IsNullOrWhiteSpace(DownloadURL);
            }
        }

        public bool HasDetailsURL
        {
            get
            {
                return !String.IsNullOrWhiteSpace(DetailsURL);
            }
        }

        /// <summary>
        /// Picks minutes below one hour, hours below one day, and days otherwise. Math.Round uses
        /// banker's rounding, so 2.5 rounds to 2. The unit is singular only for a rounded value of
        /// 1. Examples: 45 minutes gives "45 minutes ago", 1.6 hours gives "2 hours ago" and 3.6
        /// hours gives "4 hours ago".
        /// </summary>
        public string NotificationAgingString
        {
            get
            {
                // LocalDateTime converts the stored offset time to local time before subtracting,
                // so the age is right whichever offset the service sent; a CreatedDate in the
                // future gives a negative span that falls into the minutes branch.
                TimeSpan notificationAge = DateTime.Now.Subtract(CreatedDate.LocalDateTime);

                // The branch is chosen on the unrounded value, so 59.7 minutes stays here and
                // prints "60 minutes ago", and 23.8 hours prints "24 hours ago".
                if (notificationAge.TotalMinutes < 60)
                {
                    if (Math.Round(notificationAge.TotalMinutes, 0) != 1)
                    {
                        return String.Format("{0} minutes ago", Math.Round(notificationAge.TotalMinutes, 0));
                    }
                    else
                    { 
                        return String.Format("{0} minute ago", Math.Round(notificationAge.TotalMinutes, 0));
                    }
                }
                else if (notificationAge.TotalHours < 24)
                {
                    if (Math.Round(notificationAge.TotalHours, 0) != 1)
                    {
                        return String.Format("{0} hours ago", Math.Round(notificationAge.TotalHours, 0));
                    }
                    else
                    {
                        return String.Format("{0} hour ago", Math.Round(notificationAge.TotalHours, 0));
                    }
                }
                else
                {
                    if (Math.Round(notificationAge.TotalDays, 0) != 1)
                    {
                        return String.Format("{0} days ago", Math.Round(notificationAge.TotalDays, 0));
                    }
                    else 
                    {
                        return String.Format("{0} day ago", Math.Round(notificationAge.TotalDays, 0));
                    }
                }
            }
        }
    }
}
