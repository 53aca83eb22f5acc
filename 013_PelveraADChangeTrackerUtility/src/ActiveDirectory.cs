using System;
using System.Text;

namespace Pelvera.ADChangeTracker.Utility
{
    /// <summary>
    /// Directory helpers of the Utility library: the objectGUID search filter value.
    /// </summary>
    public class ActiveDirectory
    {
        /// <summary>
        /// Writes the GUID's bytes (Guid.ToByteArray order, as the directory stores them) as \XX
        /// in uppercase hex, the form an LDAP filter needs for objectGUID.
        /// </summary>
        public static string ConvetSDDLGUIDToFilterString(string guid)
        {
            StringBuilder result = new StringBuilder();
            foreach (byte b in new Guid(guid).ToByteArray())
            {
                result.AppendFormat(@"\{0}", b.ToString("X2"));
            }
            return result.ToString();
        }
    }
}
