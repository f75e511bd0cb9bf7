using System;

namespace ASInterfaces.ManagerInterfaces
{
    /// <summary>
    /// Interface describing properties of manager_interfaces - which do one/few generical tasks (eg. getting and parsing NOTAMs)
    /// </summary>
    public interface IManager
    {
        Type EntityType { get; }
    }
}
