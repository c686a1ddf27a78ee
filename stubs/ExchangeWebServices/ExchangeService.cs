// Stand-in for the Exchange Web Services client library (none is served here), with only what the
// project calls. Its "server" is a folder named by the service URL (a file: URL) holding one plain
// calendar file per mailbox, named by the mailbox's e-mail address. Each line of a calendar file is
// one appointment, its fields separated by tabs:
//
//     id  start  end  subject  location  busy status  sensitivity
//
// start and end are "yyyy-MM-dd HH:mm" (local time), busy status is Free, Tentative, Busy or OOF,
// sensitivity is Normal, Personal, Private or Confidential; empty lines and lines starting with #
// are skipped. Created and modified times are the file's last write time.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace Microsoft.Exchange.WebServices.Data
{
    public enum ExchangeVersion { Exchange2007_SP1 }
    public enum WellKnownFolderName { Calendar }
    public enum Sensitivity { Normal = 0, Personal = 1, Private = 2, Confidential = 3 }
    public enum LegacyFreeBusyStatus { Free = 0, Tentative = 1, Busy = 2, OOF = 3, WorkingElsewhere = 4, NoData = 5 }

    public abstract class ExchangeCredentials { }

    public class WebCredentials : ExchangeCredentials
    {
        public WebCredentials(string username, string password, string domain) { }
    }

    public class Mailbox
    {
        public Mailbox(string smtpAddress) { Address = smtpAddress; }
        public string Address { get; }
    }

    public class FolderId
    {
        public FolderId(WellKnownFolderName folderName, Mailbox mailbox) { Mailbox = mailbox; }
        public Mailbox Mailbox { get; }
    }

    public class CalendarView
    {
        public CalendarView(DateTime startDate, DateTime endDate) { StartDate = startDate; EndDate = endDate; }
        public DateTime StartDate { get; }
        public DateTime EndDate { get; }
    }

    public class ItemId
    {
        readonly string id;
        public ItemId(string id) { this.id = id; }
        public override string ToString() => id;
    }

    public class Appointment
    {
        public ItemId Id { get; internal set; }
        public string Subject { get; internal set; }
        public string Location { get; internal set; }
        public DateTime Start { get; internal set; }
        public DateTime End { get; internal set; }
        public TimeSpan Duration => End - Start;
        public DateTime DateTimeCreated { get; internal set; }
        public DateTime LastModifiedTime { get; internal set; }
        public bool IsRecurring => false;
        public LegacyFreeBusyStatus LegacyFreeBusyStatus { get; internal set; }
        public Sensitivity Sensitivity { get; internal set; }
    }

    public class FindItemsResults<TItem> : IEnumerable<TItem>
    {
        readonly List<TItem> items;
        internal FindItemsResults(IEnumerable<TItem> items) { this.items = items.ToList(); }
        public int TotalCount => items.Count;
        public IEnumerator<TItem> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>An error that the server answered with.</summary>
    public class ServiceResponseException : Exception
    {
        public ServiceResponseException(string message) : base(message) { }
    }

    /// <summary>A request that did not reach the server.</summary>
    public class ServiceRequestException : Exception
    {
        public ServiceRequestException(string message) : base(message) { }
    }

    public class ExchangeService
    {
        public ExchangeService(ExchangeVersion version) { }

        public ExchangeCredentials Credentials { get; set; }
        public Uri Url { get; set; }

        string Folder()
        {
            if (Url == null || !Url.IsFile || !Directory.Exists(Url.LocalPath))
                throw new ServiceRequestException("The request failed. Unable to connect to the remote server");
            return Url.LocalPath;
        }

        /// <summary>The mailbox's appointments that overlap the view's window, in start order.</summary>
        public FindItemsResults<Appointment> FindAppointments(FolderId parentFolderId, CalendarView calendarView)
        {
            string file = Path.Combine(Folder(), parentFolderId.Mailbox.Address);
            if (!File.Exists(file)) throw new ServiceResponseException("The SMTP address has no mailbox associated with it.");
            DateTime written = File.GetLastWriteTime(file);
            var appointments = File.ReadAllLines(file)
                .Where(line => line.Trim().Length > 0 && !line.StartsWith("#"))
                .Select(line => Parse(line.Split('\t'), written))
                .Where(a => a.Start < calendarView.EndDate && a.End > calendarView.StartDate)
                .OrderBy(a => a.Start);
            return new FindItemsResults<Appointment>(appointments);
        }

        /// <summary>The service account's own calendar; only the connection is checked.</summary>
        public FindItemsResults<Appointment> FindAppointments(WellKnownFolderName parentFolderName, CalendarView calendarView)
        {
            Folder();
            return new FindItemsResults<Appointment>(Enumerable.Empty<Appointment>());
        }

        static Appointment Parse(string[] fields, DateTime written)
        {
            if (fields.Length < 7) throw new ServiceResponseException("The calendar item is corrupt: " + string.Join(" ", fields));
            return new Appointment
            {
                Id = new ItemId(fields[0]),
                Start = DateTime.ParseExact(fields[1], "yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture),
                End = DateTime.ParseExact(fields[2], "yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture),
                Subject = fields[3],
                Location = fields[4],
                LegacyFreeBusyStatus = (LegacyFreeBusyStatus)Enum.Parse(typeof(LegacyFreeBusyStatus), fields[5], true),
                Sensitivity = (Sensitivity)Enum.Parse(typeof(Sensitivity), fields[6], true),
                DateTimeCreated = written,
                LastModifiedTime = written,
            };
        }
    }
}

namespace Microsoft.Exchange.WebServices
{
    /// <summary>The parent namespace, which the project imports.</summary>
    internal static class NamespaceDoc { }
}
