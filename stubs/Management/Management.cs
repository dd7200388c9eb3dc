// Stand-in for Windows Management Instrumentation (System.Management), which Mono does not
// implement. It answers the Win32_PnPEntity queries the program makes from the serial devices that
// the caliper stand-in (stubs/caliper/caliper.sh) registers: one file a port in the folder
// $HCL_SERIAL_DEVICES (by default /tmp/hcl-serial-devices), named COM<n> and holding the device's
// name, such as "Prolific USB-to-Serial Comm Port (COM5)".
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace System.Management
{
    public class ManagementException : SystemException
    {
        public ManagementException(string message) : base(message) { }
    }

    public class ManagementObject
    {
        private readonly Dictionary<string, object> properties;

        internal ManagementObject(Dictionary<string, object> properties)
        {
            this.properties = properties;
        }

        public object this[string propertyName]
        {
            get
            {
                if (!properties.TryGetValue(propertyName, out object value))
                    throw new ManagementException("Not found: " + propertyName);
                return value;
            }
        }
    }

    public class ManagementObjectCollection : IEnumerable, IDisposable
    {
        private readonly List<ManagementObject> objects;

        internal ManagementObjectCollection(List<ManagementObject> objects)
        {
            this.objects = objects;
        }

        public int Count => objects.Count;

        public IEnumerator GetEnumerator() => objects.GetEnumerator();

        public void Dispose() { }
    }

    public class ManagementObjectSearcher : IDisposable
    {
        private readonly string query;

        public ManagementObjectSearcher(string scope, string queryString)
        {
            query = queryString;
        }

        /// <summary>The registered serial devices that the query's one WHERE condition (LIKE or =) keeps.</summary>
        public ManagementObjectCollection Get()
        {
            Match where = Regex.Match(query, @"FROM\s+Win32_PnPEntity(?:\s+WHERE\s+(\w+)\s*(LIKE|=)\s*'?([^']*)'?)?\s*$", RegexOptions.IgnoreCase);
            if (!where.Success)
                throw new ManagementException("Invalid query: " + query);
            string folder = Environment.GetEnvironmentVariable("HCL_SERIAL_DEVICES") ?? "/tmp/hcl-serial-devices";
            var devices = new List<ManagementObject>();
            foreach (string file in Directory.Exists(folder) ? Directory.GetFiles(folder, "COM*").OrderBy(f => f) : Enumerable.Empty<string>())
            {
                string name = File.ReadAllText(file).Trim();
                var properties = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
                {
                    // A device registered with no name has neither, as some do in WMI.
                    ["Name"] = name == "" ? null : name,
                    ["Caption"] = name == "" ? null : name,
                    ["Description"] = Regex.Replace(name, @"\s*\(COM\d+\)$", ""),
                    ["DeviceID"] = @"USB\VID_067B&PID_2303\" + Path.GetFileName(file),
                    ["ConfigManagerErrorCode"] = 0u,
                };
                if (where.Groups[1].Success)
                {
                    string value = properties.TryGetValue(where.Groups[1].Value, out object v) ? Convert.ToString(v) : "";
                    string pattern = where.Groups[2].Value == "=" ? Regex.Escape(where.Groups[3].Value) : Regex.Escape(where.Groups[3].Value).Replace("%", ".*").Replace("_", ".");
                    if (!Regex.IsMatch(value, "^" + pattern + "$", RegexOptions.IgnoreCase))
                        continue;
                }
                devices.Add(new ManagementObject(properties));
            }
            return new ManagementObjectCollection(devices);
        }

        public void Dispose() { }
    }
}
