// Stand-in for System.Management's WMI queries, which Mono does not implement (they throw
// NotImplementedException). Answers the one class its callers ask for, from this machine's network
// interfaces: "Select * From Win32_NetworkAdapterConfiguration [Where IPEnabled = True]" gives one
// object per adapter (loopback excluded; with the condition, only those that have an IPv4 address)
// with its IPv4 addresses in IPAddress and their masks in IPSubnet, both string[] as WMI gives them.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Net.NetworkInformation;
using System.Net.Sockets;

namespace System.Management
{
    public class ManagementObjectSearcher
    {
        readonly string query;

        public ManagementObjectSearcher(string queryString)
        {
            query = queryString ?? "";
        }

        public ManagementObjectCollection Get()
        {
            string q = query.ToLowerInvariant();
            if (!q.Contains("from win32_networkadapterconfiguration"))
                throw new ManagementException("Invalid class (only Win32_NetworkAdapterConfiguration is known here): " + query);
            bool enabledOnly = q.Replace(" ", "").Contains("ipenabled=true");
            var list = new List<ManagementObject>();
            foreach (var nic in NetworkInterface.GetAllNetworkInterfaces())
            {
                if (nic.NetworkInterfaceType == NetworkInterfaceType.Loopback) continue;
                var v4 = nic.GetIPProperties().UnicastAddresses.Where(a => a.Address.AddressFamily == AddressFamily.InterNetwork).ToList();
                if (enabledOnly && v4.Count == 0) continue;
                var o = new ManagementObject();
                o.Properties.Set("IPAddress", v4.Count == 0 ? null : v4.Select(a => a.Address.ToString()).ToArray());
                o.Properties.Set("IPSubnet", v4.Count == 0 ? null : v4.Select(a => a.IPv4Mask == null ? "" : a.IPv4Mask.ToString()).ToArray());
                list.Add(o);
            }
            return new ManagementObjectCollection(list);
        }
    }

    public class ManagementObjectCollection : IEnumerable
    {
        readonly List<ManagementObject> items;

        internal ManagementObjectCollection(List<ManagementObject> items)
        {
            this.items = items;
        }

        public IEnumerator GetEnumerator()
        {
            return items.GetEnumerator();
        }
    }

    public class ManagementObject
    {
        public PropertyDataCollection Properties { get; } = new PropertyDataCollection();

        public object this[string propertyName]
        {
            get { return Properties[propertyName].Value; }
        }
    }

    public class PropertyDataCollection
    {
        readonly Dictionary<string, PropertyData> props = new Dictionary<string, PropertyData>(StringComparer.OrdinalIgnoreCase);

        internal void Set(string name, object value)
        {
            props[name] = new PropertyData(value);
        }

        public PropertyData this[string propertyName]
        {
            get
            {
                PropertyData p;
                if (!props.TryGetValue(propertyName, out p)) throw new ManagementException("Not found: " + propertyName);
                return p;
            }
        }
    }

    public class PropertyData
    {
        internal PropertyData(object value)
        {
            Value = value;
        }

        public object Value { get; }
    }

    public class ManagementException : Exception
    {
        public ManagementException(string message) : base(message) { }
    }
}
