/*
 * Maps device serial numbers to OEM display names. Callers fill the table with Add, where a
 * repeated serial overwrites the earlier name, and empty it with Clear. GetDisplayName looks a
 * serial up directly. GetDisplayNameFromEmbeddedSerial first pulls the serial out of a name that
 * ends in a parenthesised number, then reuses that lookup.
 */
using System.Text.RegularExpressions;

namespace AltaTix.Interfaces.Classes
{
    public class NameMapper
    {
        private readonly Dictionary<int, string> _NameOemMappings = new Dictionary<int, string>();

        /// <summary>
        /// Needs at least one character that is not an opening parenthesis, then digits in
        /// parentheses at the very end. For example, "Probe (42)" captures "42" in group 1, and the
        /// space stays in the unused prefix.
        /// </summary>
        private readonly Regex _RegexDeviceNameWithSerial =
            new Regex(@"^[^\(]+\((\d+)\)$", RegexOptions.Compiled);

        public void Clear()
        {
            _NameOemMappings.Clear();
        }

        public void Add(int serial, string oemName)
        {
            _NameOemMappings[serial] = oemName;
        }

        public string GetDisplayName(int serial, string fallbackName)
        {
            if (_NameOemMappings.TryGetValue(serial, out var mappedValue))
            {
                return mappedValue;
            }

            // For an unmapped serial, zero returns the fallback unchanged and any other serial
            // returns the fixed marker text.
            return serial == 0 ? fallbackName : "DEV-NOT-FOUND";
        }

        /// <summary>
        /// For example, with 42 mapped to "X", "Probe (42)" gives "X (42)" when addSerial is true
        /// and "X" otherwise. With 42 unmapped, the marker differs from the input, so the marker is
        /// returned instead, with the serial appended if requested.
        /// </summary>
        public string GetDisplayNameFromEmbeddedSerial(string deviceNameWithSerial, bool addSerial)
        {
            var match = _RegexDeviceNameWithSerial.Match(deviceNameWithSerial);
            if (match != null && match.Success)
            {
                var groups = match.Groups;
                if (groups != null)
                {
                    int groupsCount = groups.Count;
                    if (groupsCount == 2)
                    {
                        var deviceSerialString = match.Groups[1].Value;
                        // A digit run too large for an int fails to parse, and the input is
                        // returned unchanged.
                        if (Int32.TryParse(deviceSerialString, out var deviceSerial))
                        {
                            var mappedValue = GetDisplayName(deviceSerial, deviceNameWithSerial);
                            // Only a result that differs from the input is reformatted. An equal
                            // result, as for an unmapped serial of zero, falls through and the
                            // input is returned as it is.
                            if (string.Compare(mappedValue, deviceNameWithSerial,
                                        StringComparison.Ordinal) !=
                                    0)
                            {
                                return addSerial ? $"{mappedValue} ({deviceSerial})" : mappedValue;
                            }
                        }
                    }
                }
            }

            return deviceNameWithSerial;
        }
    }
}
