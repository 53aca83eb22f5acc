/*
 * Translates one Active Directory access-mask value, given as a hexadecimal string, into a
 * readable right name using a single switch on exact string matches. The name is written through a
 * ref parameter, so when no case matches, the caller's variable keeps whatever it already held.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.DirectoryServices;
using System.DirectoryServices.ActiveDirectory;
using System.Security.Principal;

namespace EventLogCollector
{
    public class GetAccessForAD
    {
        /// <summary>
        /// Matching is on the literal text, so a combined mask such as "0x30" (Read Property plus
        /// Write Property), an upper-case "0X10" or a zero-padded "0x00000010" matches no case and
        /// leaves accessName unchanged.
        /// </summary>
        internal void GetAccessName(string accessMask, ref string accessName)
        {
            switch (accessMask)
            {
                case "0x1":
                    accessName = "Create Child";
                    break;
                case "0x2":
                    accessName = "Delete Child";
                    break;
                case "0x4":
                    accessName = "List Contents";
                    break;
                case "0x8":
                    accessName = "SELF";
                    break;
                case "0x10":
                    accessName = "Read Property";
                    break;
                case "0x20":
                    accessName = "Write Property";
                    break;
                case "0x40":
                    accessName = "Delete Tree";
                    break;
                case "0x80":
                    accessName = "List Object";
                    break;
                case "0x100":
                    accessName = "Control Access";
                    break;
                // From here the standard rights occupy the higher bits, and the generic rights
                // further down are listed in descending bit order.
                case "0x10000":
                    accessName = "DELETE";
                    break;
                case "0x20000":
                    accessName = "READ_CONTROL";
                    break;
                case "0x40000":
                    accessName = "WRITE_DAC";
                    break;
                case "0x80000":
                    accessName = "WRITE_OWNER";
                    break;
                case "0x100000":
                    accessName = "SYNCHRONIZE";
                    break;
                case "0x1000000":
                    accessName = "ADS_RIGHT_ACCESS_SYSTEM_SECURITY";
                    break;
                case "0x80000000":
                    accessName = "ADS_RIGHT_GENERIC_READ";
                    break;
                case "0x40000000":
                    accessName = "ADS_RIGHT_GENERIC_WRITE";
                    break;
                case "0x20000000":
                    accessName = "ADS_RIGHT_GENERIC_EXECUTE";
                    break;
                case "0x10000000":
                    accessName = "ADS_RIGHT_GENERIC_ALL";
                    // There is no default case, so an unrecognised mask assigns nothing.
                    break;
                    
            }
        }
    }
}
