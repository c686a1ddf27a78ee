/*
 * Turns the first table of a DataSet into sync templates keyed by OrganizationSys. For the Busy,
 * Out of Office, Tentative and Free states, a template holds whether matching appointments are
 * synced, whether they auto-return and which status ids to use. SyncEngine reads these flags and
 * ids while building its requests. A null DataSet yields an empty dictionary.
 */
using System;
using System.Collections.Generic;
using System.Data;

namespace FenteNia
{
    public class EXTemplate
    {
        public bool AutoBusySync;
        public bool AutoBusyReturn;

        public bool AutoOutOfOfficeReturn;
        public bool AutoOutOfOfficeSync;

        public bool AutoTentativeSync;
        public bool AutoTentativeReturn;

        public bool AutoFreeSync;
        public bool AutoFreeReturn;

        public bool ShowLocationWithStatus;

        public bool SetCommentForPrivateEvents;
        public bool SetCommentForPersonalEvents;
        public bool SetCommentForConfidentialEvents;

        public bool SyncAll;

        public int AutoTentativeSyncStatus;
        public int AutoTentativeReturnStatus;

        public int AutoFreeSyncStatus;
        public int AutoFreeReturnStatus;

        public int AutoOutOfOfficeSyncStatus;
        public int AutoOutOfOfficeReturnStatus;

        public int AutoBusySyncStatus;
        public int AutoBusyReturnStatus;

        public int NumberOfDays;
        public string ContactSysList;

        public string OrganizationName;

        public bool HasTemplate;

        public DataSet Statuses;

        /// <summary>
        /// A row whose HasTemplate is not set keeps its bool fields false and its int fields zero,
        /// including NumberOfDays and the status ids. When OrganizationSys repeats, the later row
        /// replaces the earlier one in the dictionary.
        /// </summary>
        public static Dictionary<int, EXTemplate> GetTemplates(DataSet ds)
        {
            if (ds == null)
            {
                return new Dictionary<int, EXTemplate>();
            }

            Dictionary<int, EXTemplate> dic = new Dictionary<int,EXTemplate>();
            foreach(DataRow dr in ds.Tables[0].Rows)
            {
                int org = Convert.ToInt32(dr["OrganizationSys"]);
                EXTemplate template = new EXTemplate();
                template.ContactSysList = dr["ContactSysList"].ToString();
                template.OrganizationName = dr["OrganizationName"].ToString();
                // Accepts the text "1" or "true" in any letter case. Any other value, DBNull
                // included, counts as no template.
                template.HasTemplate = dr["HasTemplate"].ToString() == "1" || dr["HasTemplate"].ToString().ToLower() == "true";
                if (template.HasTemplate)
                {
                    // Reflection copies every public bool and int field from the row column of the
                    // same name, so the query must return one column per such field. String and
                    // DataSet fields are skipped here and are set above or not at all.
                    System.Reflection.FieldInfo[] fi = typeof(EXTemplate).GetFields(System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public);
                    foreach (System.Reflection.FieldInfo info in fi)
                    {
                        if (info.FieldType == typeof(bool))
                        {
                            info.SetValue(template, Convert.ToBoolean(dr[info.Name]));
                        }
                        else if (info.FieldType == typeof(int))
                        {
                            info.SetValue(template, Convert.ToInt32(dr[info.Name]));
                        }
                    }
                }
                if (dic.ContainsKey(org))
                {
                    dic[org] = template;
                }
                else
                {
                    dic.Add(org, template);
                }
            }
            return dic;
        }

        /// <summary>
        /// Returns the organization name as the display text for the template.
        /// </summary>
        public override string ToString()
        {
            return OrganizationName;
        }
    }
}
