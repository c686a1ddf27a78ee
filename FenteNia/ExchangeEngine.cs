/*
 * Wraps the Exchange Web Services client. Initialize stores one shared ExchangeService, built
 * against the Exchange 2007 SP1 schema with web credentials. GetAppointments uses that service to
 * read a mailbox's calendar for a date range into entries keyed by appointment id, which
 * SyncEngine loads. TestConnection builds its own service and issues a one-minute calendar query,
 * so it checks settings without touching the shared one. UserInfo, in the same file, parses
 * contact rows that carry a pipe-separated group list.
 */
using System;
using System.Data;
using System.Linq;
using System.Windows.Forms;

using Microsoft.Exchange.WebServices;
using Microsoft.Exchange.WebServices.Data;

using HelperLibrary;

namespace FenteNia
{
    public class ExchangeEngine
    {
        /// <summary>
        /// Static state shared by every caller. Initialize must run before GetAppointments, or
        /// service is still null when it is used.
        /// </summary>
        private static string domain;
        private static ExchangeService service;

        public static void Initialize(string serviceURL, string domain, string username, string password)
        {
            ExchangeEngine.domain = domain;
            service = new ExchangeService(ExchangeVersion.Exchange2007_SP1);
            service.Credentials = new WebCredentials(username, password, domain);
            service.Url = new Uri(serviceURL);
        }

        /// <summary>
        /// Reads the calendar of the mailbox addressed by email between start and end through the
        /// shared credentials, and keys each appointment by its Exchange id string. A CalendarView
        /// returns each occurrence of a recurring series as a separate item.
        /// </summary>
        public static MapArrayList<string, MapAppointmentItem> GetAppointments(string username, DateTime start, DateTime end, string email)
        {
            MapArrayList<string, MapAppointmentItem> map = new MapArrayList<string, MapAppointmentItem>();
            var calendar = new FolderId(WellKnownFolderName.Calendar, new Mailbox(email));
            var appMap = service.FindAppointments(calendar, new CalendarView(start, end)).ToList();
            foreach (Appointment appointment in appMap)
            {
                map.Add(appointment.Id.ToString(), new MapAppointmentItem(appointment));
            }
            return map;
        }

        /// <summary>
        /// Returns true once the query completes. A bad URL, bad credentials or a network failure
        /// surfaces as an exception thrown to the caller rather than as false.
        /// </summary>
        public static bool TestConnection(string serviceURL, string domain, string username, string password)
        {
            ExchangeService service = new ExchangeService(ExchangeVersion.Exchange2007_SP1);
            service.Credentials = new WebCredentials(username, password, domain);
            service.Url = new Uri(serviceURL);
            service.FindAppointments(WellKnownFolderName.Calendar, new CalendarView(DateTime.Now, DateTime.Now.AddMinutes(1)));
            return true;
        }

    }

    /// <summary>
    /// Holds one contact row. ContactSys stays -1 and the names stay null when their column is
    /// absent or DBNull.
    /// </summary>
    internal class UserInfo
    {
        public int ContactSys = -1;
        public ArrayList<int> GroupSysList = new ArrayList<int>();

        public string LastName;
        public string FirstName;

        /// <summary>
        /// Looks up column positions once per table, so a missing column is skipped for every row.
        /// A null DataSet gives an empty array rather than null.
        /// </summary>
        public static UserInfo[] Create(DataSet ds)
        {
            if (ds != null)
            {
                DataTable dt = ds.Tables[0];
                int indGroupSysList = dt.Columns.IndexOf("GroupSysList");
                int indFirstName = dt.Columns.IndexOf("FirstName");
                int indLastName = dt.Columns.IndexOf("LastName");
                int indContactSys = dt.Columns.IndexOf("ContactSys");
                UserInfo[] list = new UserInfo[dt.Rows.Count];
                for (int i = 0; i < list.Length; i++)
                {
                    list[i] = new UserInfo();
                    DataRow dr = dt.Rows[i];
                    if (indContactSys >= 0)
                    {
                        if (dr[indContactSys] != null && !(dr[indContactSys] is DBNull))
                        {
                            list[i].ContactSys = Convert.ToInt32(dr[indContactSys]);
                        }
                    }
                    if (indFirstName >= 0)
                    {
                        if (dr[indFirstName] != null && !(dr[indFirstName] is DBNull))
                        {
                            list[i].FirstName = Convert.ToString(dr[indFirstName]);
                        }
                    }
                    if (indLastName >= 0)
                    {
                        if (dr[indLastName] != null && !(dr[indLastName] is DBNull))
                        {
                            list[i].LastName = Convert.ToString(dr[indLastName]);
                        }
                    }
                    if (indGroupSysList >= 0)
                    {
                        if (dr[indGroupSysList] != null && !(dr[indGroupSysList] is DBNull))
                        {
                            // The group list is pipe-separated text such as "3|7||12", which
                            // yields 3, 7 and 12 after dropping empty parts and trimming. A part
                            // that is not an integer makes Convert.ToInt32 throw.
                            string[] strArr = Convert.ToString(dr[indGroupSysList]).Split(new char[] { '|' }, StringSplitOptions.RemoveEmptyEntries);
                            foreach (string str in strArr)
                            {
                                list[i].GroupSysList.BinaryAdd(Convert.ToInt32(str.Trim()));
                            }
                        }
                    }
                }
                return list;
            }
            return new UserInfo[0];
        }
    }

}
