namespace SelnoTix.Foundation.ASWebServices.Helpers
{
    /// <summary>
    /// An AFTN address and the name of the address group it belongs to, as the AMEXSY service lists them
    /// ("endpoint,group name").
    /// </summary>
    public class AFTNAddressGroup
    {
        public AFTNAddressGroup(string fromEndPoint, string groupName)
        {
            FromEndPoint = fromEndPoint;
            GroupName = groupName;
        }

        public string FromEndPoint { get; set; }

        public string GroupName { get; set; }

        public override string ToString() => string.IsNullOrEmpty(GroupName) ? FromEndPoint : FromEndPoint + " (" + GroupName + ")";
    }
}
