/*
 * Holds one future-status row as a plain record of ids, dates, flags and texts, and builds lists
 * of these records from the first table of a DataSet. Create looks up each column's index once.
 * Then, for every row, it copies only the columns that exist and hold a non-null value, so absent
 * data leaves the field defaults in place. Semicolon-separated name columns become arrays of
 * trimmed names, which the Ex properties join back with "; " through List2String. Integer columns
 * become booleans, with any nonzero value read as true. The finished list is sorted by the
 * comparison members, which order items by FutureStatusSys and put null or DBNull first.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.Data;
using HelperLibrary;


namespace FenteNia
{
    /// <summary>
    /// A mutable record with no validation: every setter stores its value as given. It implements
    /// both comparer interfaces, so any instance can be passed where an IComparer is needed. The
    /// comparison reads only its two arguments, never the fields of the instance it is called on.
    /// </summary>
    public class FutureStatusItem : IComparable, IComparer, IComparer<FutureStatusItem>
    {
        #region Variables

        /// <summary>
        /// Row key; the only field the comparison members read, and the only one set by the int
        /// constructor.
        /// </summary>
        private int futureStatusSys = 0;
        private int statusSys = 0;
        private int returnStatusSys = 0;
        private int locationSys = 0;
        private int accountSys = 0;
        private int eventSys = 0;
        /// <summary>
        /// A date left at DateTime.MinValue means Create found no column for it, or found a null or
        /// DBNull cell.
        /// </summary>
        private DateTime startDate = DateTime.MinValue;
        private DateTime dateReturning = DateTime.MinValue;
        private DateTime dateUpdated = DateTime.MinValue;
        private DateTime dateAdded = DateTime.MinValue;
        /// <summary>
        /// String fields stay null, not empty, when no value was read.
        /// </summary>
        private string comment = null;
        private string outlookEntryID = null;
        private string status = null;
        private string returnStatus = null;
        /// <summary>
        /// These bools are filled from integer columns by Create, with nonzero meaning true.
        /// </summary>
        private bool processed = false;
        private bool autoReturnProcessed = false;
        private bool sync = false;
        private bool autoReturnStatus = false;
        private bool modified = false;
        private object tag = null;
        private int userSys = 0;
        private int contactSys = 0;
        private string firstName = null;
        private string lastName = null;
        private int organizationSys = 0;
        private int createdByUserSys = 0;
        private int modifiedByUserSys = 0;
        /// <summary>
        /// These int fields are copied as numbers and not turned into bools, so values other than 0
        /// and 1 are kept as read.
        /// </summary>
        private int allDay = 0;
        private int excludeMe = 0;
        private int addFutureStatus = 0;
        private int meOnly = 0;
        private int futureStatus = 0;
        private int privateNote = 0;
        private int emailNote = 0;
        private int currentValue = 0;
        private int autoAccept = 0;
        private string eventName = null;
        private string eventDescription = null;
        private string futureStatusMessage = null;
        private DateTime startDateTime = DateTime.MinValue;
        private DateTime endDateTime = DateTime.MinValue;
        /// <summary>
        /// Null until Create finds a non-DBNull name column; after that, an array of trimmed
        /// pieces.
        /// </summary>
        private string[] resourceNameString = null;
        private string[] contactNameString = null;

        #endregion
        #region Statics

        /// <summary>
        /// Joins the ToString of each element and puts the separator only between elements; the
        /// counter i keeps a separator from leading the result. A null collection gives an empty
        /// string, and a null element adds an empty piece, so {"A", null, "B"} with "; " gives "A;
        /// ; B".
        /// </summary>
        public static string List2String(System.Collections.ICollection coll, string separator)
        {
            StringBuilder str = new StringBuilder();
            int i = 0;
            if (coll != null)
            {
                foreach (object o in coll)
                {
                    if (i > 0)
                        str.Append(separator);
                    str.Append(o == null ? "" : o.ToString());
                    i++;
                }
            }
            return str.ToString();
        }
        #endregion
        #region Properties

        public string[] ContactNameString
        {
            get { return contactNameString; }
            set { contactNameString = value; }
        }

        /// <summary>
        /// Read-only joined form of ContactNameString. For a cell "Ann;Bob " Create stores ["Ann",
        /// "Bob"], and this returns "Ann; Bob". A null array gives an empty string.
        /// </summary>
        public string ContactNameStringEx
        {
            get
            {
               return List2String(ContactNameString, "; ");
            }
        }

        public string[] ResourceNameString
        {
            get { return resourceNameString; }
            set { resourceNameString = value; }
        }

        /// <summary>
        /// Same joining as ContactNameStringEx, applied to the resource names.
        /// </summary>
        public string ResourceNameStringEx
        {
            get
            {
                return List2String(ResourceNameString, "; ");
            }
        }

        public int OrganizationSys
        {
            get { return organizationSys; }
            set { organizationSys = value; }
        }

        public int CreatedByUserSys
        {
            get { return createdByUserSys; }
            set { createdByUserSys = value; }
        }

        public int ModifiedByUserSys
        {
            get { return modifiedByUserSys; }
            set { modifiedByUserSys = value; }
        }

        /// <summary>
        /// AllDay and the other int settings below are plain storage; Create fills them by
        /// Convert.ToInt32, and nothing here limits their range.
        /// </summary>
        public int AllDay
        {
            get { return allDay; }
            set { allDay = value; }
        }

        public int ExcludeMe
        {
            get { return excludeMe; }
            set { excludeMe = value; }
        }

        public int AddFutureStatus
        {
            get { return addFutureStatus; }
            set { addFutureStatus = value; }
        }

        public int MeOnly
        {
            get { return meOnly; }
            set { meOnly = value; }
        }

        public int FutureStatus
        {
            get { return futureStatus; }
            set { futureStatus = value; }
        }

        public int PrivateNote
        {
            get { return privateNote; }
            set { privateNote = value; }
        }

        public int EmailNote
        {
            get { return emailNote; }
            set { emailNote = value; }
        }

        public int CurrentValue
        {
            get { return currentValue; }
            set { currentValue = value; }
        }

        public int AutoAccept
        {
            get { return autoAccept; }
            set { autoAccept = value; }
        }

        public string EventName
        {
            get { return eventName; }
            set { eventName = value; }
        }

        public string EventDescription
        {
            get { return eventDescription; }
            set { eventDescription = value; }
        }

        public string FutureStatusMessage
        {
            get { return futureStatusMessage; }
            set { futureStatusMessage = value; }
        }

        public DateTime StartDateTime
        {
            get { return startDateTime; }
            set { startDateTime = value; }
        }

        public DateTime EndDateTime
        {
            get { return endDateTime; }
            set { endDateTime = value; }
        }

        public int UserSys
        {
            get { return userSys; }
            set { userSys = value; }
        }

        public int ContactSys
        {
            get { return contactSys; }
            set { contactSys = value; }
        }

        public string FirstName
        {
            get { return firstName; }
            set { firstName = value; }
        }

        public string LastName
        {
            get { return lastName; }
            set { lastName = value; }
        }

        /// <summary>
        /// Rebuilt on each read from FirstName and LastName. C# concatenation treats null as empty,
        /// so with both names unset this returns a single space, and with only FirstName "Ann" it
        /// returns "Ann ".
        /// </summary>
        public string CreatorName
        {
            get { return FirstName + " " + LastName; }
        }

        /// <summary>
        /// Free slot for caller data; Create never sets it.
        /// </summary>
        public object Tag
        {
            get { return tag; }
            set { tag = value; }
        }
        public int FutureStatusSys
        {
            get { return futureStatusSys; }
            set { futureStatusSys = value; }
        }

        public int StatusSys
        {
            get { return statusSys; }
            set { statusSys = value; }
        }

        public int ReturnStatusSys
        {
            get { return returnStatusSys; }
            set { returnStatusSys = value; }
        }

        public int LocationSys
        {
            get { return locationSys; }
            set { locationSys = value; }
        }

        public int AccountSys
        {
            get { return accountSys; }
            set { accountSys = value; }
        }

        public int EventSys
        {
            get { return eventSys; }
            set { eventSys = value; }
        }

        public DateTime StartDate
        {
            get { return startDate; }
            set { startDate = value; }
        }

        public DateTime DateUpdated
        {
            get { return dateUpdated; }
            set { dateUpdated = value; }
        }

        public DateTime DateAdded
        {
            get { return dateAdded; }
            set { dateAdded = value; }
        }

        public DateTime DateReturning
        {
            get { return dateReturning; }
            set { dateReturning = value; }
        }

        public string Comment
        {
            get { return comment; }
            set { comment = value; }
        }

        public string OutlookEntryID
        {
            get { return outlookEntryID; }
            set { outlookEntryID = value; }
        }

        public string Status
        {
            get { return status; }
            set { status = value; }
        }

        public string ReturnStatus
        {
            get { return returnStatus; }
            set { returnStatus = value; }
        }

        public bool Processed
        {
            get { return processed; }
            set { processed = value; }
        }

        public bool AutoReturnProcessed
        {
            get { return autoReturnProcessed; }
            set { autoReturnProcessed = value; }
        }

        public bool Sync
        {
            get { return sync; }
            set { sync = value; }
        }

        public bool AutoReturnStatus
        {
            get { return autoReturnStatus; }
            set { autoReturnStatus = value; }
        }

        public bool Modified
        {
            get { return modified; }
            set { modified = value; }
        }

        /// <summary>
        /// Unlike the other flags this one defaults to true, so a row with no CompanyCalendar
        /// column, or with DBNull in it, yields true; only an explicit 0 turns it off.
        /// </summary>
        private bool companyCalendar = true;
        public bool CompanyCalendar
        {
            get { return companyCalendar; }
            set { companyCalendar = value; }
        }
        #endregion

        #region Constructor

        /// <summary>
        /// Leaves every field at its default; Create uses this form and then sets properties column
        /// by column.
        /// </summary>
        public FutureStatusItem() { }

        /// <summary>
        /// Sets only the key, which is all the comparison members need to order this item against
        /// others.
        /// </summary>
        public FutureStatusItem(int futureStatusSys)
        {
            FutureStatusSys = futureStatusSys;
        }

        #endregion

        /// <summary>
        /// Returns null, not an empty list, when the DataSet is null or has no tables; a table with
        /// no rows gives an empty list. Only Tables[0] is read, and any further tables are ignored.
        /// </summary>
        public static ArrayList<FutureStatusItem> Create(DataSet ds)
        {
            if (ds == null || ds.Tables.Count == 0)
                return null;

            DataTable dt = ds.Tables[0];

            // Receives one item per row, in row order until the sort at the end.
            ArrayList<FutureStatusItem> list = new ArrayList<FutureStatusItem>(dt.Rows.Count);
            FutureStatusItem item = null;

            // Indices are resolved once per table rather than per row. IndexOf gives -1 for a
            // missing column, and each copy below tests for >= 0, so any subset of these columns
            // is accepted.
            int ifutureStatusSys = dt.Columns.IndexOf("FutureStatusSys");
            int istatusSys = dt.Columns.IndexOf("StatusSys");
            int ireturnStatusSys = dt.Columns.IndexOf("ReturnStatusSys");
            int ilocationSys = dt.Columns.IndexOf("LocationSys");
            int iaccountSys = dt.Columns.IndexOf("AccountSys");
            int ieventSys = dt.Columns.IndexOf("EventSys");
            int istartDate = dt.Columns.IndexOf("StartDate");
            int idateUpdated = dt.Columns.IndexOf("DateUpdated");
            int idateAdded = dt.Columns.IndexOf("DateAdded");
            int idateReturning = dt.Columns.IndexOf("DateReturning");
            int icomment = dt.Columns.IndexOf("Comment");
            int ioutlookEntryID = dt.Columns.IndexOf("OutlookEntryID");
            int istatus = dt.Columns.IndexOf("Status");
            int ireturnStatus = dt.Columns.IndexOf("ReturnStatus");
            // With no ReturnStatus column the text is read from a column named AutoReturnStatus1;
            // if neither exists the index stays -1 and ReturnStatus remains null.
            if (ireturnStatus < 0)
                ireturnStatus = dt.Columns.IndexOf("AutoReturnStatus1");
            // Processed through CompanyCalendar are numeric columns turned into bools below.
            int iprocessed = dt.Columns.IndexOf("Processed");
            int iautoReturnProcessed = dt.Columns.IndexOf("AutoReturnProcessed");
            int isync = dt.Columns.IndexOf("Sync");
            int iautoReturnStatus = dt.Columns.IndexOf("AutoReturnStatus");
            int imodified = dt.Columns.IndexOf("Modified");
            int icompanyCalendar = dt.Columns.IndexOf("CompanyCalendar");

            int iresourceNameString = dt.Columns.IndexOf("ResourceNameString");
            int icontactNameString = dt.Columns.IndexOf("ContactNameString");
            int iorganizationSys = dt.Columns.IndexOf("OrganizationSys");
            int icreatedByUserSys = dt.Columns.IndexOf("CreatedByUserSys");
            int imodifiedByUserSys = dt.Columns.IndexOf("ModifiedByUserSys");
            int iallDay = dt.Columns.IndexOf("AllDay");
            int iexcludeMe = dt.Columns.IndexOf("ExcludeMe");
            int iaddFutureStatus = dt.Columns.IndexOf("AddFutureStatus");
            int imeOnly = dt.Columns.IndexOf("MeOnly");
            int ifutureStatus = dt.Columns.IndexOf("FutureStatus");
            int iprivateNote = dt.Columns.IndexOf("PrivateNote");
            int iemailNote = dt.Columns.IndexOf("EmailNote");
            int icurrentValue = dt.Columns.IndexOf("CurrentValue");
            int iautoAccept = dt.Columns.IndexOf("AutoAccept");
            int ieventName = dt.Columns.IndexOf("EventName");
            int ieventDescription = dt.Columns.IndexOf("EventDescription");
            int ifutureStatusMessage = dt.Columns.IndexOf("FutureStatusMessage");
            int istartDateTime = dt.Columns.IndexOf("StartDateTime");
            int iendDateTime = dt.Columns.IndexOf("EndDateTime");
            int iuserSys = dt.Columns.IndexOf("UserSys");
            int icontactSys = dt.Columns.IndexOf("ContactSys");
            int ifirstName = dt.Columns.IndexOf("FirstName");
            int ilastName = dt.Columns.IndexOf("LastName");


            // Each row gets a new item. A field is written only when its column exists and the
            // cell is neither null nor DBNull; otherwise the default from the field declarations
            // stays.
            foreach (DataRow dr in dt.Rows)
            {
                item = new FutureStatusItem();

                if (iresourceNameString >= 0 && dr[iresourceNameString] != null && !(dr[iresourceNameString] is System.DBNull))
                {
                    // The cell is split on ';' and each piece trimmed. An empty cell yields a
                    // one-element array holding "", not null, and "A;;B" keeps an empty middle
                    // entry.
                    item.ResourceNameString = System.Convert.ToString(dr[iresourceNameString]).Split(';');
                    for (int i = 0; i < item.ResourceNameString.Length; i++)
                        item.ResourceNameString[i] = item.ResourceNameString[i].Trim();
                }
                if (icontactNameString >= 0 && dr[icontactNameString] != null && !(dr[icontactNameString] is System.DBNull))
                {
                    item.ContactNameString = System.Convert.ToString(dr[icontactNameString]).Split(';');
                    for (int i = 0; i < item.ContactNameString.Length; i++)
                        item.ContactNameString[i] = item.ContactNameString[i].Trim();
                }
                if (iorganizationSys >= 0 && dr[iorganizationSys] != null && !(dr[iorganizationSys] is System.DBNull))
                {
                    // Convert.ToInt32 accepts numeric cells and numeric strings. A non-numeric
                    // string throws FormatException and a value beyond Int32 throws
                    // OverflowException; either one ends Create without returning a list.
                    item.OrganizationSys = System.Convert.ToInt32(dr[iorganizationSys]);
                }
                if (icreatedByUserSys >= 0 && dr[icreatedByUserSys] != null && !(dr[icreatedByUserSys] is System.DBNull))
                {
                    item.CreatedByUserSys = System.Convert.ToInt32(dr[icreatedByUserSys]);
                }
                if (imodifiedByUserSys >= 0 && dr[imodifiedByUserSys] != null && !(dr[imodifiedByUserSys] is System.DBNull))
                {
                    item.ModifiedByUserSys = System.Convert.ToInt32(dr[imodifiedByUserSys]);
                }
                if (iallDay >= 0 && dr[iallDay] != null && !(dr[iallDay] is System.DBNull))
                {
                    item.AllDay = System.Convert.ToInt32(dr[iallDay]);
                }
                if (iexcludeMe >= 0 && dr[iexcludeMe] != null && !(dr[iexcludeMe] is System.DBNull))
                {
                    item.ExcludeMe = System.Convert.ToInt32(dr[iexcludeMe]);
                }
                if (iaddFutureStatus >= 0 && dr[iaddFutureStatus] != null && !(dr[iaddFutureStatus] is System.DBNull))
                {
                    item.AddFutureStatus = System.Convert.ToInt32(dr[iaddFutureStatus]);
                }
                if (imeOnly >= 0 && dr[imeOnly] != null && !(dr[imeOnly] is System.DBNull))
                {
                    item.MeOnly = System.Convert.ToInt32(dr[imeOnly]);
                }
                if (ifutureStatus >= 0 && dr[ifutureStatus] != null && !(dr[ifutureStatus] is System.DBNull))
                {
                    item.FutureStatus = System.Convert.ToInt32(dr[ifutureStatus]);
                }
                if (iprivateNote >= 0 && dr[iprivateNote] != null && !(dr[iprivateNote] is System.DBNull))
                {
                    item.PrivateNote = System.Convert.ToInt32(dr[iprivateNote]);
                }
                if (iemailNote >= 0 && dr[iemailNote] != null && !(dr[iemailNote] is System.DBNull))
                {
                    item.EmailNote = System.Convert.ToInt32(dr[iemailNote]);
                }
                if (icurrentValue >= 0 && dr[icurrentValue] != null && !(dr[icurrentValue] is System.DBNull))
                {
                    item.CurrentValue = System.Convert.ToInt32(dr[icurrentValue]);
                }
                if (iautoAccept >= 0 && dr[iautoAccept] != null && !(dr[iautoAccept] is System.DBNull))
                {
                    item.AutoAccept = System.Convert.ToInt32(dr[iautoAccept]);
                }
                if (ieventName >= 0 && dr[ieventName] != null && !(dr[ieventName] is System.DBNull))
                {
                    item.EventName = System.Convert.ToString(dr[ieventName]);
                }
                if (ieventDescription >= 0 && dr[ieventDescription] != null && !(dr[ieventDescription] is System.DBNull))
                {
                    item.EventDescription = System.Convert.ToString(dr[ieventDescription]);
                }
                if (ifutureStatusMessage >= 0 && dr[ifutureStatusMessage] != null && !(dr[ifutureStatusMessage] is System.DBNull))
                {
                    item.FutureStatusMessage = System.Convert.ToString(dr[ifutureStatusMessage]);
                }
                // Date cells go through Convert.ToDateTime; string cells are parsed using the
                // current culture.
                if (istartDateTime >= 0 && dr[istartDateTime] != null && !(dr[istartDateTime] is System.DBNull))
                {
                    item.StartDateTime = System.Convert.ToDateTime(dr[istartDateTime]);
                }
                if (iendDateTime >= 0 && dr[iendDateTime] != null && !(dr[iendDateTime] is System.DBNull))
                {
                    item.EndDateTime = System.Convert.ToDateTime(dr[iendDateTime]);
                }
                // The key is copied like any other column; a row without it keeps FutureStatusSys
                // 0, and such rows tie with each other in the final sort.
                if (ifutureStatusSys >= 0 && dr[ifutureStatusSys] != null && !(dr[ifutureStatusSys] is System.DBNull))
                {
                    item.FutureStatusSys = System.Convert.ToInt32(dr[ifutureStatusSys]);
                }
                if (istatusSys >= 0 && dr[istatusSys] != null && !(dr[istatusSys] is System.DBNull))
                {
                    item.StatusSys = System.Convert.ToInt32(dr[istatusSys]);
                }
                if (ireturnStatusSys >= 0 && dr[ireturnStatusSys] != null && !(dr[ireturnStatusSys] is System.DBNull))
                {
                    item.ReturnStatusSys = System.Convert.ToInt32(dr[ireturnStatusSys]);
                }
                if (ilocationSys >= 0 && dr[ilocationSys] != null && !(dr[ilocationSys] is System.DBNull))
                {
                    item.LocationSys = System.Convert.ToInt32(dr[ilocationSys]);
                }
                if (iaccountSys >= 0 && dr[iaccountSys] != null && !(dr[iaccountSys] is System.DBNull))
                {
                    item.AccountSys = System.Convert.ToInt32(dr[iaccountSys]);
                }
                if (ieventSys >= 0 && dr[ieventSys] != null && !(dr[ieventSys] is System.DBNull))
                {
                    item.EventSys = System.Convert.ToInt32(dr[ieventSys]);
                }
                if (istartDate >= 0 && dr[istartDate] != null && !(dr[istartDate] is System.DBNull))
                {
                    item.StartDate = System.Convert.ToDateTime(dr[istartDate]);
                }
                if (idateUpdated >= 0 && dr[idateUpdated] != null && !(dr[idateUpdated] is System.DBNull))
                {
                    item.DateUpdated = System.Convert.ToDateTime(dr[idateUpdated]);
                }
                if (idateAdded >= 0 && dr[idateAdded] != null && !(dr[idateAdded] is System.DBNull))
                {
                    item.DateAdded = System.Convert.ToDateTime(dr[idateAdded]);
                }
                if (idateReturning >= 0 && dr[idateReturning] != null && !(dr[idateReturning] is System.DBNull))
                {
                    item.DateReturning = System.Convert.ToDateTime(dr[idateReturning]);
                }
                // Text columns use Convert.ToString, so a numeric cell is stored as its string
                // form.
                if (icomment >= 0 && dr[icomment] != null && !(dr[icomment] is System.DBNull))
                {
                    item.Comment = System.Convert.ToString(dr[icomment]);
                }
                if (ioutlookEntryID >= 0 && dr[ioutlookEntryID] != null && !(dr[ioutlookEntryID] is System.DBNull))
                {
                    item.OutlookEntryID = System.Convert.ToString(dr[ioutlookEntryID]);
                }
                if (istatus >= 0 && dr[istatus] != null && !(dr[istatus] is System.DBNull))
                {
                    item.Status = System.Convert.ToString(dr[istatus]);
                }
                if (ireturnStatus >= 0 && dr[ireturnStatus] != null && !(dr[ireturnStatus] is System.DBNull))
                {
                    item.ReturnStatus = System.Convert.ToString(dr[ireturnStatus]);
                }
                if (iprocessed >= 0 && dr[iprocessed] != null && !(dr[iprocessed] is System.DBNull))
                {
                    // Turns the integer into a flag: 0 gives false, and any other value, such as 2
                    // or -1, gives true. A boolean cell also works, since Convert.ToInt32(true) is
                    // 1.
                    item.Processed = System.Convert.ToInt32(dr[iprocessed]) == 0 ? false : true;
                }
                if (iautoReturnProcessed >= 0 && dr[iautoReturnProcessed] != null && !(dr[iautoReturnProcessed] is System.DBNull))
                {
                    item.AutoReturnProcessed = System.Convert.ToInt32(dr[iautoReturnProcessed]) == 0 ? false : true;
                }
                if (isync >= 0 && dr[isync] != null && !(dr[isync] is System.DBNull))
                {
                    item.Sync = System.Convert.ToInt32(dr[isync]) == 0 ? false : true;
                }
                if (iautoReturnStatus >= 0 && dr[iautoReturnStatus] != null && !(dr[iautoReturnStatus] is System.DBNull))
                {
                    item.AutoReturnStatus = System.Convert.ToInt32(dr[iautoReturnStatus]) == 0 ? false : true;
                }
                if (imodified >= 0 && dr[imodified] != null && !(dr[imodified] is System.DBNull))
                {
                    item.Modified = System.Convert.ToInt32(dr[imodified]) == 0 ? false : true;
                }
                if (icompanyCalendar >= 0 && dr[icompanyCalendar] != null && !(dr[icompanyCalendar] is System.DBNull))
                {
                    // An explicit 0 is the only value that clears CompanyCalendar's default of
                    // true.
                    item.CompanyCalendar = System.Convert.ToInt32(dr[icompanyCalendar]) == 0 ? false : true;
                }
                if (iuserSys >= 0 && dr[iuserSys] != null && !(dr[iuserSys] is System.DBNull))
                {
                    item.UserSys = System.Convert.ToInt32(dr[iuserSys]);
                }
                if (icontactSys >= 0 && dr[icontactSys] != null && !(dr[icontactSys] is System.DBNull))
                {
                    item.ContactSys = System.Convert.ToInt32(dr[icontactSys]);
                }
                // The name fields feed CreatorName; a missing column leaves them null.
                if (ifirstName >= 0 && dr[ifirstName] != null && !(dr[ifirstName] is System.DBNull))
                {
                    item.FirstName = System.Convert.ToString(dr[ifirstName]);
                }
                if (ilastName >= 0 && dr[ilastName] != null && !(dr[ilastName] is System.DBNull))
                {
                    item.LastName = System.Convert.ToString(dr[ilastName]);
                }

                // Without a ReturnStatusSys column the return status id is taken from the AutoReturnStatus column.
                if (ireturnStatusSys < 0 && iautoReturnStatus >= 0 && dr[iautoReturnStatus] != null && !(dr[iautoReturnStatus] is System.DBNull))
                {
                    // For example, AutoReturnStatus 4 with no ReturnStatusSys column gives
                    // AutoReturnStatus true, from the flag read above, and ReturnStatusSys 4. When
                    // a ReturnStatusSys column exists, even one holding DBNull, this branch is
                    // skipped.
                    item.ReturnStatusSys = System.Convert.ToInt32(dr[iautoReturnStatus]);
                }

                list.Add(item);
            }

            ((System.Collections.ArrayList)list).Sort();

            // The list was sorted just above with the non-generic ArrayList Sort, which compares
            // elements through their CompareTo and so orders them by ascending FutureStatusSys.
            // That sort is not stable, so items with equal keys may come out in any order.
            return list;
        }

        #region IComparable and IComparer interface Members

        /// <summary>
        /// Compares this item with obj through Compare; a null obj gives 1, so nulls sort before
        /// items.
        /// </summary>
        public int CompareTo(object obj)
        {
            return Compare(this, obj);
        }

        /// <summary>
        /// Typed overload that forwards to the object version, so both comparer interfaces share
        /// one rule.
        /// </summary>
        public int Compare(FutureStatusItem x, FutureStatusItem y)
        {
            return Compare((object)x, (object)y);
        }

        /// <summary>
        /// Null or DBNull sorts before any item and equals another null or DBNull; otherwise the
        /// two FutureStatusSys keys decide, so keys 3 and 7 give -1. A non-null argument that is
        /// not a FutureStatusItem makes the cast throw InvalidCastException.
        /// </summary>
        public int Compare(object x, object y)
        {
            int retVal = 0;
            if (x == null || x is System.DBNull)
            {
                if (y == null || y is System.DBNull)
                    retVal = 0;
                else
                    retVal = -1;
            }
            else if (y == null || y is System.DBNull)
                retVal = 1;
            else
                retVal = (((FutureStatusItem)x).FutureStatusSys.CompareTo(((FutureStatusItem)y).FutureStatusSys));
            return retVal;
        }

        #endregion

    }
}
