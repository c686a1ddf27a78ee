/*
 * Feeds UCMultipleUsers its groups and users through its two request events, waits for its tree to
 * fill, then checks a user and reads the selection back as ContactSys values, each followed by a
 * semicolon. The wait pumps the message queue because the test does not assume the nodes exist as
 * soon as Init returns.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using FenteNia;
using HelperLibrary.TreeList;
using Xunit;

public class UCMultipleUsersTests
{
    [Fact]
    public void UsersAreGroupedFromTheTwoRequestsAndACheckSelectsThem()
    {
        var groups = new DataSet();
        var g = groups.Tables.Add("Groups");
        g.Columns.Add("GroupSys", typeof(int)); g.Columns.Add("Name", typeof(string));
        g.Rows.Add(3, "Sales"); g.Rows.Add(4, "Empty group");
        var users = new DataSet();
        var u = users.Tables.Add("Users");
        u.Columns.Add("ContactSys", typeof(int)); u.Columns.Add("FirstName", typeof(string));
        u.Columns.Add("LastName", typeof(string)); u.Columns.Add("GroupSysList", typeof(string));
        // "3|" puts Ann in group 3. Bo's empty list puts him in no group, so he is expected only
        // under All, and the memberless group 4 is expected to be absent.
        u.Rows.Add(17, "Ann", "Lee", "3|"); u.Rows.Add(5, "Bo", "Ng", "");

        var control = new UCMultipleUsers();
        int changes = 0;
        control.EventGetOrganizationGroups += p => groups;
        control.EventGetUsers += p => users;
        control.Changed += (s, e) => changes++;
        control.AddHeaders();
        control.Init();
        var tree = control.Controls.OfType<TreeListView>().Single();
        var watch = Stopwatch.StartNew();
        // The loop polls for up to 20 seconds until some top node has children. If it times out,
        // the asserts below fail.
        while (!tree.Nodes.Any(n => n.Nodes.Count > 0) && watch.Elapsed < TimeSpan.FromSeconds(20)) { Application.DoEvents(); Thread.Sleep(50); }

        Assert.Equal(new[] { "All", "Sales" }, tree.Nodes.Select(n => n.Cells[0].ToString()));
        Assert.Equal(2, tree.Nodes.Single(n => n.Id == 0).Nodes.Count);
        var annInSales = tree.Nodes.Single(n => n.Id == 3).Nodes.Single();
        // Checking Ann under Sales selects her everywhere: the selection becomes "17;", Changed
        // fires once, and her node under All is checked too.
        annInSales.ChangeCheckBoxToNext(TreeListViewAction.UserClicked, CheckState.Checked);

        Assert.Equal("17;", control.SelectedUsersString);
        Assert.Equal(1, changes);
        Assert.True(tree.Nodes.Single(n => n.Id == 0).Nodes.Single(n => n.Id == 17).Checked);

        // A selection given out of order is still searched right: checking Bo again adds no copy.
        control.SelectedUsersString = "17;5;";
        // Bo is already in the selection, so checking him must not add him twice. The expected
        // "5;17;" is in ascending order, not in the order that was set.
        tree.Nodes.Single(n => n.Id == 0).Nodes.Single(n => n.Id == 5).ChangeCheckBoxToNext(TreeListViewAction.UserClicked, CheckState.Checked);
        Assert.Equal("5;17;", control.SelectedUsersString);
    }
}
