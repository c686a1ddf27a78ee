using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using FenteNia;
using HelperLibrary;
using Xunit;

public class SyncEngineTests
{
    static DataSet Table(string name, params (string Column, Type Type)[] columns)
    {
        var table = new DataTable(name);
        foreach (var c in columns) table.Columns.Add(c.Column, c.Type);
        var ds = new DataSet();
        ds.Tables.Add(table);
        return ds;
    }

    static Dictionary<string, object> Values(ArrayList<Item> request) =>
        request.ToDictionary(i => (string)i.Value, i => i.Tag);

    [Fact]
    public void OneUsersCalendarIsTurnedIntoFutureStatusesToAddUpdateAndRemove()
    {
        string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(folder);
        DateTime day = DateTime.Today.AddDays(1);
        File.WriteAllLines(Path.Combine(folder, "ann@example.test"), new[]
        {
            $"NEW-1\t{day:yyyy-MM-dd} 09:00\t{day:yyyy-MM-dd} 10:00\tDentist\tTown\tBusy\tNormal",
            $"OLD-2\t{day:yyyy-MM-dd} 13:00\t{day:yyyy-MM-dd} 15:30\tBoard meeting\tRoom 4\tBusy\tNormal",
            $"FREE-3\t{day:yyyy-MM-dd} 16:00\t{day:yyyy-MM-dd} 17:00\tGym\t\tFree\tNormal",
            $"LATE-4\t{day.AddDays(30):yyyy-MM-dd} 09:00\t{day.AddDays(30):yyyy-MM-dd} 10:00\tToo far\t\tBusy\tNormal",
        });
        ExchangeEngine.Initialize(new Uri(folder).AbsoluteUri, "corp", "sync", "secret");

        var stored = Table("FutureStatuses", ("FutureStatusSys", typeof(int)), ("StatusSys", typeof(int)), ("OutlookEntryID", typeof(string)),
                           ("AutoReturnStatus", typeof(bool)), ("ReturnStatusSys", typeof(int)));
        stored.Tables[0].Rows.Add(10, 7, "OLD-2", true, 1);
        stored.Tables[0].Rows.Add(11, 5, "GONE-9", false, 1);
        var sets = new List<Dictionary<string, object>>();
        var removes = new List<Dictionary<string, object>>();
        var asked = new List<Dictionary<string, object>>();
        DelegateRequest get = p => { asked.Add(Values(p)); return stored; };
        DelegateRequest set = p => { sets.Add(Values(p)); return null; };
        DelegateRequest remove = p => { removes.Add(Values(p)); return null; };
        var template = new EXTemplate { AutoBusySync = true, AutoBusySyncStatus = 5, AutoBusyReturn = true, AutoBusyReturnStatus = 1, NumberOfDays = 7, ShowLocationWithStatus = true };

        SyncEngine.EventGetFutureStatuses += get;
        SyncEngine.EventSetFutureStatusAsync += set;
        SyncEngine.EventRemoveFutureStatusAsync += remove;
        try
        {
            var engine = new SyncEngine(42, 420, "ann", template, "ann@example.test");
            engine.Start();

            Assert.Equal(1, engine.CounterAdded);
            Assert.Equal(1, engine.CounterUpdated);
            Assert.Equal(1, engine.CounterRemoved);
        }
        finally
        {
            SyncEngine.EventGetFutureStatuses -= get;
            SyncEngine.EventSetFutureStatusAsync -= set;
            SyncEngine.EventRemoveFutureStatusAsync -= remove;
        }

        Assert.Equal(42, asked.Single()["ContactSys"]);
        var added = sets.Single(s => (string)s["OutlookEntryID"] == "NEW-1");
        Assert.False(added.ContainsKey("FutureStatusSys"));
        Assert.Equal(5, added["StatusSys"]);
        Assert.Equal("Dentist (Town)", added["Comment"]);
        Assert.Equal(day.AddHours(9), added["StartDate"]);
        Assert.Equal(day.AddHours(10), added["ReturningDate"]);
        var updated = sets.Single(s => (string)s["OutlookEntryID"] == "OLD-2");
        Assert.Equal(10, updated["FutureStatusSys"]);
        Assert.Equal(7, updated["StatusSys"]);
        Assert.Equal(day.AddHours(15.5), updated["ReturningDate"]);
        Assert.Equal(11, removes.Single()["FutureStatusSys"]);
        Assert.Equal(2, sets.Count);
    }

    [Fact]
    public void AMailboxWithoutACalendarFileGivesTheNoMailboxError()
    {
        string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(folder);
        ExchangeEngine.Initialize(new Uri(folder).AbsoluteUri, "corp", "sync", "secret");

        var error = Assert.ThrowsAny<Exception>(() => ExchangeEngine.GetAppointments("bob", DateTime.Today, DateTime.Today.AddDays(1), "bob@example.test"));
        Assert.Equal("The SMTP address has no mailbox associated with it.", error.Message);
        Assert.True(ExchangeEngine.TestConnection(new Uri(folder).AbsoluteUri, "corp", "sync", "secret"));
        Assert.ThrowsAny<Exception>(() => ExchangeEngine.TestConnection("http://127.0.0.1/EWS/Exchange.asmx", "corp", "sync", "secret"));
    }

    [Fact]
    public void PrivateEventsHideTheirSubjectWhenTheTemplateSaysSo()
    {
        var template = new EXTemplate { SetCommentForPrivateEvents = true, ShowLocationWithStatus = true };
        var hidden = new MapAppointmentItem { Sensitivity = EBSensitivity.Private, Subject = "Doctor", Location = "Clinic" };
        var shown = new MapAppointmentItem { Sensitivity = EBSensitivity.Normal, Subject = "Review", Location = "" };

        Assert.Equal("Private Event (Clinic)", hidden.GetSubject(template));
        Assert.Equal("Review", shown.GetSubject(template));
    }

    [Fact]
    public void TemplatesAreReadFromTheirRowsWithEveryFlagWhenTheOrganizationHasOne()
    {
        var ds = new DataSet();
        var table = ds.Tables.Add("Templates");
        foreach (var field in typeof(EXTemplate).GetFields().Where(f => f.FieldType == typeof(bool) || f.FieldType == typeof(int)))
            table.Columns.Add(field.Name, field.FieldType);
        table.Columns.Add("OrganizationSys", typeof(int));
        table.Columns.Add("ContactSysList", typeof(string));
        table.Columns.Add("OrganizationName", typeof(string));
        var full = table.NewRow();
        foreach (DataColumn c in table.Columns) full[c] = c.DataType == typeof(bool) ? (object)false : 0;
        full["OrganizationSys"] = 3; full["ContactSysList"] = "4;9;"; full["OrganizationName"] = "Acme";
        full["HasTemplate"] = true; full["AutoBusySync"] = true; full["NumberOfDays"] = 14;
        table.Rows.Add(full);
        var empty = table.NewRow();
        foreach (DataColumn c in table.Columns) empty[c] = c.DataType == typeof(bool) ? (object)false : 0;
        empty["OrganizationSys"] = 8; empty["ContactSysList"] = ""; empty["OrganizationName"] = "Other"; empty["AutoBusySync"] = true;
        table.Rows.Add(empty);

        var templates = EXTemplate.GetTemplates(ds);

        Assert.True(templates[3].HasTemplate);
        Assert.True(templates[3].AutoBusySync);
        Assert.Equal(14, templates[3].NumberOfDays);
        Assert.Equal("4;9;", templates[3].ContactSysList);
        Assert.False(templates[8].HasTemplate);
        Assert.False(templates[8].AutoBusySync);
        Assert.Empty(EXTemplate.GetTemplates(null));
    }

    [Fact]
    public void FutureStatusesAreReadSortedByTheirId()
    {
        var ds = Table("FutureStatuses", ("FutureStatusSys", typeof(int)), ("StatusSys", typeof(int)), ("OutlookEntryID", typeof(string)),
                       ("Comment", typeof(string)), ("AutoReturnStatus", typeof(int)));
        ds.Tables[0].Rows.Add(30, 2, "B", "second", 0);
        ds.Tables[0].Rows.Add(12, 4, DBNull.Value, "first", 6);

        var items = FutureStatusItem.Create(ds);

        Assert.Equal(new[] { 12, 30 }, items.Select(i => i.FutureStatusSys));
        Assert.Equal("first", items[0].Comment);
        Assert.Equal(6, items[0].ReturnStatusSys);
        Assert.True(items[0].AutoReturnStatus);
        Assert.Null(FutureStatusItem.Create(null));
    }
}
