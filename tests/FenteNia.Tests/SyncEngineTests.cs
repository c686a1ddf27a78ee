/*
 * Tests three readers of sync data, each fed a DataSet built by hand with only the columns that
 * reader needs. The first checks how a template hides the subject of a private appointment. The
 * second checks templates read from rows and indexed by their OrganizationSys value. The third
 * checks future statuses read from rows. The last two also check null input: GetTemplates(null)
 * gives an empty collection, while FutureStatusItem.Create(null) gives null.
 */
using System;
using System.Data;
using System.Linq;
using FenteNia;
using Xunit;

public class SyncEngineTests
{
    /// <summary>
    /// Columns are added in the order given, so a test can call Rows.Add with plain values in that
    /// same order.
    /// </summary>
    static DataSet Table(string name, params (string Column, Type Type)[] columns)
    {
        var table = new DataTable(name);
        foreach (var c in columns) table.Columns.Add(c.Column, c.Type);
        var ds = new DataSet();
        ds.Tables.Add(table);
        return ds;
    }

    [Fact]
    public void PrivateEventsHideTheirSubjectWhenTheTemplateSaysSo()
    {
        var template = new EXTemplate { SetCommentForPrivateEvents = true, ShowLocationWithStatus = true };
        var hidden = new MapAppointmentItem { Sensitivity = EBSensitivity.Private, Subject = "Doctor", Location = "Clinic" };
        var shown = new MapAppointmentItem { Sensitivity = EBSensitivity.Normal, Subject = "Review", Location = "" };

        // The private item's subject is replaced and its location is added in parentheses. The
        // normal item keeps its subject, and its empty location adds nothing.
        Assert.Equal("Private Event (Clinic)", hidden.GetSubject(template));
        Assert.Equal("Review", shown.GetSubject(template));
    }

    [Fact]
    public void TemplatesAreReadFromTheirRowsWithEveryFlagWhenTheOrganizationHasOne()
    {
        var ds = new DataSet();
        var table = ds.Tables.Add("Templates");
        // One column for each public bool or int field of EXTemplate, named after the field, so
        // every flag the reader looks for has a cell.
        foreach (var field in typeof(EXTemplate).GetFields().Where(f => f.FieldType == typeof(bool) || f.FieldType == typeof(int)))
            table.Columns.Add(field.Name, field.FieldType);
        table.Columns.Add("OrganizationSys", typeof(int));
        table.Columns.Add("ContactSysList", typeof(string));
        table.Columns.Add("OrganizationName", typeof(string));
        var full = table.NewRow();
        // Every cell is filled first (false for bool columns, 0 for the rest), and then only the
        // values under test are overwritten.
        foreach (DataColumn c in table.Columns) full[c] = c.DataType == typeof(bool) ? (object)false : 0;
        full["OrganizationSys"] = 3; full["ContactSysList"] = "4;9;"; full["OrganizationName"] = "Acme";
        full["HasTemplate"] = true; full["AutoBusySync"] = true; full["NumberOfDays"] = 14;
        table.Rows.Add(full);
        var empty = table.NewRow();
        foreach (DataColumn c in table.Columns) empty[c] = c.DataType == typeof(bool) ? (object)false : 0;
        // This row sets AutoBusySync but leaves HasTemplate false. The asserts below expect
        // AutoBusySync to come back false, so flags count only for a row that has a template.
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
        // Ids 30 and 12 are added out of order to show that Create sorts them. The DBNull
        // OutlookEntryID shows a null cell is accepted.
        ds.Tables[0].Rows.Add(30, 2, "B", "second", 0);
        ds.Tables[0].Rows.Add(12, 4, DBNull.Value, "first", 6);

        var items = FutureStatusItem.Create(ds);

        Assert.Equal(new[] { 12, 30 }, items.Select(i => i.FutureStatusSys));
        Assert.Equal("first", items[0].Comment);
        // The single AutoReturnStatus value 6 is expected to give both ReturnStatusSys 6 and a
        // true AutoReturnStatus.
        Assert.Equal(6, items[0].ReturnStatusSys);
        Assert.True(items[0].AutoReturnStatus);
        Assert.Null(FutureStatusItem.Create(null));
    }
}
