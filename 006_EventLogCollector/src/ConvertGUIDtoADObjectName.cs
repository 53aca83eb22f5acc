/*
 * Turns Active Directory GUIDs into readable names over LDAP. ResolveGuidToObjectName handles
 * object GUIDs: it encodes the GUID as an escaped byte string and binds to the default naming
 * context obtained from CollectAdObjects. It then searches that subtree for a matching objectGUID,
 * returning displayName or name. GUIDtoSchemaObjectName reads the naming contexts from RootDSE,
 * looks for a schemaIDGUID match in the schema, and falls back to a rightsGuid match under
 * CN=Extended-Rights. Both paths share ConvertToOctetString, and the instance method returns the
 * input GUID whenever it cannot produce a name.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Configuration;
using System.DirectoryServices;

namespace EventLogCollector
{
    public class ConvertGUIDtoADObjectName
    {
        /// <summary>
        /// Receives failures from the two Initialize helpers; ResolveGuidToObjectName itself drops
        /// its own exceptions without logging.
        /// </summary>
        private IWriteLog _writeLog;
        string _className = "ConvertGUIDtoADObjectName";
        public ConvertGUIDtoADObjectName()
        {
            _writeLog = new WriteLog();
        }
        /// <summary>
        /// Returns the input string unchanged when it is not a GUID, when the naming context comes
        /// back blank, when no displayname or name is found, or on any exception. A non-blank
        /// LDAPFilter replaces the objectGUID filter entirely, though guid must still parse.
        /// strUserName and strPassword serve both for reading the naming context and for the bind.
        /// </summary>
        internal string ResolveGuidToObjectName(string guid, string strHostName, string strUserName, string strPassword, bool isTombstone = false, string LDAPFilter = "")
        {
            string strDefaultNamingContext = string.Empty;
            DirectoryEntry LDAPEntry = new DirectoryEntry();
            DirectorySearcher LDAPSearcher = new DirectorySearcher();
            string LDAPstrObjectGUID = string.Empty, strObjGuid = string.Empty;
            try
            {
                Guid LDAPobjectGuid;
            try
            {
                // Only a parse check: a string the Guid constructor rejects is returned as is,
                // before any directory call.
                LDAPobjectGuid = new Guid(guid);
            }
                catch (Exception ex)
            {
                return guid;
            }
            // objectGUID is stored as binary, so the filter needs the escaped byte form, e.g.
            // \04\03\02\01..., rather than the dashed text.
            LDAPstrObjectGUID = ConvertByteToStringGUID(guid);

            CollectAdObjects objCollectAdObjects = new CollectAdObjects();
            strDefaultNamingContext = objCollectAdObjects.GetDefaultNamingContextAsync(strHostName, strUserName, strPassword);
            if (!string.IsNullOrWhiteSpace(strDefaultNamingContext))
            {
                // Secure authentication is requested; InitializeLDAPEntryObject decides from the
                // user name whether explicit credentials are used.
                LDAPEntry = InitializeLDAPEntryObject(strDefaultNamingContext, strUserName, strPassword, System.DirectoryServices.AuthenticationTypes.Secure);
                if (LDAPEntry != null)
                {
                    LDAPSearcher = InitializeLDAPSearchObject(LDAPEntry, System.DirectoryServices.SearchScope.Subtree,
                        new String[] { "name", "cn", "distinguishedname", "ADsPath", "displayName" }, string.IsNullOrWhiteSpace(LDAPFilter) ? "(objectGUID=" + LDAPstrObjectGUID + ")" : LDAPFilter);
                    if (LDAPSearcher != null)
                    {
                        // Tombstone lets the search return deleted objects, so a GUID of an object
                        // removed from the directory can still be named.
                        if (isTombstone)
                            LDAPSearcher.Tombstone = true;
                        // A search with no match ends in the outer catch, which returns the input
                        // GUID.
                        SearchResult srchResults = LDAPSearcher.FindOne();
                        // displayname is preferred and name is the fallback; if neither is present
                        // strObjGuid stays empty and the GUID is returned.
                        if (srchResults.Properties.Contains("displayname"))
                        {
                            strObjGuid = srchResults.Properties["displayname"][0].ToString();
                        }
                        else if(srchResults.Properties.Contains("name"))
                        {
                            strObjGuid = srchResults.Properties["name"][0].ToString();
                        }
                }
            }
                }
                if (!string.IsNullOrWhiteSpace(strObjGuid))
                    return strObjGuid;
           
            return guid;
        }
        catch (Exception x)
        {
            return guid;
        }
        finally
        {
            // Runs on every exit, including the early returns above, disposing whichever searcher
            // and entry the variables hold at that point.
            if (LDAPSearcher != null) LDAPSearcher.Dispose();
            if (LDAPEntry != null) LDAPEntry.Dispose();
        }
        }
        /// <summary>
        /// Configures the scope, the requested attributes, the filter, paging at 1000 entries per
        /// page and a 10 second per-page server limit. On an exception it logs and still returns
        /// the searcher as configured so far.
        /// </summary>
        private DirectorySearcher InitializeLDAPSearchObject(DirectoryEntry LDAPBasePathEntry, System.DirectoryServices.SearchScope LDAPSearchScope, String[] LDAPProppertiesToLoad,
           string LDAPFilter)
        {
            DirectorySearcher LDAPSearchObject = new DirectorySearcher();
            try
            {
                LDAPSearchObject = new DirectorySearcher(LDAPBasePathEntry);
                LDAPSearchObject.SearchScope = LDAPSearchScope;
                if (LDAPProppertiesToLoad != null)
                {
                    LDAPSearchObject.PropertiesToLoad.AddRange(LDAPProppertiesToLoad);
                }
                LDAPSearchObject.PageSize = 1000;
                LDAPSearchObject.Filter = LDAPFilter;
                LDAPSearchObject.ServerPageTimeLimit = TimeSpan.FromSeconds(10);
                return LDAPSearchObject;
            }
            catch (Exception ex)
            {
                _writeLog.WriteToLog(_className, "OpenDirectorySearcher", ex.Message);
                return LDAPSearchObject;
            }
        }
        /// <summary>
        /// An exactly empty user name binds with the process's own credentials through the
        /// path-only constructor; null or any other value goes to the credentialed overload with
        /// AuthTypes. A blank path returns an entry with no path set.
        /// </summary>
        private DirectoryEntry InitializeLDAPEntryObject(string strADPath, string strUserName, string strPassword, AuthenticationTypes AuthTypes)
        {
            DirectoryEntry LDAPEntryObject = new DirectoryEntry();
            try
            {
                if (!string.IsNullOrWhiteSpace(strADPath))
                {
                    if (strUserName == "")
                        LDAPEntryObject = new DirectoryEntry(strADPath);
                    else
                        LDAPEntryObject = new DirectoryEntry(strADPath, strUserName, strPassword, AuthTypes);
                    return LDAPEntryObject;
                }
                else
                    return LDAPEntryObject;
            }
            catch (Exception ex)
            {
                _writeLog.WriteToLog(_className, "OpenDirectoryEntryObject  Binding to the object path '" + strADPath, "' using credential '" + strUserName + "'");
                return LDAPEntryObject;
            }
        }
        private string ConvertByteToStringGUID(string guid)
        {
            Guid obj = new Guid(guid);
            string objguid = ConvertToOctetString(obj.ToByteArray());
            return objguid;
        }
        /// <summary>
        /// Writes each byte as a backslash plus two uppercase hex digits, the escape LDAP filters
        /// use for binary values; a 16-byte GUID gives a 48-character string. Guid.ToByteArray
        /// stores the first three fields little-endian, so a GUID starting 01020304-0506-0708
        /// encodes as \04\03\02\01\06\05\08\07 followed by the remaining bytes in order.
        /// </summary>
        private static string ConvertToOctetString(byte[] binaryGuid)
            {
                StringBuilder result = new StringBuilder();
                for (int counter = 0; counter < binaryGuid.Length; counter++)
                {
                    result.AppendFormat(@"\{0}", binaryGuid[counter].ToString("X2"));
                }
                return result.ToString();
            }


        #region Resolve GUID to ADObject Name
        /// <summary>
        /// This method will convert the Schema ObjectType Guid to Schema Object
        /// </summary>
        /// <param name="objectType">Guid value of ObjectType</param>
        /// <param name="strHostName">Domain to query the Guid value</param>
        /// <param name="strUserName">Domain User Name</param>
        /// <param name="strPassword">Domain User Password</param>
        /// <returns>GUID converted Object</returns>
        public static string GUIDtoSchemaObjectName(string objectType, string strHostName,
            string strUserName, string strPassword)
        {
            DirectoryEntry RootDSE, schema, config;
            // Holds the RootDSE attribute name first and is then overwritten with that attribute's
            // value, the schema container DN.
            string schemaNamingContext = "schemaNamingContext";
            string configurationNamingContext = "configurationNamingContext";
            // Prefix of the extended-rights container; the configuration naming context is
            // appended below to form its full DN.
            string searchConfigLoc = "CN=Extended-Rights,";
            string name = string.Empty;

            // An objectType that is not a GUID throws at the parse below; the catch prints the
            // message and the method returns an empty string.
            try
            {
                // The guid value of the object
                Guid objectAttributeGuid = new Guid(objectType);

                #region If
                // RootDSE object initialization
                if(string.IsNullOrEmpty(strUserName))
                    RootDSE = new DirectoryEntry("LDAP://" + strHostName + "/RootDSE");
                else
                    RootDSE = new DirectoryEntry("LDAP://" + strHostName + "/RootDSE", strUserName, strPassword,
                        AuthenticationTypes.Secure | AuthenticationTypes.FastBind);
                // Mono reads the rootDSE at the server's empty DN and takes "RootDSE" for a DN.
                if (Type.GetType("Mono.Runtime") != null) RootDSE.Path = "LDAP://" + strHostName + "/";

                // Naming Context of Domain Schema
                schemaNamingContext = (string)RootDSE.Properties[schemaNamingContext].Value;

                // Naming Context of Domain Configuration
                searchConfigLoc += (string)RootDSE.Properties[configurationNamingContext].Value;

                
                // The same empty-versus-supplied user name rule as for RootDSE decides how the
                // schema and configuration entries bind; these use Secure without FastBind.
                if (string.IsNullOrEmpty(strUserName))
                {
                    // Schema Context
                    schema = new DirectoryEntry("LDAP://" + strHostName + "/" + schemaNamingContext);

                    // Configuration Context
                    config = new DirectoryEntry("LDAP://" + strHostName + "/" + searchConfigLoc);
                }
                else
                {
                    // Schema Context with entry credentials
                    schema = new DirectoryEntry("LDAP://" + strHostName + "/" + schemaNamingContext, strUserName,
                        strPassword, AuthenticationTypes.Secure);

                    // Configuration Context with entry credentials
                    config = new DirectoryEntry("LDAP://" + strHostName + "/" + searchConfigLoc, strUserName,
                        strPassword, AuthenticationTypes.Secure);
                }


                // Try to find the object in schema
                name = FindAttributeName(objectAttributeGuid, schema);

                // Not found then check in configuration
                if (string.IsNullOrEmpty(name))
                {
                    // Extended rights are not schema objects, so a GUID that matches no
                    // schemaIDGUID is retried as a rightsGuid.
                    name = FindRightsName(objectAttributeGuid, config);
                }

                RootDSE.Dispose();
                schema.Dispose();
                config.Dispose();
                #endregion               
            }
            catch (Exception ex)
            {
                // Errors go to the console because this static method cannot reach the instance
                // _writeLog.
                Console.WriteLine(ex.Message);
            }

            // Null when both searches came back empty, since SearchAndReturnObject returns null on
            // no match.
            return name;
        }

        /// <summary>
        /// Convert schema GUID to AD Object Name
        /// Modifided Date: Mar 02, 2018
        /// </summary>
        /// <param name="attributeGuid">Guid of the Schema object</param>
        /// <param name="schemaEntry">Domain Schema Directory Entry</param>
        /// <returns>Schema Object Name</returns>
        private static string FindAttributeName(Guid attributeGuid, DirectoryEntry schemaEntry)
        {
            // schemaIDGUID is binary, so it gets the same octet escaping as objectGUID; the
            // attribute read back is ldapDisplayName.
            string schemaGuid = string.Format("(schemaIDGUID={0})", ConvertToOctetString(attributeGuid.ToByteArray()));
            return SearchAndReturnObject(schemaGuid, "ldapDisplayName", schemaEntry);
        }

        /// <summary>
        /// Convert configuration GUID to AD Object Name
        /// Modifided Date: Mar 02, 2018
        /// </summary>
        /// <param name="rightGuid">Guid of the control access object</param>
        /// <param name="configEntry">Domain configuration Directory Entry</param>
        /// <returns>Control Access Object Name</returns>
        private static string FindRightsName(Guid rightGuid, DirectoryEntry configEntry)
        {
            // rightsGuid holds the GUID as text, so the dashed "D" form
            // (xxxxxxxx-xxxx-xxxx-xxxx-xxxxxxxxxxxx) is used instead of octets; the attribute read
            // back is cn.
            string rightsGuid = string.Format("(rightsGuid={0})", rightGuid.ToString("D"));
            return SearchAndReturnObject(rightsGuid, "cn", configEntry);
        }

        /// <summary>
        /// Directory Searcher Search and return properties name
        /// Modifided Date: Mar 02, 2018
        /// </summary>
        /// <param name="strFilter">Searcher Filter</param>
        /// <param name="attributeName">Searcher Attribute</param>
        /// <param name="strDirectoryEntry">Directory Entry object</param>
        /// <returns></returns>
        private static string SearchAndReturnObject(string strFilter, string attributeName, DirectoryEntry strDirectoryEntry)
        {
            // Searches only the direct children of the given entry, where schema objects and
            // extended rights sit in their containers; stays null when nothing matches.
            string strReturnValue = null;

            // Creates Directory searcher using security credentionals
            using (var filterSearcher = new DirectorySearcher(strDirectoryEntry))
            {
                // Setting the parent
                filterSearcher.SearchScope = SearchScope.OneLevel;

                // Selecting the specific property
                filterSearcher.PropertiesToLoad.Add(attributeName);
                filterSearcher.Filter = strFilter;

                // Search and Find the properties
                SearchResult result = filterSearcher.FindOne();

                // If the result has something 
                if (result != null)
                {
                    // Takes the first value of the single requested attribute.
                    strReturnValue = (string)result.Properties[attributeName][0];
                }
            }

            // Return the Attributes Name
            return strReturnValue;
        }
        #endregion
    }
}
