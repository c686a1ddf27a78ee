/*
 * Shows organization users grouped under group rows in a tri-state checkbox tree list, and keeps a
 * sorted list of the contact ids that are checked. Init clears the tree, asks the
 * EventGetOrganizationGroups handler for groups, adds one row per group plus an "All" row with id
 * 0, and starts the background worker. DoWork fetches users through EventGetUsers and files each
 * one under every group it belongs to and under All; the completion handler then builds the child
 * rows on the UI thread through FillTree. Checking a user row updates SelectedUsers, raises
 * Changed and mirrors the check onto every other row for the same contact. Both request events are
 * invoked without null checks, so handlers must be attached before Init runs.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using HelperLibrary;
using HelperLibrary.TreeList;

namespace FenteNia
{
    public class UCMultipleUsers : UserControl
    {
        private IContainer components;
        private TreeListView tlvUsers;
        private ImageList imageList;
        #region DB_ACCESS

        /// <summary>
        /// Raised only when the selection really changes, not when a check event repeats a state
        /// that is already recorded.
        /// </summary>
        public event EventHandler Changed;
        /// <summary>
        /// Invoked by Init with a null argument; the returned DataSet's first table must have Name
        /// and GroupSys columns.
        /// </summary>
        public event DelegateRequest EventGetOrganizationGroups;
        /// <summary>
        /// Invoked on the worker thread with a null argument, and its result is handed to
        /// UserInfo.Create.
        /// </summary>
        public event DelegateRequest EventGetUsers;
        #endregion

        private TreeListColumn groupLastNameHeader;
        private TreeListColumn FirstNameHeader;

        /// <summary>
        /// ContactSys ids of checked users, kept in ascending order by BinaryAdd so that
        /// BinarySearch can find them; the check handler adds an id only when the search misses.
        /// </summary>
        private ArrayList<int> SelectedUsers = new ArrayList<int>();

        /// <summary>
        /// Keyed by group id, with 0 for All; each inner list is keyed by ContactSys. Init fills it
        /// with empty buckets, DoWork fills them with users, and FillTree reads them.
        /// </summary>
        private MapArrayList<int, MapArrayList<int, UserInfo>> groupedUsers = new MapArrayList<int, MapArrayList<int, UserInfo>>();

        public int organizationSys = 0;

        BackgroundWorker bWorker;

        public UCMultipleUsers()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.tlvUsers = new HelperLibrary.TreeList.TreeListView();
            this.imageList = new System.Windows.Forms.ImageList(this.components);
            this.bWorker = new System.ComponentModel.BackgroundWorker();
            ((System.ComponentModel.ISupportInitialize)(this.tlvUsers)).BeginInit();
            this.SuspendLayout();
            // 
            // tlvUsers
            // 
            this.tlvUsers.AllowColumnReorder = false;
            this.tlvUsers.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tlvUsers.FitToPageWidth = false;
            this.tlvUsers.Images = this.imageList;
            this.tlvUsers.IsPrintFooter = true;
            this.tlvUsers.Location = new System.Drawing.Point(0, 0);
            this.tlvUsers.MultiSelect = false;
            this.tlvUsers.Name = "tlvUsers";
            this.tlvUsers.PageOrientation = HelperLibrary.PrintPageOrientation.Portrait;
            this.tlvUsers.PrintAllRows = true;
            this.tlvUsers.PrintTitle = "";
            this.tlvUsers.PrintWithDisplayedRowHeight = false;
            this.tlvUsers.Size = new System.Drawing.Size(510, 462);
            this.tlvUsers.TabIndex = 0;
            this.tlvUsers.NodeCheckStateChanged += new HelperLibrary.TreeList.NodeEventHandler(this.tlvUsers_NodeCheckStateChanged);
            // 
            // imageList
            // 
            this.imageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
            this.imageList.ImageSize = new System.Drawing.Size(16, 16);
            this.imageList.TransparentColor = System.Drawing.Color.Transparent;
            // 
            // bWorker
            // 
            this.bWorker.DoWork += new System.ComponentModel.DoWorkEventHandler(this.bWorker_DoWork);
            this.bWorker.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.bWorker_RunWorkerCompleted);
            // 
            // UCMultipleUsers
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tlvUsers);
            this.Name = "UCMultipleUsers";
            this.Size = new System.Drawing.Size(510, 462);
            this.Load += new System.EventHandler(this.UCMultipleUsers_Load);
            ((System.ComponentModel.ISupportInitialize)(this.tlvUsers)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private void UCMultipleUsers_Load(object sender, EventArgs e)
        {
            // Columns must exist before Init adds rows with two cells.
            AddHeaders();
        }

        #region Manage The Nodes with checked changes situations and cascading downward
        private void tlvUsers_NodeCheckStateChanged(object sender, NodeEventArgs e)
        {
            try
            {
                int nIndex = 0;

                Node checkedNode = e.Node;

                // Group rows carry no Tag, so only user rows get past this check.
                if (checkedNode == null || checkedNode.Tag == null)
                    return;

                int currentUserSys = (checkedNode.Tag as UserInfo).ContactSys;

                // Example: with SelectedUsers {3, 8}, checking user 5 gives a negative index, and
                // BinaryAdd yields {3, 5, 8}; unchecking 8 finds index 2 and removes it.
                nIndex = SelectedUsers.BinarySearch(currentUserSys);

                if (checkedNode.Checked)
                {
                    if (nIndex < 0)
                    {
                        SelectedUsers.BinaryAdd(currentUserSys);
                        if (Changed != null) Changed(this, EventArgs.Empty);
                    }
                }
                else
                {
                    if (nIndex >= 0)
                    {
                        SelectedUsers.RemoveAt(nIndex);
                        if (Changed != null) Changed(this, EventArgs.Empty);
                    }
                }

                tlvUsers.BeginUpdate();

                // The same contact can appear under several groups and under All, so every copy is
                // brought into line with the row the user clicked.
                foreach (Node node in tlvUsers.Nodes)
                {
                    foreach (Node childar in node.Nodes)
                    {
                        if ((childar.Tag as UserInfo).ContactSys == currentUserSys)
                        {
                            // Copies already in the target state are skipped. If changing a copy
                            // re-enters this handler, the search above finds the id already
                            // recorded, so Changed is not raised a second time.
                            if (childar.Checked != checkedNode.Checked)
                                childar.ChangeCheckBoxToNext(TreeListViewAction.UserClicked, (checkedNode.Checked) ? CheckState.Checked : CheckState.Unchecked);
                        }
                    }
                }

                tlvUsers.EndUpdate();

            }
            catch (Exception ex)
            {
                AdvMessageBox.Show(ex, "Error");
            }
        }
        #endregion

        #region Organization Users
        /// <summary>
        /// Runs off the UI thread and relies on Init having already created one empty bucket per
        /// group.
        /// </summary>
        private void bWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            UserInfo[] users = UserInfo.Create(EventGetUsers(null));

            foreach (MapItem<int, MapArrayList<int, UserInfo>> item in groupedUsers)
            {
                foreach (UserInfo user in users)
                {
                    // Skips a contact already in this bucket, so duplicate users in the result are
                    // added only once.
                    if (item.Value.BinarySearch(user.ContactSys) < 0)
                    {
                        // Example: a user with GroupSysList {2, 7} goes into buckets 0, 2 and 7
                        // but not 5. GroupSysList is searched with BinarySearch, so it must be
                        // sorted.
                        if (item.Key == 0 || user.GroupSysList.BinarySearch(item.Key) >= 0)
                        {
                            item.Value.BinaryAdd(new MapItem<int, UserInfo>(user.ContactSys, user));
                        }
                    }
                }
            }
        }

        private void bWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            MethodInvoker methodInvoker = null;
            try
            {
                // On cancel or disposal, the handler returns before the wait cursor is cleared.
                if (e.Cancelled || this.IsDisposed)
                    return;
                // If the handler is called off the UI thread, it posts itself back to the UI
                // thread and stops here.
                if (this.InvokeRequired)
                {
                    if (methodInvoker == null)
                    {
                        methodInvoker = delegate
                        {
                            bWorker_RunWorkerCompleted(sender, e);
                        };
                    }
                    this.BeginInvoke(methodInvoker);
                    return;
                }
                this.UseWaitCursor = false;
                if (e.Error != null)
                {
                    AdvMessageBox.Show(e.Error);
                }
                else
                {
                    // Check boxes become editable only after a load that ended without error.
                    tlvUsers.AllowCheckBoxEdit = true;
                    FillTree();
                }
            }
            catch (Exception err)
            {
                AdvMessageBox.Show(err);
            }
        }
        #endregion

        public void AddHeaders()
        {
            tlvUsers.BeginInit();

            groupLastNameHeader = new TreeListColumn("Group / Last Name");
            FirstNameHeader = new TreeListColumn("First Name");

            groupLastNameHeader.Caption = "Group / Last Name";
            groupLastNameHeader.AutoSize = true;
            groupLastNameHeader.MinWidth = 100;
            // Equal ratios split spare width evenly between the two columns, with neither column
            // going below 100.
            groupLastNameHeader.AutoSizeRatio = 50.0f;
            groupLastNameHeader.Width = 210;

            FirstNameHeader.Caption = "First Name";
            FirstNameHeader.AutoSize = true;
            FirstNameHeader.MinWidth = 100;
            FirstNameHeader.AutoSizeRatio = 50.0f;
            FirstNameHeader.Width = 210;


            tlvUsers.Columns.AddRange(new TreeListColumn[] { groupLastNameHeader, FirstNameHeader});

            tlvUsers.EndInit();
        }


        public void Init()
        {
            try
            {
                tlvUsers.Update();
                // Clearing both the rows and the buckets lets Init be called again without
                // leftovers from the previous load.
                tlvUsers.Nodes.Clear();
                groupedUsers.Clear();

                this.UseWaitCursor = true;
                DataSet ds = EventGetOrganizationGroups(null);
                //Insert new Node here;
                if (ds != null && ds.Tables[0].Rows.Count != 0)
                {

                    int nameIndex = ds.Tables[0].Columns.IndexOf("Name");
                    int nGroupSysIndex = ds.Tables[0].Columns.IndexOf("GroupSys");

                    int nchildarCounter = 0;
                    foreach (DataRow dr in ds.Tables[0].Rows)
                    {
                        Node node = new Node();
                        node.SetData(new Cell[]
                        {
                            new Cell(dr[nameIndex]),
                            new Cell()
                        });
                        node.RowFormat = new TextFormatting();
                        node.RowFormat.BackColor = Color.Silver;
                        // GroupSys becomes the row id, and FillTree uses it to find the matching
                        // bucket in groupedUsers.
                        node.Id = Convert.ToInt32(dr[nGroupSysIndex]);
                        node.ImageId = 0;
                        node.CheckBoxStyle = CheckBoxStyles.PartiallyCheckedFirst;
                        node.CheckBoxType = CheckBoxTypes.TriState;

                        tlvUsers.Nodes.Add(node);
                        groupedUsers.BinaryAdd(new MapItem<int, MapArrayList<int, UserInfo>>(node.Id, new MapArrayList<int, UserInfo>()));

                        nchildarCounter++;
                    }
                }

                // The All row uses id 0, which DoWork treats as the bucket that receives every
                // user.
                Node nodeAll = new Node();
                nodeAll.SetData(new Cell[]
                        {
                            new Cell("All"),
                            new Cell()
                        });
                nodeAll.RowFormat = new TextFormatting();
                nodeAll.RowFormat.BackColor = Color.Silver;
                nodeAll.Id = 0;
                nodeAll.ImageId = 0;
                nodeAll.CheckBoxStyle = CheckBoxStyles.PartiallyCheckedFirst;
                nodeAll.CheckBoxType = CheckBoxTypes.TriState;

                tlvUsers.Nodes.Add(nodeAll);
                groupedUsers.BinaryAdd(new MapItem<int, MapArrayList<int, UserInfo>>(nodeAll.Id, new MapArrayList<int, UserInfo>()));

                // RunWorkerAsync throws InvalidOperationException if a previous load is still
                // running; the catch below reports it.
                bWorker.RunWorkerAsync();
                this.UseWaitCursor = bWorker.IsBusy;

                tlvUsers.EndUpdate();
            }
            catch (Exception ex)
            {
                AdvMessageBox.Show(ex);
            }
        }

        private void FillTree()
        {
            try
            {
                tlvUsers.SuspendLayout();
                tlvUsers.BeginUpdate();
                // Walks the rows backwards because empty group rows are removed during the loop.
                for (int i = tlvUsers.Nodes.Count - 1; i >= 0; i--)
                {
                    Node node = tlvUsers.Nodes[i];
                    // Dropping the old children keeps a repeat fill from doubling the rows.
                    node.Nodes.Clear();
                    if (node.Id >= 0)
                    {
                        int index = groupedUsers.BinarySearch(Convert.ToInt32(node.Id));
                        if (index >= 0)
                        {
                            foreach (MapItem<int, UserInfo> ar in groupedUsers[index].Value)
                            {
                                Node childar = new Node();
                                childar.RowFormat = new TextFormatting();
                                childar.RowFormat.BackColor = Color.Bisque;
                                childar.SetData(new Cell[]
                                                    {
                                                        new Cell(ar.Value.LastName),
                                                        new Cell(ar.Value.FirstName)
                                                    });
                                childar.ImageId = 1;
                                childar.Tag = ar.Value;
                                childar.Id = ar.Key;
                                childar.CheckBoxStyle = CheckBoxStyles.PartiallyCheckedFirst;
                                childar.CheckBoxType = CheckBoxTypes.TriState;
                                node.Nodes.Add(childar);
                                // Every new row starts unchecked and is checked only if its
                                // contact is in SelectedUsers, so a selection set through
                                // SelectedUsersString before the load shows up here.
                                childar.ChangeCheckBoxToNext(TreeListViewAction.UserClicked, CheckState.Unchecked);

                                if (SelectedUsers != null && SelectedUsers.Count > 0)
                                {
                                    // A linear scan over the sorted list is enough here; the loop
                                    // stops at the first match.
                                    foreach (int userSys in SelectedUsers)
                                    {
                                        if (userSys == ar.Value.ContactSys)
                                        {
                                            childar.ChangeCheckBoxToNext(TreeListViewAction.UserClicked, CheckState.Checked);
                                            break;
                                        }
                                    }
                                }
                            }
                        }
                        // The All row is expanded and focused so that users are visible at once.
                        if (node.Id == 0)
                        {
                            node.Expand();
                            tlvUsers.SelectNode(node);
                            tlvUsers.FocusedNode = node;
                        }
                    }
                    // Groups with no members are removed from the tree, including any whose id has
                    // no bucket.
                    if (node.Nodes.Count == 0)
                    {
                        tlvUsers.Nodes.Remove(node);
                    }
                }

                tlvUsers.Sort();
                tlvUsers.EndUpdate();
                tlvUsers.ResumeLayout();
            }
            catch (Exception ex)
            {
                AdvMessageBox.Show(ex, "Error");
            }
        }
        public String SelectedUsersString
        {
            get
            {
                StringBuilder newStr = new StringBuilder();
                // Example: {3, 5, 8} gives "3;5;8;", with a trailing separator.
                foreach (int users in SelectedUsers)
                {
                    newStr.Append(users);
                    newStr.Append(";");
                }
                return newStr.ToString();
            }
            set
            {
                // The setter replaces the selection but does not re-check rows already in the tree
                // and does not raise Changed; the new ids take effect at the next FillTree.
                SelectedUsers.Clear();
                // Empty entries are dropped, so the trailing ";" from the getter reads back
                // cleanly. A null value or a non-numeric entry throws.
                string[] values = value.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
                foreach (string nextUser in values)
                {
                    SelectedUsers.BinaryAdd(Convert.ToInt32(nextUser));
                }

            }
        }
    }
}
