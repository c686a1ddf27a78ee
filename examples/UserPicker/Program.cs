// One short example of FenteNia's user picker (UCMultipleUsers) doing the host's part: a window with
// the picker for the organization whose id is the first argument, its two requests answered through
// the EvtaRio data access against the database of the EvtaRio Server Service's settings, and the
// selection shown each time it changes.
using System;
using System.Windows.Forms;
using DACommon;
using FenteNia;
using GlobalLibrary;
using HelperLibrary;
using RenriVio;

static class Program
{
    [STAThread]
    static void Main(string[] args)
    {
        int organizationSys = int.Parse(args[0]);
        var settings = new JalvoBexSettings(string.Format(Global.EvtaRioServerRootKey, "EvtaRio Server Service"));
        DataAccess.ConnectionString = settings.GetConnectionString();
        var data = new EvtaRioServerDataAccess(settings);
        ArrayList<Item> Organization()
        {
            var parameters = new ArrayList<Item>();
            parameters.Add(new Item("OrganizationSys", organizationSys));
            return parameters;
        }

        var picker = new UCMultipleUsers { Dock = DockStyle.Fill, organizationSys = organizationSys };
        var selection = new Label { Dock = DockStyle.Bottom, Text = "Selected: " };
        picker.EventGetOrganizationGroups += parameters => data.EX_GetOrganizationGroups(Organization());
        picker.EventGetUsers += parameters => data.EX_GetOrganizationUsers(Organization());
        picker.Changed += (sender, e) => selection.Text = "Selected: " + picker.SelectedUsersString;
        var window = new Form { Text = "Users of organization " + organizationSys, Width = 480, Height = 420 };
        window.Controls.Add(picker);
        window.Controls.Add(selection);
        picker.AddHeaders();
        window.Shown += (sender, e) => picker.Init();
        Application.Run(window);
    }
}
