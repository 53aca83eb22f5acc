/*
 * Wraps a directory lookup: the constructors open a DirectoryEntry for an ADSI path, optionally
 * with credentials and secure authentication, and publish the outcome through AD_Objects. With
 * only a path, or with credentials and a path containing RootDSE, the published result is the
 * DirectoryEntry itself. With credentials and any other path, a DirectorySearcher runs FindOne
 * under that entry and the SearchResult is published instead. Failures are caught and written to
 * the log rather than thrown, so callers must check and cast AD_Objects themselves.
 */
using System;
using System.DirectoryServices;

namespace EventLogCollector
{
    public class GetADObjects
    {
        /// <summary>
        /// Holds either a DirectoryEntry or a SearchResult, depending on which constructor ran and
        /// which branch it took. It stays null if the credentialed constructor throws before
        /// assigning it.
        /// </summary>
        internal object objAdObjects;
        private DirectorySearcher directorySearcher;
        private SearchResult OneData;

        string strDomainFDQN = string.Empty;
        string strDomainUserName = string.Empty;
        string strDomainPassword = string.Empty;
        /// <summary>
        /// Starts as an unbound entry, so if the single-argument constructor fails to build one,
        /// this placeholder is what gets published.
        /// </summary>
        DirectoryEntry dirEntry = new DirectoryEntry();
        public IWriteLog _appLogs;
        object classname = "EventLogCollector";
        string methodname = "GetADObjects";
        /// <summary>
        /// The other constructors chain here, so the logger exists before their catch blocks use
        /// it.
        /// </summary>
        public GetADObjects()
        {
            _appLogs = new WriteLog();
        }
        public GetADObjects(string strAdsPath) : this()
        {
            strDomainFDQN = strAdsPath;
            try
            {
                dirEntry = new DirectoryEntry(strAdsPath);
            }
            catch (Exception ex)
            {
                _appLogs.WriteToLog(classname + " " + methodname, " GetADObjects: UserName is Empty", ex.Message, 0, "");
            }
            objAdObjects = dirEntry;
        }
        public object AD_Objects
        {
            get { return objAdObjects; }
        }
        public GetADObjects(string strAdsPath, string strUserName, string strPassword) : this()
        {
            strDomainFDQN = strAdsPath;
            strDomainUserName = strUserName;
            strDomainPassword = strPassword;
            try
            {
                // Contains is case-sensitive, so a path with a lowercase rootdse falls through to
                // the search branch.
                if (strAdsPath.Contains("RootDSE"))
                {
                    dirEntry = new DirectoryEntry(strAdsPath, strUserName, strPassword, AuthenticationTypes.Secure);
                    this.objAdObjects = dirEntry;
                }
                else
                {
                    dirEntry = new DirectoryEntry(strAdsPath, strUserName, strPassword, AuthenticationTypes.Secure);
                    directorySearcher = new DirectorySearcher(dirEntry);
                    directorySearcher.PropertiesToLoad.Add("cn");
                    directorySearcher.PropertiesToLoad.Add("objectGUID");
                    directorySearcher.PropertiesToLoad.Add("objectSID");
                    directorySearcher.PropertiesToLoad.Add("canonicalName");
                    directorySearcher.PropertiesToLoad.Add("displayName");
                    directorySearcher.PropertiesToLoad.Add("userPrincipalName");
                    directorySearcher.PropertiesToLoad.Add("sAMAccountName");
                    directorySearcher.PropertiesToLoad.Add("PasswordExpired");
                    directorySearcher.PropertiesToLoad.Add("userWorkstations");
                    directorySearcher.PropertiesToLoad.Add("isAccountLocked");
                    directorySearcher.PropertiesToLoad.Add("userAccountControl");
                    directorySearcher.PropertiesToLoad.Add("accountExpires");
                    directorySearcher.PropertiesToLoad.Add("pwdLastSet");
                    directorySearcher.PropertiesToLoad.Add("Account Expiration Date");
                    directorySearcher.PropertiesToLoad.Add("userFlags");
                    // FindOne returns the first match under the entry for the searcher's default
                    // filter, or null when nothing matches. Only the properties listed above are
                    // loaded into the result.
                    OneData = directorySearcher.FindOne();
                    this.objAdObjects = OneData;
                }
            }
            catch (Exception ex)
            {
                _appLogs.WriteToLog(classname + " " + methodname, " GetADObjects", ex.Message, 0, "");
            }
        }
    }
}
