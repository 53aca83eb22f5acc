/*
 * Converts between Windows security identifiers and account names through advapi32 P/Invoke calls.
 * GetAccountNameFromSecurityIdentifier writes a SID to bytes, looks it up and returns a one-entry
 * list holding a "DOMAIN\account" name and a type label from GettingObjectType. If the lookup
 * fails, the entry reads "Account Unknown(SID)". GetSidFromAccountName works the other way: it
 * resolves a name to its string SID, or returns an empty string. Both methods swallow exceptions
 * and return through completed tasks, so callers must check for an empty list or an empty string
 * rather than catch anything.
 */
using System;
using System.Collections.Generic;
using System.DirectoryServices;
using System.Runtime.InteropServices;
using System.Security.Principal;
using System.Threading.Tasks;


namespace EventLogCollector
{
    public class GetSidInfo
    {
        private object className = "GetSidInfo";
        private object nameSpaceName = "EventLogCollector";

        [DllImport("advapi32.dll", SetLastError = true, CharSet = CharSet.Auto)]
        public static extern bool ConvertSidToStringSid(IntPtr pSID, ref IntPtr ptrSid);

        [DllImport("advapi32.dll", SetLastError = true, CharSet = CharSet.Auto)]
        public static extern bool LookupAccountName(
            string lpSystemName,
            string lpAccountName,
            IntPtr Sid,
            ref int cbSid,
            string lpReferenceDomainName,
            ref int cchReferencedDomainName,
            ref int peUse
        );

        [DllImport("advapi32.dll", SetLastError = true, CharSet = CharSet.Auto)]
        public static extern bool LookupAccountSid(
                    string systemName,
                    byte[] psid,
                    string accountName,
                    ref int cbAccount,
                    string domainName,
                    ref int cbDomainName,
                    ref short use
                  );

        /// <summary>
        /// Returns one entry on a successful or failed lookup, and an empty list when an exception
        /// is thrown, for example by the Substring calls below.
        /// </summary>
        internal async Task<List<AccInfo>> GetAccountNameFromSecurityIdentifier(SecurityIdentifier SID, string ServerName)
        {
            var isExternal = true;
            var accountName = string.Empty;
            var accounttype = string.Empty;
            bool lookNameStatus;
            var accountNameBuffer = " ";
            var accountNameLength = 0;
            var domainNameBuffer = " ";
            var domainNameLength = 0;
            short sidUse = 0;
            // 100 bytes is more than SecurityIdentifier.MaxBinaryLength (68), so GetBinaryForm can
            // write any SID into this buffer at offset 0.
            var numArray = new byte[100];
            var accInfoArrayList = new List<AccInfo>();

            try
            {
                isExternal = false;
                SID.GetBinaryForm(numArray, 0);
                // The first call passes zero lengths. The API then reports the buffer sizes it
                // needs through accountNameLength and domainNameLength, and those sizes are reused
                // in the second call.
                lookNameStatus = GetSidInfo.LookupAccountSid(ServerName, numArray, accountNameBuffer, ref accountNameLength, domainNameBuffer, ref domainNameLength, ref sidUse);
                accountNameBuffer = new string(' ', 255);
                domainNameBuffer = new string(' ', 255);
                lookNameStatus = GetSidInfo.LookupAccountSid(ServerName, numArray, accountNameBuffer, ref accountNameLength, domainNameBuffer, ref domainNameLength, ref sidUse);
                if (lookNameStatus)
                {
                    // The returned text is cut at the last null character. If a buffer holds no
                    // null character, LastIndexOf returns -1 and Substring throws, which ends the
                    // method in the catch with an empty list.
                    domainNameBuffer = domainNameBuffer.Substring(0, domainNameBuffer.LastIndexOf('\0'));
                    accountNameBuffer = accountNameBuffer.Substring(0, accountNameBuffer.LastIndexOf('\0'));
                    // With an empty or whitespace domain, only the account name is kept. For
                    // example, domain "CORP" and account "jdoe" become "CORP\jdoe".
                    var str = !string.IsNullOrWhiteSpace(domainNameBuffer) ? string.Format("{0}{1}{2}", domainNameBuffer, "\\", accountNameBuffer) : string.Format("{0}", accountNameBuffer);
                    accountName = str;
                    accounttype = this.GettingObjectType(sidUse);
                    accInfoArrayList.Add(new AccInfo()
                    {
                        accountName = accountName,
                        accountType = accounttype
                    });
                    isExternal = true;
                }
                else
                {
                    // The entry for an unresolved SID keeps accountType empty, because accounttype
                    // is only set on success.
                    accountName = "Account Unknown(" + SID.Value + ")";
                    accInfoArrayList.Add(new AccInfo()
                    {
                        accountName = accountName,
                        accountType = accounttype
                    });
                    isExternal = false;
                }
            }
            catch (Exception)
            {
                isExternal = false;
            }
            Task<List<AccInfo>> task = Task.FromResult(accInfoArrayList);
            return await task;
        }

        /// <summary>
        /// Maps the SID_NAME_USE value returned by LookupAccountSid to a label for values 1 to 9,
        /// and returns an empty string for any other value. Labels are compared as literal text:
        /// "Invalid " and "Unknown " end with a space, and "computer" is lower case.
        /// </summary>
        private string GettingObjectType(short use)
        {
            var retunvalue = string.Empty;
            switch (use)
            {
                case 1:
                    retunvalue = "User";
                    break;
                case 2:
                    retunvalue = "Group";
                    break;
                case 3:
                    retunvalue = "Domain";
                    break;
                case 4:
                    retunvalue = "Alias";
                    break;
                case 5:
                    retunvalue = "Well-known Group";
                    break;
                case 6:
                    retunvalue = "Deleted Account";
                    break;
                case 7:
                    retunvalue = "Invalid ";
                    break;
                case 8:
                    retunvalue = "Unknown ";
                    break;
                case 9:
                    retunvalue = "computer";
                    break;
            }
            return retunvalue;
        }

        /// <summary>
        /// Returns the account's string SID, or an empty string if the lookup or the conversion
        /// fails or throws.
        /// </summary>
        internal async Task<string> GetSidFromAccountName(string userName, string hostName)
        {
            var lookBuffer = string.Empty;
            var lpReferencedDomainName = false;
            IntPtr ptrSid;
            var cbSid = 0;
            var cchReferencedDomainName = 0;
            var peUse = 0;

            Task<string> taskSID;
            IntPtr ptrStringSid = IntPtr.Zero;

            string stringSid = string.Empty;
            try
            {
                // This sizing call passes no SID buffer and zero lengths, so that the API fills in
                // cbSid and cchReferencedDomainName with the sizes it needs before the real call.
                lpReferencedDomainName = GetSidInfo.LookupAccountName(hostName, userName, IntPtr.Zero, ref cbSid, (string)null, ref cchReferencedDomainName, ref peUse);
                ptrSid = Marshal.AllocHGlobal(cbSid);
                lookBuffer = new string(' ', cchReferencedDomainName);
                lpReferencedDomainName = GetSidInfo.LookupAccountName(hostName, userName, ptrSid, ref cbSid, lookBuffer, ref cchReferencedDomainName, ref peUse);
                if (lpReferencedDomainName)
                {
                    // ConvertSidToStringSid allocates the text it returns. That text is copied to
                    // a managed string first and only then freed.
                    if (GetSidInfo.ConvertSidToStringSid(ptrSid, ref ptrStringSid))
                    {
                        var sid = string.Empty;
                        sid = Marshal.PtrToStringAuto(ptrStringSid);
                        stringSid = sid;
                        Marshal.FreeHGlobal(ptrStringSid);
                    }
                }
                // The SID buffer is freed whether or not the lookup succeeded, and before the
                // result is checked.
                Marshal.FreeHGlobal(ptrSid);
                if (!string.IsNullOrWhiteSpace(stringSid))
                {
                    taskSID = Task.FromResult(stringSid);
                    return await taskSID;
                }
                // When the first attempt yields no SID, the whole size-then-lookup sequence runs
                // once more, using the sizes left by the first attempt. There is no further retry
                // after this.
                if (string.IsNullOrWhiteSpace(stringSid))
                {
                    lpReferencedDomainName = GetSidInfo.LookupAccountName(hostName, userName, IntPtr.Zero, ref cbSid, (string)null, ref cchReferencedDomainName, ref peUse);
                    ptrSid = Marshal.AllocHGlobal(cbSid);
                    lookBuffer = new string(' ', cchReferencedDomainName);
                    lpReferencedDomainName = GetSidInfo.LookupAccountName(hostName, userName, ptrSid, ref cbSid, lookBuffer, ref cchReferencedDomainName, ref peUse);
                    if (lpReferencedDomainName)
                    {
                        if (GetSidInfo.ConvertSidToStringSid(ptrSid, ref ptrStringSid))
                        {
                            var sid = string.Empty;
                            sid = Marshal.PtrToStringAuto(ptrStringSid);
                            stringSid = sid;
                            Marshal.FreeHGlobal(ptrStringSid);
                        }
                    }
                    Marshal.FreeHGlobal(ptrSid);
                }
            }
            catch (Exception)
            {
            }
            taskSID = Task.FromResult(stringSid);
            return await taskSID;
        }
    }
}
