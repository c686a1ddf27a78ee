/*
 * Holds the changeable state of one address: whether a call is active on it, whether this side
 * placed the call, the remote party's display name and the call itself, all set in the constructor
 * and read or replaced through plain properties.
 */
namespace GlobalTAPI
{
    using JulMar.Atapi;

    internal class AddressStatus
    {
        private bool isActive;
        private bool isCaller;
        private string remotePartyName;
        /// <summary>
        /// Null until the first active call is recorded on the address.
        /// </summary>
        private JulMar.Atapi.TapiCall call;

        public AddressStatus(bool isActive, bool isCaller, string remotePartyName, JulMar.Atapi.TapiCall call)
        {
            IsActive = isActive;
            IsCaller = isCaller;
            RemotePartyName = remotePartyName;
            Call = call;
        }

        public bool IsActive
        {
            get { return isActive; }
            set { isActive = value; }
        }

        public bool IsCaller
        {
            get { return isCaller; }
            set { isCaller = value; }
        }

        public string RemotePartyName
        {
            get { return remotePartyName; }
            set { remotePartyName = value; }
        }

        public TapiCall Call
        {
            get { return call; }
            set { call = value; }
        }
    }
}
