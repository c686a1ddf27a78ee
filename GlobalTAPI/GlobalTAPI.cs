namespace GlobalTAPI
{
    using System.Collections;

    /// <summary>TAPI handler class.</summary>
    public class TAPI : System.IDisposable
    {
        /// <summary>
        /// Replaced by a fresh manager on every restart, so nothing should keep a reference to the
        /// old instance.
        /// </summary>
        JulMar.Atapi.TapiManager _mgr = new JulMar.Atapi.TapiManager("GlobalTAPI");
        ActiveAddressesStatus Addresses = new ActiveAddressesStatus();
        bool InitializedSuccessfully;
        ArrayList ProviderNames;
        System.Collections.Generic.Dictionary<string, string> AddressProviders = new System.Collections.Generic.Dictionary<string, string>();
        System.Timers.Timer restartTAPITimer;

        /// <summary>Initializes TAPI lines.</summary>
        public TAPI()
        {
            InitializeTAPI();
        }

        /// <summary>
        /// Initializes TAPI lines with specified timer interval for restarting TAPI which will help to recover TAPI cord in case TAPI has crushed.
        /// </summary>
        /// <param name="restartTAPIPeriodSec">Timer interval in seconds between consecutive revice of TAPI. Value 0 has no effect</param>
        public TAPI(int restartTAPIPeriodSec)
            : this()
        {
            // Zero or a negative period leaves the instance without a restart timer; the interval
            // is in milliseconds, so 30 seconds becomes 30000.
            if (restartTAPIPeriodSec > 0) // restart timer adjustment
            {
                // The chained constructor never creates a timer, so this branch only matters if
                // that changes.
                if (restartTAPITimer != null)
                {
                    restartTAPITimer.Dispose();
                    restartTAPITimer = null;
                }
                restartTAPITimer = new System.Timers.Timer();
                restartTAPITimer.Elapsed += new System.Timers.ElapsedEventHandler(OnTimedEvent);
                restartTAPITimer.Interval = restartTAPIPeriodSec * 1000;
                restartTAPITimer.Start();
            }
        }

        /// <summary>Call this function apriodically to revice TAPI in case it was crushed.</summary>
        void OnTimedEvent(object source, System.Timers.ElapsedEventArgs e)
        {
            RestartTAPI();
        }

        /// <summary>
        /// Each provider name is recorded once even when it owns many lines, so the list holds
        /// distinct providers in first-seen line order.
        /// </summary>
        void InitializeTAPI()
        {
            InitializedSuccessfully = _mgr.Initialize();
            if (InitializedSuccessfully)
            {
                ProviderNames = new ArrayList();
                for (int i = 0; i != _mgr.Lines.Length; ++i)
                    if (!ProviderNames.Contains(_mgr.Lines[i].Capabilities.ProviderInfo))
                        ProviderNames.Add(_mgr.Lines[i].Capabilities.ProviderInfo);
            }
        }

        /// <summary>Shuts down the comunication with TAPI.</summary>
        public void Shutdown()
        {
            // When the service failed to initialize, the timer is left running here; Dispose stops
            // it separately.
            if (InitializedSuccessfully)
            {
                _mgr.Shutdown();
                if (restartTAPITimer != null)
                {
                    restartTAPITimer.Dispose();
                    restartTAPITimer = null;
                }
            }
        }

        /// <summary>Returns the names of the TAPI providers.</summary>
        /// <returns>
        /// Provider names installed on a PC as ArrayList of "string"s.
        /// </returns>
        public System.Collections.ArrayList GetTAPIProvidersNames()
        {
            // Null rather than an empty list signals that the service could not be reached.
            if (InitializedSuccessfully)
                return ProviderNames;
            return null;
        }

        /// <summary>Registers the specified extension of the specified provider.</summary>
        /// <returns>
        /// Number of lines of the specified provider supported.
        /// </returns>
        /// <param name="Extension">Extension supported by the specified provider</param>
        /// <param name="ProviderName">Provider&#39;s name</param>
        public int RegisterTAPI(string ProviderName, string Extension)
        {
            if (!InitializedSuccessfully)
                return -1;
            int NumberOfRegisteredLines = 0;
            try
            {
                // Search for the provider with the specifed name
                for (int i = 0; i != _mgr.Lines.Length; ++i)
                {
                    if (_mgr.Lines[i].Capabilities.ProviderInfo == ProviderName)
                    {
                        // Search for the extension in the current provider
                        for (int j = 0; j != _mgr.Lines[i].Addresses.Length; ++j)
                        {
                            if (_mgr.Lines[i].Addresses[j].Address == Extension)
                            {
                                try
                                {
                                    // Tries every media mode the line reports first; some
                                    // providers reject that set, so data-modem mode is the
                                    // fallback. A second failure escapes to the outer catch and
                                    // gives -1.
                                    _mgr.Lines[i].Open(_mgr.Lines[i].Capabilities.MediaModes);
                                }
                                catch (JulMar.Atapi.TapiException)
                                {
                                    _mgr.Lines[i].Open(JulMar.Atapi.MediaModes.DataModem);
                                }

                                _mgr.Lines[i].Addresses[j].CallStateChanged += new System.EventHandler<JulMar.Atapi.CallStateEventArgs>(OnCallStateChanged);
                                // Adding the address before AdjustAddressStatus matters, because
                                // that method indexes the status dictionary by address and would
                                // throw for an unknown key.
                                Addresses.AddAddress(_mgr.Lines[i].Addresses[j].Address);
                                AddressProviders[_mgr.Lines[i].Addresses[j].Address] = ProviderName;
                                AdjustAddressStatus(_mgr.Lines[i].Addresses[j]);
                                ++NumberOfRegisteredLines;
                                // Stops at the first line and address that match, so the result is
                                // only ever 0, 1 or -1.
                                return NumberOfRegisteredLines;
                            }
                        }
                    }
                }
                return NumberOfRegisteredLines;
            }
            catch (System.Exception)
            {
                return -1;
            }
        }

        /// <summary>Registers all the lines of the specified provider.</summary>
        /// <returns>
        /// Number of lines of the specified provider supported.
        /// </returns>
        /// <param name="ProviderName">Provider&#39;s name</param>
        public int RegisterTAPI(string ProviderName)
        {
            if (!InitializedSuccessfully)
                return -1;
            int NumberOfRegisteredLines = 0;
            try
            {
                // Search for the provider with the specifed name
                for (int i = 0; i != _mgr.Lines.Length; ++i)
                {
                    if (_mgr.Lines[i].Capabilities.ProviderInfo == ProviderName)
                    {
                        try
                        {
                            try
                            {
                                _mgr.Lines[i].Open(_mgr.Lines[i].Capabilities.MediaModes);
                            }
                            catch (JulMar.Atapi.TapiException)
                            {
                                _mgr.Lines[i].Open(JulMar.Atapi.MediaModes.DataModem);
                            }
                        }
                        catch (JulMar.Atapi.TapiException)
                        {
                            continue;
                        }

                        // Register all the extensions in the current provider
                        for (int j = 0; j != _mgr.Lines[i].Addresses.Length; ++j)
                        {
                            // Calling this again for the same provider subscribes the handler a
                            // second time, and each state change is then handled once per
                            // subscription.
                            _mgr.Lines[i].Addresses[j].CallStateChanged += new System.EventHandler<JulMar.Atapi.CallStateEventArgs>(OnCallStateChanged);
                            Addresses.AddAddress(_mgr.Lines[i].Addresses[j].Address);
                            AddressProviders[_mgr.Lines[i].Addresses[j].Address] = ProviderName;
                            //check if the current address state has already been sent to the client, if not, send it then!
                            AdjustAddressStatus(_mgr.Lines[i].Addresses[j]);
                            ++NumberOfRegisteredLines;
                        }
                    }
                }
                return NumberOfRegisteredLines;
            }
            catch (System.Exception)
            {
                return -1;
            }
        }

        /// <summary>Returns true if the specified address has been registered in TAPI.</summary>
        /// <returns>
        /// True if the specifed address has been registered.
        /// </returns>
        /// <param name="address">Address to check</param>
        public bool ContainsAddress(string address)
        {
            return Addresses.ContainsAddress(address);
        }

        /// <summary>Event handler to an address status change in TAPI</summary>
        public event System.EventHandler<AddressStatusChangedEventArgs> AddressStatusChanged;

        /// <summary>
        /// Raised by the library for every state change on any registered address; the state is
        /// recomputed from all the address's current calls, not from this event alone.
        /// </summary>
        void OnCallStateChanged(object sender, JulMar.Atapi.CallStateEventArgs e)
        {
            AdjustAddressStatus(e.Call.Address);
        }

        /// <summary>
        /// The extension counts as the caller when its own number equals the caller id. In that
        /// case the called party is shown, otherwise the calling party. With both name and number
        /// the result reads like "Name (555-123-4567)"; when either is missing the two parts are
        /// joined with no separator.
        /// </summary>
        string GetRemotePartyName(JulMar.Atapi.TapiCall tapiCall)
        {
            if (tapiCall.Address.Address == tapiCall.CallerId)
            {
                if (System.String.IsNullOrEmpty(tapiCall.CalledName) || System.String.IsNullOrEmpty(tapiCall.CalledId))
                    return tapiCall.CalledName + FormatePhoneNumber(tapiCall.CalledId);
                else
                    return tapiCall.CalledName + " (" + FormatePhoneNumber(tapiCall.CalledId) + ")";
            }
            else
            {
                if (System.String.IsNullOrEmpty(tapiCall.CallerName) || System.String.IsNullOrEmpty(tapiCall.CallerId))
                    return tapiCall.CallerName + FormatePhoneNumber(tapiCall.CallerId);
                else
                    return tapiCall.CallerName + " (" + FormatePhoneNumber(tapiCall.CallerId) + ")";
            }
        }

        /// <summary>
        /// Same caller test as GetRemotePartyName; both must agree so events report a consistent
        /// direction.
        /// </summary>
        bool GetIsCaller(JulMar.Atapi.TapiCall tapiCall)
        {
            if (tapiCall.Address.Address == tapiCall.CallerId)
                return true;
            else
                return false;
        }

        /// <summary>
        /// Ten digits become 3-3-4, e.g. "5551234567" gives "555-123-4567". Eleven digits drop the
        /// first, e.g. "15551234567" gives "555-123-4567". Longer numbers keep the extra leading
        /// part before a space, e.g. "445551234567" gives "44 555-123-4567". Shorter numbers and
        /// null or empty input pass through unchanged.
        /// </summary>
        string FormatePhoneNumber(string phoneNumber)
        {
            string formatedString;
            int dif;

            if (System.String.IsNullOrEmpty(phoneNumber))
                return phoneNumber;

            if (phoneNumber.Length == 10)
                formatedString = phoneNumber.Substring(0, 3) + "-" + phoneNumber.Substring(3, 3) + "-" + phoneNumber.Substring(6);
            else if (phoneNumber.Length == 11)
            {
                dif = phoneNumber.Length - 10;
                formatedString = phoneNumber.Substring(dif, 3) + "-" + phoneNumber.Substring(dif + 3, 3) + "-" + phoneNumber.Substring(dif + 6);
            }
            else if (phoneNumber.Length > 11)
            {
                dif = phoneNumber.Length - 10;
                formatedString = phoneNumber.Substring(0, dif) + " " + phoneNumber.Substring(dif, 3) + "-" + phoneNumber.Substring(dif + 3, 3) + "-" + phoneNumber.Substring(dif + 6);
            }
            else
                formatedString = phoneNumber;

            return formatedString;
        }
        /// <summary>
        /// This method is called from the restart timer's Elapsed event, so it shuts down only the
        /// manager and keeps the timer. The old manager is shut down but not disposed before being replaced.
        /// </summary>
        bool RestartTAPI()
        {
            if (InitializedSuccessfully)
                _mgr.Shutdown();
            _mgr = new JulMar.Atapi.TapiManager("GlobalTAPI");
            InitializedSuccessfully = _mgr.Initialize();
            if (InitializedSuccessfully)
            {
                JulMar.Atapi.TapiAddress RegisteredAddress;
                // Keys come from earlier registrations, and every address is re-registered under
                // the provider it was registered with.
                foreach (string SingleAddress in Addresses.AddressesStatus.Keys)
                {
                    ReregisterTAPI(AddressProviders[SingleAddress], SingleAddress, out RegisteredAddress);
                    // Null means the extension was not found again or could not be opened; its
                    // stored status is then left as it was.
                    if (RegisteredAddress != null)
                        AdjustAddressStatus(RegisteredAddress);
                }
            }

            return InitializedSuccessfully;
        }

        /// <summary>
        /// Only the first connected or conferenced call on the address counts; the method returns
        /// as soon as it handles one. When no such call exists, an active address is marked idle.
        /// Events fire only on a real change, so repeated call-state notifications for the same
        /// call do not repeat events. With no subscriber attached, a change is recorded but reported
        /// to no one.
        /// </summary>
        void AdjustAddressStatus(JulMar.Atapi.TapiAddress tempAddress)
        {
            string RemotePartyName;
            bool IsCaller;

            if (0 < tempAddress.Calls.Length)
            {
                for (int i=0; i < tempAddress.Calls.Length; ++i)
                {
                    IsCaller = GetIsCaller(tempAddress.Calls[i]);
                    RemotePartyName = GetRemotePartyName(tempAddress.Calls[i]);
                    if (tempAddress.Calls[i].CallState == JulMar.Atapi.CallState.Connected ||
                        tempAddress.Calls[i].CallState == JulMar.Atapi.CallState.Conferenced)
                    {
                        if (Addresses.AddressesStatus[tempAddress.Address].IsActive)
                        {
                            // Compared by reference. After a restart the new manager yields new
                            // call objects, so an ongoing call shows up as an end event followed
                            // by a start event.
                            if (Addresses.AddressesStatus[tempAddress.Address].Call == tempAddress.Calls[i])
                            {
                                if (Addresses.AddressesStatus[tempAddress.Address].RemotePartyName == RemotePartyName)
                                    return;
                                else
                                {
                                    Addresses.AddressesStatus[tempAddress.Address].RemotePartyName = RemotePartyName;
                                    AddressStatusChanged?.Invoke(this, new AddressStatusChangedEventArgs(tempAddress.Calls[i].Id,
                                                                                                 tempAddress.Address,
                                                                                                 AddressStatusChangeType.RemotePartyChanged,
                                                                                                 true,
                                                                                                 IsCaller,
                                                                                                 RemotePartyName));
                                    return;
                                }
                            }
                            else
                            {
                                // A different call replaced the tracked one, so the old call is
                                // first reported inactive with its stored details, then the new
                                // call is reported active.
                                AddressStatusChanged?.Invoke(this, new AddressStatusChangedEventArgs(Addresses.AddressesStatus[tempAddress.Address].Call.Id,
                                                                                             tempAddress.Address,
                                                                                             AddressStatusChangeType.StatusChanged,
                                                                                             false,
                                                                                             Addresses.AddressesStatus[tempAddress.Address].IsCaller,
                                                                                             Addresses.AddressesStatus[tempAddress.Address].RemotePartyName));
                                Addresses.AddressesStatus[tempAddress.Address].Call = tempAddress.Calls[i];
                                Addresses.AddressesStatus[tempAddress.Address].IsCaller = IsCaller;
                                Addresses.AddressesStatus[tempAddress.Address].RemotePartyName = RemotePartyName;

                                AddressStatusChanged?.Invoke(this, new AddressStatusChangedEventArgs(tempAddress.Calls[i].Id,
                                                                                                 tempAddress.Address,
                                                                                                 AddressStatusChangeType.StatusChanged,
                                                                                                 true,
                                                                                                 IsCaller,
                                                                                                 RemotePartyName));
                                return;
                            }
                        }
                        else
                        {
                            Addresses.AddressesStatus[tempAddress.Address].IsActive = true;
                            Addresses.AddressesStatus[tempAddress.Address].Call = tempAddress.Calls[i];
                            Addresses.AddressesStatus[tempAddress.Address].IsCaller = IsCaller;
                            Addresses.AddressesStatus[tempAddress.Address].RemotePartyName = RemotePartyName;
                            AddressStatusChanged?.Invoke(this, new AddressStatusChangedEventArgs(tempAddress.Calls[i].Id,
                                                                                         tempAddress.Address,
                                                                                             AddressStatusChangeType.StatusChanged,
                                                                                             true,
                                                                                             IsCaller,
                                                                                             RemotePartyName));
                            return;
                        }
                    }
                }
            }

            if (Addresses.AddressesStatus[tempAddress.Address].IsActive)
            {
                Addresses.AddressesStatus[tempAddress.Address].IsActive = false;
                // Uses the stored call and party because the call that ended may no longer be on
                // the address.
                AddressStatusChanged?.Invoke(this, new AddressStatusChangedEventArgs(Addresses.AddressesStatus[tempAddress.Address].Call.Id,
                                                                             tempAddress.Address,
                                                                             AddressStatusChangeType.StatusChanged,
                                                                             false,
                                                                             Addresses.AddressesStatus[tempAddress.Address].IsCaller,
                                                                             Addresses.AddressesStatus[tempAddress.Address].RemotePartyName));
            }
        }

        /// <summary>
        /// Same matching as the single-extension RegisterTAPI, but it leaves the status table alone
        /// so the state kept from before the restart can be compared. The matched address is handed
        /// back so the caller can resynchronize it.
        /// </summary>
        int ReregisterTAPI(string ProviderName, string Extension, out JulMar.Atapi.TapiAddress RegisterdAddress)
        {
            RegisterdAddress = null;
            if (!InitializedSuccessfully)
                return -1;
            int NumberOfRegisteredLines = 0;
            try
            {
                // Search for the provider with the specifed name
                for (int i = 0; i != _mgr.Lines.Length; ++i)
                {
                    if (_mgr.Lines[i].Capabilities.ProviderInfo == ProviderName)
                    {
                        // Search for the extension in the current provider
                        for (int j = 0; j != _mgr.Lines[i].Addresses.Length; ++j)
                        {
                            if (_mgr.Lines[i].Addresses[j].Address == Extension)
                            {
                                try
                                {
                                    _mgr.Lines[i].Open(_mgr.Lines[i].Capabilities.MediaModes);
                                }
                                catch (JulMar.Atapi.TapiException)
                                {
                                    _mgr.Lines[i].Open(JulMar.Atapi.MediaModes.DataModem);
                                }

                                _mgr.Lines[i].Addresses[j].CallStateChanged += new System.EventHandler<JulMar.Atapi.CallStateEventArgs>(OnCallStateChanged);
                                RegisterdAddress = _mgr.Lines[i].Addresses[j];
                                ++NumberOfRegisteredLines;
                                return NumberOfRegisteredLines;
                            }
                        }
                    }
                }
                return NumberOfRegisteredLines;
            }
            catch (System.Exception)
            {
                return -1;
            }
        }

        #region IDisposable Members

        /// <summary>Disposes the TAPI.</summary>
        public void Dispose()
        {
            // Shutdown releases the timer only when initialization succeeded; disposing it here
            // covers the other case.
            Shutdown();
            if (restartTAPITimer != null)
            {
                restartTAPITimer.Dispose();
                restartTAPITimer = null;
            }
            if (_mgr != null)
                _mgr.Dispose();
        }
        #endregion
    }

    /// <summary>
    /// Argumanets of event sent by the TAPI class when and address has changed its state.
    /// </summary>
    public class AddressStatusChangedEventArgs : System.EventArgs
    {
        /// <summary>Address / extension which has changed its state.</summary>
        public string Extension;
        /// <summary>Id of the call that has changed the status in the address. </summary>
        public int CallId;
        /// <summary>Type of the event.</summary>
        public AddressStatusChangeType ChangeType;
        /// <summary>True is the extension is active, otherwise false.</summary>
        public bool IsActive;
        /// <summary>True if the extension has called recipmod false if the extension has been called by a remote party</summary>
        public bool IsCaller;
        /// <summary>The party which is in call with the especified address / extension.</summary>
        public string RemotePartyName;

        public AddressStatusChangedEventArgs(int callId, string extension, AddressStatusChangeType changeType, bool isActive, bool isCaller, string remotePartyName)
        {
            CallId = callId;
            Extension = extension;
            ChangeType = changeType;
            IsActive = isActive;
            IsCaller = isCaller;
            RemotePartyName = remotePartyName;
        }

        public AddressStatusChangedEventArgs()
        { }
    }

    internal class ActiveAddressesStatus
    {
        /// <summary>
        /// Keyed by the extension string reported by the library; each address appears at most
        /// once.
        /// </summary>
        public System.Collections.Generic.Dictionary<string, AddressStatus> AddressesStatus = new System.Collections.Generic.Dictionary<string, AddressStatus>();

        /// <summary>
        /// Returns 1 when the address is added and 0 when it already exists, so an earlier status
        /// survives re-registration.
        /// </summary>
        public int AddAddress(string address)
        {
            if (AddressesStatus.ContainsKey(address))
                return 0;
            AddressesStatus.Add(address, new AddressStatus(false, false, "", null));
            return 1;
        }

        public int AddAddress(string address, bool status, bool iscaller, JulMar.Atapi.TapiCall call, string remotePartyName)
        {
            if (AddressesStatus.ContainsKey(address))
                return 0;
            AddressesStatus.Add(address, new AddressStatus(status, iscaller, remotePartyName, call));
            return 1;
        }

        public bool GetAddressStatus(string address)
        {
            return (AddressesStatus.ContainsKey(address) && AddressesStatus[address].IsActive);
        }

        public bool ContainsAddress(string address)
        {
            return AddressesStatus.ContainsKey(address);
        }

        public int GetAddressCount()
        {
            return AddressesStatus.Count;
        }
    }

    /// <summary>Type of the extension / address event.</summary>
    public enum AddressStatusChangeType
    {
        /// <summary>Unchanged.</summary>
        NoChange = 0,
        /// <summary>Address has porcessed a call.</summary>
        StatusChanged = 1,
        /// <summary>Remote party has been updated.</summary>
        RemotePartyChanged = 2,
    }
}
