/*
 * Runs TAPI against a tab-separated lines file named by ATAPI_LINES_FILE. "line" records give a
 * provider, a line name and its comma-separated extensions, and "call" records appended later are
 * expected to raise AddressStatusChanged. Events are awaited with SpinUntil while they arrive, so
 * they are counted under a lock or with Interlocked. Each test clears the variable and shuts TAPI
 * down in finally, so the temp file does not reach other tests.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using GlobalTAPI;
using Xunit;

public class TapiTests
{
    [Fact]
    public void ACallOnARegisteredExtensionIsReportedWhenItConnectsAndWhenItEnds()
    {
        string file = Path.GetTempFileName();
        File.WriteAllText(file, "line\tTest TSP\tLine 1\t201,202\nline\tOther TSP\tLine 9\t900\n");
        Environment.SetEnvironmentVariable("ATAPI_LINES_FILE", file);
        var events = new List<AddressStatusChangedEventArgs>();
        var tapi = new TAPI();
        tapi.AddressStatusChanged += (s, e) => { lock (events) events.Add(e); };
        try
        {
            // Without an extension list, registering "Test TSP" returns 2, one for each extension
            // on its line. Extension 900 belongs to the other provider and stays unregistered.
            Assert.Equal(2, tapi.RegisterTAPI("Test TSP"));
            Assert.True(tapi.ContainsAddress("202"));
            Assert.False(tapi.ContainsAddress("900"));

            // Fields: extension, call id, state, remote number and remote name. The asserts expect
            // the number to be shown as 555-123-4567 in parentheses after the name, and IsCaller
            // to be false.
            File.AppendAllText(file, "call\t202\t7\tConnected\t5551234567\tAnn Lee\t202\t\n");
            Assert.True(SpinWait.SpinUntil(() => { lock (events) return events.Count == 1; }, TimeSpan.FromSeconds(10)));
            // Lines are registered whole while a call is up, even with no one listening yet.
            var unwatched = new TAPI();
            // A second instance can register while the call is up, and its Shutdown must not stop
            // the first instance: the Disconnected record below is still expected to reach it.
            Assert.Equal(2, unwatched.RegisterTAPI("Test TSP"));
            unwatched.Shutdown();
            File.AppendAllText(file, "call\t202\t7\tDisconnected\t5551234567\tAnn Lee\t202\t\n");
            Assert.True(SpinWait.SpinUntil(() => { lock (events) return events.Count == 2; }, TimeSpan.FromSeconds(10)));
        }
        finally
        {
            tapi.Shutdown();
            Environment.SetEnvironmentVariable("ATAPI_LINES_FILE", null);
        }

        Assert.Equal("202", events[0].Extension);
        Assert.Equal(7, events[0].CallId);
        Assert.True(events[0].IsActive);
        Assert.False(events[0].IsCaller);
        Assert.Equal("Ann Lee (555-123-4567)", events[0].RemotePartyName);
        Assert.Equal(AddressStatusChangeType.StatusChanged, events[0].ChangeType);
        // The Disconnected record gives the same CallId 7 with IsActive false.
        Assert.False(events[1].IsActive);
        Assert.Equal(7, events[1].CallId);
    }

    [Fact]
    public void ExtensionsOfEveryProviderStayMonitoredAcrossRepeatedRestarts()
    {
        string file = Path.GetTempFileName();
        File.WriteAllText(file, "line\tTest TSP\tLine 1\t201,202\nline\tOther TSP\tLine 9\t900\n");
        Environment.SetEnvironmentVariable("ATAPI_LINES_FILE", file);
        int events = 0;
        var tapi = new TAPI(1);
        tapi.AddressStatusChanged += (s, e) => Interlocked.Increment(ref events);
        try
        {
            // With an extension named, each provider registers 1 address on this one instance.
            Assert.Equal(1, tapi.RegisterTAPI("Test TSP", "202"));
            Assert.Equal(1, tapi.RegisterTAPI("Other TSP", "900"));
            File.AppendAllText(file, "call\t202\t7\tConnected\t5551234567\tAnn Lee\t202\t\n");
            // The call's start, then an end and a new start for the ongoing call at each restart.
            Assert.True(SpinWait.SpinUntil(() => Volatile.Read(ref events) >= 5, TimeSpan.FromSeconds(10)));
        }
        finally
        {
            tapi.Dispose();
            Environment.SetEnvironmentVariable("ATAPI_LINES_FILE", null);
        }
    }
}
