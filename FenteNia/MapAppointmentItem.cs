/*
 * Holds one calendar appointment copied from an Exchange Appointment, together with the sync
 * choices SyncEngine fills in: whether to sync, the status ids and any stored future-status id.
 * Its computed members turn the appointment into request values. EndDate and ModifiedEndDate give
 * the returning time, and GetSubject builds the comment text under a template's privacy flags.
 */
using System;
using System.Windows.Forms;
using System.Data;

using Microsoft.Exchange.WebServices.Data;
using HelperLibrary;

namespace FenteNia
{
    /// <summary>
    /// Exchange appointment instance
    /// </summary>
    public class MapAppointmentItem
    {
        public string EntryID;

        public bool CompanyCalendar = true;

        public string Subject;
        public string Location;

        public EBSensitivity Sensitivity;
        public EBBusyStatus BusyStatus;

        public bool Sync;
        public bool AutoReturn;

        public int StatusSys;
        public int ReturnStatusSys;
        /// <summary>
        /// -1 means no stored future status is bound. SyncEngine treats a value of zero or above as
        /// an update of an existing record.
        /// </summary>
        public int FutureStatusSys = -1;

        public bool IsRecurring;

        public DataRow dataRow;

        /// <summary>
        /// Stays null until an Exchange item or an explicit occurrence date supplies a start.
        /// Reading OccurenceDate before that throws InvalidOperationException.
        /// </summary>
        private DateTime? occurenceDate = null;

        public DateTime End;
        public DateTime DateCreated = DateTime.MinValue;
        public DateTime DateModified = DateTime.MinValue;
        private TimeSpan Duration;

        public MapAppointmentItem()
        {
        }

        public MapAppointmentItem(Appointment item)
        {
            if (item != null)
            {
                EntryID = item.Id.ToString();
                // Both enums are cast by underlying integer value, so EBSensitivity and
                // EBBusyStatus must keep the numeric values of the Exchange enums.
                Sensitivity = (EBSensitivity)item.Sensitivity;
                Subject = item.Subject;
                Location = item.Location;
                occurenceDate = item.Start;
                BusyStatus = (EBBusyStatus)item.LegacyFreeBusyStatus;
                Duration = item.Duration;
                End = item.End;
                DateCreated = item.DateTimeCreated;
                DateModified = item.LastModifiedTime;
                IsRecurring = item.IsRecurring;
            }
        }

        public MapAppointmentItem(Appointment item, DateTime OccurenceDate) : this(item)
        {
            this.OccurenceDate = OccurenceDate;
        }

        public DateTime OccurenceDate
        {

            get
            {
                return occurenceDate.Value;
            }
            set
            {
                occurenceDate = value;
            }
        }

        /// <summary>
        /// For an item read from Exchange, the end is the start plus its duration: 09:00 plus 90
        /// minutes gives 10:30. An item with no EntryID throws PException.
        /// </summary>
        public DateTime EndDate
        {

            get
            {
                if (EntryID != null && occurenceDate.HasValue)
                {
                    return occurenceDate.Value + Duration;
                }
                else if (EntryID != null)
                {
                    return End;
                }
                else
                {
                    throw new PException("Invalid End Date.");
                }
            }
        }

        public DateTime ModifiedEndDate
        {
            get
            {
                DateTime x = EndDate;
                // An end that falls exactly on midnight after the start is pulled back one minute.
                // An all-day event from 00:00 to the next 00:00 therefore returns at 23:59 on its
                // own day, while a zero-length item keeps its end.
                if (x.Subtract(OccurenceDate).TotalMinutes > 0 && x.Hour == 0 && x.Minute == 0)
                {
                    x = x.AddMinutes(-1);
                }
                return x;
            }
        }

        /// <summary>
        /// A Confidential, Personal or Private item whose matching template flag is set gets a
        /// fixed label instead of its subject. The location is appended afterwards: a private item
        /// in Room 2 gives "Private Event (Room 2)", and an empty subject gives " (Room 2)".
        /// </summary>
        public string GetSubject(EXTemplate template)
        {
            string str = string.Empty;

            if (Sensitivity == EBSensitivity.Confidential && template.SetCommentForConfidentialEvents)
            {
                str += "Confidential Event";
            }
            else if (Sensitivity == EBSensitivity.Personal && template.SetCommentForPersonalEvents)
            {
                str += "Personal Event";
            }
            else if (Sensitivity == EBSensitivity.Private && template.SetCommentForPrivateEvents)
            {
                str += "Private Event";
            }
            else if (!string.IsNullOrEmpty(Subject))
            {
                str += Subject;
            }
            if (template.ShowLocationWithStatus && !string.IsNullOrEmpty(Location))
            {
                str += " (" + Location + ")";
            }

            return str;
        }

    }
}
