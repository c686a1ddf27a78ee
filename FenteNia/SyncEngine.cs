/*
 * Synchronizes one contact's Exchange calendar with stored future-status records for a window from
 * today to NumberOfDays ahead. Start runs the steps in a fixed order. It fetches appointments
 * through ExchangeEngine and existing records through the static EventGetFutureStatuses handler.
 * It then marks appointments for sync from the template's per-busy-state defaults and lets stored
 * records, bound by Outlook entry id, override those defaults. Finally it sends add, update and
 * remove requests through the two other static events, which all instances share, and counts them.
 */
using System;
using HelperLibrary;

namespace FenteNia
{
    /// <summary>
    /// Authorized Sync Engine (JalvoBex), used for syncing the User Appointments.
    /// </summary>
    public class SyncEngine : IDisposable
    {
        /// <summary>
        /// Counts of requests raised by the last Start call, reset at its beginning.
        /// </summary>
        public int CounterRemoved;
        public int CounterAdded;
        public int CounterUpdated;

        public EXTemplate template;

        public int ContactSys;
        public int UserSys;

        private string Username;
        private string email;

        /// <summary>
        /// When false, AutoReturnStatus and ReturnStatusSys are left out of add and update
        /// requests.
        /// </summary>
        public bool AllowAutoFutureStatusUpdate = true;

        /// <summary>
        /// Raising a static event that has no subscriber throws NullReferenceException, so handlers
        /// must be attached before any instance starts.
        /// </summary>
        public static event DelegateRequest EventSetFutureStatusAsync;
        public static event DelegateRequest EventRemoveFutureStatusAsync;
        public static event DelegateRequest EventGetFutureStatuses;

        private DateTime EndDate;
        private DateTime StartDate;

        /// <summary>
        /// Appointments keyed by Exchange id, sorted after loading so the binding step can
        /// binary-search them.
        /// </summary>
        private MapArrayList<string, MapAppointmentItem> AppointmentList = new MapArrayList<string, MapAppointmentItem>();
        private ArrayList<FutureStatusItem> FSList = new ArrayList<FutureStatusItem>();
        /// <summary>
        /// Stored records whose Outlook entry id matched no loaded appointment. Each one is removed
        /// in the final pass.
        /// </summary>
        private ArrayList<FutureStatusItem> UnboundFSList = new ArrayList<FutureStatusItem>();

        public SyncEngine(int contactSys, int userSys, string username, EXTemplate template, string email)
        {
            StartDate = DateTime.Now.Date;
            // With NumberOfDays 7 the window runs from today 00:00 to 23:59 seven days later, and
            // with NumberOfDays 0 it covers today only.
            EndDate = DateTime.Now.AddDays(template.NumberOfDays).Date.AddDays(1).AddMinutes(-1);
            this.ContactSys = contactSys;
            this.UserSys = userSys;
            this.Username = username;
            this.template = template;
            this.email = email;
        }

        /// <summary>
        /// Procced with sync.
        /// </summary>
        public void Start()
        {
            // The order matters. Defaults are applied before binding so that stored records
            // override them, and binding needs both lists loaded.
            CounterAdded = CounterRemoved = CounterUpdated = 0;
            LoadAppointments();
            LoadFutureStatuses();
            ApplyDefaultSyncSettings();
            BindAppointmentsWithFutureStatuses();
            SyncAppointmentsFutureStatus();
        }

        private void LoadFutureStatuses()
        {
            FSList.Clear();
            ArrayList<Item> req = new ArrayList<Item>();
            req.Add(new Item("ContactSys", ContactSys));
            req.Add(new Item("StartDate", StartDate));
            req.Add(new Item("EndDate", EndDate));
            // The handler's result is converted by FutureStatusItem.Create. A null or empty result
            // leaves FSList empty, so every synced appointment is sent as an add.
            ArrayList<FutureStatusItem> list = FutureStatusItem.Create(EventGetFutureStatuses(req));
            if (list != null && list.Count > 0)
            {
                FSList.AddRange(list);
            }
        }

        private void LoadAppointments()
        {
            AppointmentList.Clear();
            var list = ExchangeEngine.GetAppointments(this.Username, StartDate, EndDate, email);
            if (list != null && list.Count > 0)
            {
                AppointmentList.AddRange(list);
                // BinarySearch in BindAppointmentsWithFutureStatuses depends on this order.
                AppointmentList.Sort();
            }
        }

        private void ApplyDefaultSyncSettings()
        {
            // An appointment keeps Sync false when its busy state is not enabled in the template.
            // A template status id of -1 leaves StatusSys unchanged, which is 0 for a fresh item,
            // while the return status id is copied as is.
            foreach (MapItem<string, MapAppointmentItem> item in AppointmentList)
            {
                if (item.Value.BusyStatus == EBBusyStatus.Busy)
                {
                    // Busy
                    if (template.AutoBusySync)
                    {
                        // Mark as to be synced
                        item.Value.Sync = true;
                        item.Value.AutoReturn = template.AutoBusyReturn;
                        if (template.AutoBusySyncStatus != -1)
                        {
                            item.Value.StatusSys = template.AutoBusySyncStatus;
                        }
                        item.Value.ReturnStatusSys = template.AutoBusyReturnStatus;
                    }
                }
                else if (item.Value.BusyStatus == EBBusyStatus.OutOfOffice)
                {
                    // OOO
                    if (template.AutoOutOfOfficeSync)
                    {
                        // Mark as to be synced
                        item.Value.Sync = true;
                        item.Value.AutoReturn = template.AutoOutOfOfficeReturn;
                        if (template.AutoOutOfOfficeSyncStatus != -1)
                        {
                            item.Value.StatusSys = template.AutoOutOfOfficeSyncStatus;
                        }
                        item.Value.ReturnStatusSys = template.AutoOutOfOfficeReturnStatus;
                    }
                }
                else if (item.Value.BusyStatus == EBBusyStatus.Free)
                {
                    // Free
                    if (template.AutoFreeSync)
                    {
                        item.Value.Sync = true;
                        item.Value.AutoReturn = template.AutoFreeReturn;
                        if (template.AutoFreeSyncStatus != -1)
                        {
                            item.Value.StatusSys = template.AutoFreeSyncStatus;
                        }
                        item.Value.ReturnStatusSys = template.AutoFreeReturnStatus;
                    }
                }
                else if (item.Value.BusyStatus == EBBusyStatus.Tentative)
                {
                    // Tentative
                    if (template.AutoTentativeSync)
                    {
                        item.Value.Sync = true;
                        item.Value.AutoReturn = template.AutoTentativeReturn;
                        if (template.AutoTentativeSyncStatus != -1)
                        {
                            item.Value.StatusSys = template.AutoTentativeSyncStatus;
                        }
                        item.Value.ReturnStatusSys = template.AutoTentativeReturnStatus;
                    }
                }
            }
        }

        private void BindAppointmentsWithFutureStatuses()
        {
            UnboundFSList.Clear();
            // There is nothing to bind or remove when both lists are empty.
            if (AppointmentList.Count == 0 && FSList.Count == 0)
            {
                return;
            }
            int indx;
            foreach (FutureStatusItem item in FSList)
            {
                // Records without an Outlook entry id are neither bound nor added to
                // UnboundFSList, so they are never removed here.
                if (!string.IsNullOrEmpty(item.OutlookEntryID))
                {
                    indx = AppointmentList.BinarySearch(item.OutlookEntryID);
                    if (indx >= 0)
                    {
                        // A matching record replaces the template defaults, including the status
                        // ids. It also makes the appointment sync even if its busy state was not
                        // enabled in the template.
                        AppointmentList[indx].Value.Sync = true;
                        AppointmentList[indx].Value.StatusSys = item.StatusSys;
                        AppointmentList[indx].Value.AutoReturn = item.AutoReturnStatus;
                        AppointmentList[indx].Value.ReturnStatusSys = item.ReturnStatusSys;
                        AppointmentList[indx].Value.FutureStatusSys = item.FutureStatusSys;
                        AppointmentList[indx].Value.DateCreated = item.DateAdded;
                        AppointmentList[indx].Value.DateModified = item.DateUpdated;
                    }
                    else
                    {
                        // This record's entry id is not among the loaded appointments, so it is
                        // queued for removal.
                        UnboundFSList.Add(item);
                    }
                }
            }

        }

        private void SyncAppointmentsFutureStatus()
        {
            var pcounter = 0d;
            int total = (AppointmentList.Count + UnboundFSList.Count);

            // First loop, add or update statuses
            ArrayList<Item> req;
            // Each synced appointment raises one set request. The request carries FutureStatusSys
            // only when a record is bound, which separates an update (id 0 or above) from an add
            // (id -1).
            foreach (MapItem<string, MapAppointmentItem> item in AppointmentList)
            {
                pcounter++;

                req = new ArrayList<Item>();
                if (item.Value.Sync)
                {
                    // Insert or update item
                    req.Add(new Item("ContactSys", ContactSys));
                    req.Add(new Item("StatusSys", item.Value.StatusSys));
                    if (item.Value.FutureStatusSys >= 0)
                    {
                        req.Add(new Item("FutureStatusSys", item.Value.FutureStatusSys));
                        CounterUpdated++;
                    }
                    else
                    {
                        CounterAdded++;
                    }
                    req.Add(new Item("StartDate", item.Value.OccurenceDate));
                    // ModifiedEndDate supplies both the returning date and its short time text in
                    // the current culture, so a midnight end is reported as 23:59 of the previous
                    // day.
                    req.Add(new Item("ReturningDate", item.Value.ModifiedEndDate));
                    req.Add(new Item("ReturningTime", item.Value.ModifiedEndDate.ToShortTimeString()));
                    req.Add(new Item("Comment", item.Value.GetSubject(template)));
                    req.Add(new Item("UserSys", UserSys));
                    req.Add(new Item("AccountSys", 0));
                    req.Add(new Item("CompanyCalendar", item.Value.CompanyCalendar));
                    if (AllowAutoFutureStatusUpdate)
                    {
                        req.Add(new Item("AutoReturnStatus", item.Value.AutoReturn));
                        if (item.Value.AutoReturn)
                        {
                            req.Add(new Item("ReturnStatusSys", item.Value.ReturnStatusSys));
                        }
                    }
                    req.Add(new Item("SessionSys", null));
                    req.Add(new Item("OutlookEntryID", item.Key));
                    EventSetFutureStatusAsync(req);
                }
                else if (item.Value.FutureStatusSys > 0)
                {
                    // Remove (Was synced previously from appointments contained in outlook but not now)
                    ArrayList<Item> req2 = new ArrayList<Item>();
                    // An appointment not marked for sync that carries a record id above zero has
                    // that record removed.
                    req2.Add(new Item("FutureStatusSys", item.Value.FutureStatusSys));
                    EventRemoveFutureStatusAsync(req2);
                    CounterRemoved++;
                }
            }

            // Second loop, remove statuses. Removal are those appoinmtents that were removed from outlook's calendar. 
            ArrayList<Item> req3;
            // These records belong to no loaded appointment, and each one gets a remove request.
            foreach (FutureStatusItem item in UnboundFSList)
            {
                pcounter++;

                req3 = new ArrayList<Item>();
                req3.Add(new Item("FutureStatusSys", item.FutureStatusSys));
                EventRemoveFutureStatusAsync(req3);
                CounterRemoved++;
            }
        }

        /// <summary>
        /// Only empties the internal lists. The static event handlers and the shared Exchange
        /// service stay attached.
        /// </summary>
        public void Dispose()
        {
            FSList.Clear();
            AppointmentList.Clear();
            UnboundFSList.Clear();
        }

    }
}
