// Stand-in for the JulMar ATAPI telephony library and its TAPI device (none can be had here), with
// only what GlobalTAPI calls. Its lines come from the text file that the environment variable
// ATAPI_LINES_FILE names; without that file there are no lines. Each line of the file holds
// tab-separated fields:
//
//     line  <provider name>  <line name>  <address>[,<address>...]
//     call  <address>  <call id>  <call state>  <caller id>  <caller name>  <called id>  <called name>
//
// Call lines present when Initialize runs give the starting state; each call line appended later
// changes that call's state (Idle or Disconnected take it off the address) and raises
// CallStateChanged on its address, with the same TapiCall object for the same call id.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;

namespace JulMar.Atapi
{
    public enum CallState
    {
        None, Idle, Offering, Accepted, Dialtone, Dialing, Ringback, Busy, SpecialInfo, Connected,
        Proceeding, OnHold, Conferenced, OnHoldPendingConference, OnHoldPendingTransfer, Disconnected, Unknown
    }

    [Flags]
    public enum MediaModes
    {
        None = 0, Unknown = 0x2, InteractiveVoice = 0x4, AutomatedVoice = 0x8, DataModem = 0x10
    }

    public class TapiException : Exception
    {
        public TapiException(string message) : base(message) { }
    }

    public class CallStateEventArgs : EventArgs
    {
        public CallStateEventArgs(TapiCall call) { Call = call; }
        public TapiCall Call { get; }
        public CallState CallState => Call.CallState;
    }

    public class TapiCall
    {
        internal TapiCall(TapiAddress address, int id) { Address = address; Id = id; }
        public TapiAddress Address { get; }
        public int Id { get; }
        public CallState CallState { get; internal set; }
        public string CallerId { get; internal set; }
        public string CallerName { get; internal set; }
        public string CalledId { get; internal set; }
        public string CalledName { get; internal set; }
    }

    public class TapiAddress
    {
        internal readonly List<TapiCall> calls = new List<TapiCall>();
        internal TapiAddress(TapiLine line, string address) { Line = line; Address = address; }
        public TapiLine Line { get; }
        public string Address { get; }
        public TapiCall[] Calls { get { lock (calls) return calls.ToArray(); } }
        public event EventHandler<CallStateEventArgs> CallStateChanged;
        internal void OnCallStateChanged(TapiCall call) => CallStateChanged?.Invoke(this, new CallStateEventArgs(call));
    }

    public class LineCapabilities
    {
        internal LineCapabilities(string providerInfo) { ProviderInfo = providerInfo; }
        public string ProviderInfo { get; }
        public MediaModes MediaModes => MediaModes.InteractiveVoice | MediaModes.DataModem;
    }

    public class TapiLine
    {
        internal TapiLine(string provider, string name, IEnumerable<string> addresses)
        {
            Capabilities = new LineCapabilities(provider);
            Name = name;
            Addresses = addresses.Select(a => new TapiAddress(this, a)).ToArray();
        }
        public string Name { get; }
        public LineCapabilities Capabilities { get; }
        public TapiAddress[] Addresses { get; }
        public bool IsOpen { get; private set; }

        public void Open(MediaModes mediaModes)
        {
            if ((mediaModes & Capabilities.MediaModes) == 0) throw new TapiException("LINEERR_INVALMEDIAMODE");
            IsOpen = true;
        }
    }

    public class TapiManager : IDisposable
    {
        readonly string appName;
        Timer watcher;
        long readTo;
        readonly object sync = new object();

        public TapiManager(string appName) { this.appName = appName; }

        public TapiLine[] Lines { get; private set; } = new TapiLine[0];

        static string FileName => Environment.GetEnvironmentVariable("ATAPI_LINES_FILE");

        public bool Initialize()
        {
            var lines = new List<TapiLine>();
            if (string.IsNullOrEmpty(FileName) || !File.Exists(FileName)) { Lines = lines.ToArray(); return true; }
            var entries = ReadFrom(0, out readTo);
            foreach (var fields in entries)
            {
                if (fields[0] == "line" && fields.Length >= 4)
                    lines.Add(new TapiLine(fields[1], fields[2], fields[3].Split(',').Select(a => a.Trim())));
            }
            Lines = lines.ToArray();
            foreach (var fields in entries) if (fields[0] == "call") Apply(fields, false);
            watcher = new Timer(_ => Poll(), null, 200, 200);
            return true;
        }

        List<string[]> ReadFrom(long offset, out long end)
        {
            using (var stream = new FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                stream.Seek(offset, SeekOrigin.Begin);
                var text = new StreamReader(stream, Encoding.UTF8).ReadToEnd();
                int complete = text.LastIndexOf('\n') + 1;
                end = offset + Encoding.UTF8.GetByteCount(text.Substring(0, complete));
                return text.Substring(0, complete).Split('\n').Select(l => l.TrimEnd('\r')).Where(l => l.Length > 0)
                    .Select(l => l.Split('\t')).ToList();
            }
        }

        void Poll()
        {
            lock (sync)
            {
                if (watcher == null || !File.Exists(FileName)) return;
                foreach (var fields in ReadFrom(readTo, out readTo)) if (fields[0] == "call") Apply(fields, true);
            }
        }

        void Apply(string[] fields, bool raise)
        {
            if (fields.Length < 4) return;
            var address = Lines.SelectMany(l => l.Addresses).FirstOrDefault(a => a.Address == fields[1]);
            if (address == null) return;
            int id = int.Parse(fields[2]);
            TapiCall call;
            lock (address.calls)
            {
                call = address.calls.FirstOrDefault(c => c.Id == id);
                if (call == null) { call = new TapiCall(address, id); address.calls.Add(call); }
                call.CallState = (CallState)Enum.Parse(typeof(CallState), fields[3], true);
                string Field(int i) => fields.Length > i ? fields[i] : "";
                call.CallerId = Field(4); call.CallerName = Field(5); call.CalledId = Field(6); call.CalledName = Field(7);
                if (call.CallState == CallState.Idle || call.CallState == CallState.Disconnected) address.calls.Remove(call);
            }
            if (raise) address.OnCallStateChanged(call);
        }

        public void Shutdown()
        {
            lock (sync)
            {
                watcher?.Dispose();
                watcher = null;
            }
        }

        public void Dispose() => Shutdown();

        public override string ToString() => appName;
    }
}
