/*
 * Resolves a domain controller's default naming context by binding to its RootDSE over LDAP, and
 * builds an LDAP ADsPath from it. GetDefaultNamingContextAsync calls ReadRootDSE, which calls
 * Bind. Each step catches its own exceptions, logs them through the WriteLog instance made in the
 * constructor, and returns an empty string or null instead of throwing. The distinguished name
 * lives in a shared field that ReadRootDSE clears and refills. The class also builds an objectSid
 * LDAP filter from a SecurityIdentifier.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.DirectoryServices;
using System.Security.Principal;
using System.Text;
using System.Threading.Tasks;

namespace EventLogCollector
{
    public class CollectAdObjects
    {
        // Create copy of WriteLog
        private IWriteLog _WriteLogUtil = null;
        public CollectAdObjects()
        {
            _WriteLogUtil = new WriteLog();
        }

        public string _moduleName = "EventLogCollector";
        public string _className = "CollectADObjects";

        internal string strRootDomainDefaultNamingContextADsPath = string.Empty;
        internal string strRootDomainDefaultNamingContextDN = string.Empty;
        private string _strRootDomainADsPath = string.Empty;
        public string _mstrHostName = string.Empty;

        private string _strRootDomainADsPathOU = string.Empty;

        internal List<string> _defaultObjectTypes = new List<string>();
        public List<string> _importantEvents = new List<string>();
        private StringBuilder _strPropertyNameList = new StringBuilder();
        internal DataTable _objectData = new DataTable();

        private BufferBridgeActionBlock _ADObjBufferBlock = new BufferBridgeActionBlock();
        private Stopwatch _ADObjTimer = new Stopwatch();

        /// <summary>
        /// Creates ADsPath of root domain
        /// </summary>
        public string GetDefaultNamingContextAsync(string strHostName, string strUserName, string strPassword)
        {
            try
            {
                strRootDomainDefaultNamingContextDN = ReadRootDSE(strHostName, strUserName, strPassword);

                if (!string.IsNullOrWhiteSpace(strRootDomainDefaultNamingContextDN))
                {
                    _strRootDomainADsPath = "LDAP://" + strHostName + "/" + strRootDomainDefaultNamingContextDN;
                }
            }
            catch (Exception ex)
            {
                _WriteLogUtil.WriteToLog(_moduleName, _className + " - GetDefaultNamingContextAsync", ex.Message);
            }

            return _strRootDomainADsPath;
        }
        /// <summary>
        /// Gets the root domain's distinguished name for a specific domain
        /// </summary>
        private string ReadRootDSE(string strDomainControllerName, string strUserName, string strPassword)
        {
            string strADsPath = string.Empty;
            string strBindADsPath = string.Empty;

            try
            {
                // Cleared first so that a failed bind or read returns an empty string rather than
                // the DN from an earlier call.
                strRootDomainDefaultNamingContextDN = string.Empty;
                strBindADsPath = "LDAP://" + strDomainControllerName + "/RootDSE";
                object objRootDSE = Bind(strBindADsPath, strUserName, strPassword);

                DirectoryEntry deRootDSE = new DirectoryEntry();
                deRootDSE = objRootDSE as DirectoryEntry;

                // If Bind returned null, the DN stays empty. A missing defaultNamingContext value
                // makes ToString throw, which is logged below and also leaves the DN empty.
                if (objRootDSE != null) strRootDomainDefaultNamingContextDN = deRootDSE.Properties["defaultNamingContext"].Value.ToString();
            }

            catch (Exception ex)
            {
                _WriteLogUtil.WriteToLog(_moduleName, _className + " - GetNamingContextDistinguishedName", ex.Message);
            }

            return strRootDomainDefaultNamingContextDN;
        }

        private object Bind(string ADsObjectPath, string strUserName, string strPassword)
        {
            object objADsObject = null;
            try
            {
                // A null or empty user name picks the GetADObjects constructor without
                // credentials; otherwise the user name and password are passed through.
                if (string.IsNullOrEmpty(strUserName))
                {
                    GetADObjects serverObject = new GetADObjects(ADsObjectPath);
                    objADsObject = serverObject.AD_Objects;
                }
                else
                {
                    GetADObjects serverObject = new GetADObjects(ADsObjectPath, strUserName, strPassword);
                    objADsObject = serverObject.AD_Objects;
                }
            }
            catch (Exception ex)
            {
                // On failure the error is logged and null is returned, which ReadRootDSE treats as
                // no result.
                _WriteLogUtil.WriteToLog(_moduleName, _className + " - ADsOpenObjectEx", ex.Message);
            }

            return objADsObject;
        }

        private async Task<string> GetLDAPFIlterStringAsync(SecurityIdentifier sid)
        {
            string query = string.Empty;

            try
            {
                // A null sid yields an empty filter; otherwise the SID's string form is embedded,
                // giving a filter such as ((objectSid=S-1-5-...)).
                if (sid != null)
                    query =
                        $@"((objectSid={sid}))";
            }
            catch (Exception ex)
            {
                _WriteLogUtil.WriteToLog(_moduleName, _className + " - GetLDAPFIlterStringAsync", ex.Message);
            }

            // The filter is computed synchronously and wrapped in an already completed task.
            return await Task.FromResult(query).ConfigureAwait(false);
        }
    }
}
