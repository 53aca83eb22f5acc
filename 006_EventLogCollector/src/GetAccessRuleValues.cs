/*
 * Turns an SDDL security descriptor into readable access-control lines, in the style of a folder
 * permissions dialog. GetAccessRuleValue parses the descriptor's access section, collects explicit
 * and inherited rules with SIDs as identities, formats each one through GetAccessRule, and joins
 * the lines with CRLF into a single list entry. GetAccessRule resolves each identity to an account
 * name through GetSidInfo. When that lookup reports an unknown account, it falls back first to
 * DoWork's fixed table of well-known SIDs and then to domain RID suffixes. It then appends allow
 * or deny, the rights without Synchronize, the inherited flag and GetInheritValue's scope text.
 */
using System;
using System.Collections.Generic;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Text;
using System.Threading.Tasks;

namespace EventLogCollector
{
    public class GetAccessRuleValues
    {
        /// <summary>
        /// gets all file system access rule inherited and non inherited details
        /// </summary>
        /// <param name="sidValue"></param>
        /// <param name="hostName"></param>
        /// <returns></returns>
        internal async Task<List<string>> GetAccessRuleValue(string sidValue, string hostName)
        {
            List<string> acllist = new List<string>();
            StringBuilder accessRuleString = new StringBuilder();
            DirectorySecurity directoryAcl = new DirectorySecurity();

            AuthorizationRuleCollection ruleCol = new AuthorizationRuleCollection();

            // The sidValue argument is parsed as SDDL, and only its access section is loaded;
            // owner and group parts are not read.
            directoryAcl.SetSecurityDescriptorSddlForm(sidValue, (AccessControlSections.Access));
            // Both flags are true, so explicit and inherited rules are returned together.
            // Identities come back as SecurityIdentifier objects rather than account names, which
            // sends them into the SID branch of GetAccessRule.
            ruleCol = directoryAcl.GetAccessRules(true, true, typeof(SecurityIdentifier));

            foreach (FileSystemAccessRule rule in ruleCol)
            {
                // The separator is added before every rule except the first, so two rules give A,
                // CRLF, B with no trailing line break.
                if (accessRuleString.Length > 0)
                {
                    accessRuleString.Append("\r\n");
                    accessRuleString.Append(await GetAccessRule(rule, hostName));
                }
                else
                {
                    accessRuleString.Append(await GetAccessRule(rule, hostName));
                }

            }
            // The list receives the whole joined text as its single entry only when the input is
            // non-blank; otherwise an empty list is returned.
            if (!string.IsNullOrWhiteSpace(sidValue))
            {
                sidValue = accessRuleString.ToString();
                acllist.Add(accessRuleString.ToString());
            }

            return await Task.FromResult(acllist);
        }
        /// <summary>
        /// get the readable details of a file system accessrule
        /// </summary>
        /// <param name="sourcerule"></param>
        /// <param name="hostName"></param>
        /// <returns></returns>
        private async Task<string> GetAccessRule(FileSystemAccessRule sourcerule, string hostName)
        {
            string name, identityReferenceString, showorhideexpander, buttonbackground, accessControlType, isInherited, fileSystemRights, inheritanceFlags;
            string strValue;
            //resetting all varibales starts here
            name = identityReferenceString = showorhideexpander = buttonbackground = accessControlType = isInherited = fileSystemRights = inheritanceFlags = strValue = string.Empty;
            //resetting all varibales ends here
            if (sourcerule != null)
            {
                List<AccInfo> accInfo = new List<AccInfo>();
                if (sourcerule.IdentityReference.GetType().Equals((typeof(SecurityIdentifier)))) //checking whether identity reference is a proper SID and if so looking up its account
                {
                    identityReferenceString = sourcerule.IdentityReference.ToString();
                    GetSidInfo getSidInfo = new GetSidInfo();
                    // Only the first returned account is used as the display name.
                    accInfo = await getSidInfo.GetAccountNameFromSecurityIdentifier(((SecurityIdentifier)sourcerule.IdentityReference), hostName);
                    name = accInfo[0].accountName; //getting account name from the list of accounts
                }
                else //if identity reference is not a proper SID then resolving it through getsidinfo
                {
                    identityReferenceString = sourcerule.IdentityReference.ToString();
                    GetSidInfo getSidInfo = new GetSidInfo();
                    // Here the identity is an account name, so the lookup runs the other way and
                    // its result replaces the identity string. Name is left as it was.
                    string returnvalue = await getSidInfo.GetSidFromAccountName(sourcerule.IdentityReference.ToString(), hostName);
                    identityReferenceString = returnvalue;
                }
                if (accInfo[0].accountName.StartsWith("Account Unknown"))   // if the account could not be resolved, map the sid to a known account name or a domain group based on its rid number
                {
                    strValue = string.Empty;
                    // local variables
                    Dictionary<string, string> DomainADGroups = new Dictionary<string, string>();
                    // The table maps SID strings, plus some short aliases, to display names. The
                    // lookup uses the identity's string form, so a rule for S-1-5-32-544 resolves
                    // to Built-in Administrators.
                    DomainADGroups = await DoWork();   //Load SID array
                    if (DomainADGroups.Count > 0)
                    {
                        // TryGetValue sets strValue to null on a miss, and the whitespace checks
                        // below treat null the same as empty.
                        DomainADGroups.TryGetValue(sourcerule.IdentityReference.ToString(), out strValue);
                    }
                    if (!string.IsNullOrWhiteSpace(strValue))
                    {
                        name = strValue;
                    }
                    // Resolve Domain Groups and Local Accounts as we can't do that directly
                    // if it still equates to null
                    else
                    {
                        // Each test looks only at the trailing suffix, so a SID ending in -512
                        // gives Domain Admins. The suffixes do not overlap, so at most one
                        // matches, and an unmatched SID leaves strValue null.
                        if (sourcerule.IdentityReference.ToString().EndsWith("-500")) strValue = "Domain Administrators";
                        else if (sourcerule.IdentityReference.ToString().EndsWith("-512")) strValue = "Domain Admins";
                        else if (sourcerule.IdentityReference.ToString().EndsWith("-513")) strValue = "Domain Users";
                        else if (sourcerule.IdentityReference.ToString().EndsWith("-514")) strValue = "Domain Guests";
                        else if (sourcerule.IdentityReference.ToString().EndsWith("-515")) strValue = "Domain Computers";
                        else if (sourcerule.IdentityReference.ToString().EndsWith("-516")) strValue = "Domain Controllers";
                        else if (sourcerule.IdentityReference.ToString().EndsWith("-517")) strValue = "Certificate Publishers";
                        else if (sourcerule.IdentityReference.ToString().EndsWith("-518")) strValue = "Schema Administrators";
                        else if (sourcerule.IdentityReference.ToString().EndsWith("-519")) strValue = "Enterprise Administrators";
                        else if (sourcerule.IdentityReference.ToString().EndsWith("-520")) strValue = "Group Policy administrators";
                        else if (sourcerule.IdentityReference.ToString().EndsWith("-553")) strValue = "RAS Servers";
                        name = strValue;
                    }
                    // If neither the table nor the suffixes produced a name, the original Account
                    // Unknown text is kept instead of an empty name.
                    if (string.IsNullOrWhiteSpace(strValue))
                    {
                        name = accInfo[0].accountName;
                    }
                }
            }
            // The enum's ToString gives its name, for example Allow or Deny.
            accessControlType = ((AccessControlType)sourcerule.AccessControlType).ToString();
            isInherited = sourcerule.IsInherited.ToString();
            fileSystemRights = ((FileSystemRights)sourcerule.FileSystemRights).ToString();
            // Worked example: "ReadAndExecute, Synchronize" becomes "ReadAndExecute, " after
            // Replace, then "ReadAndExecute," after TrimEnd, and finally "ReadAndExecute" after
            // the comma trim.
            if (fileSystemRights.Contains("Synchronize"))
            {
                fileSystemRights = fileSystemRights.Replace("Synchronize","").TrimEnd();
                if(fileSystemRights.EndsWith(","))
                fileSystemRights = fileSystemRights.TrimEnd(',');
            }
            // Used to decipher ACE information

            inheritanceFlags = await GetInheritValue((short)sourcerule.InheritanceFlags, (short)sourcerule.PropagationFlags);
            // Produces, for example, "Everyone (Allow; ReadAndExecute; False; This folder,
            // subfolders and files)", with True or False taken from IsInherited.
            string resultrule = string.Format("{0}{1}{2}{3}{4}{5}{6}{7}{8}{9}", name, " (", accessControlType, "; ", fileSystemRights, "; ", isInherited, "; ", inheritanceFlags, ")");
            return await Task.FromResult(resultrule);
        }
        /// <summary>
        /// Gets the string of inherited   and propagation flag similar to dsa.msc tool
        /// </summary>
        /// <param name="iFlag"></param>
        /// <param name="pFlag"></param>
        /// <returns></returns>
        private async Task<string> GetInheritValue(short iFlag, short pFlag)
        {
            string strflag = string.Empty;
            // The arguments are the InheritanceFlags and PropagationFlags values: ContainerInherit
            // is 1 and ObjectInherit is 2 (3 means both), while NoPropagateInherit is 1 and
            // InheritOnly is 2. Because & binds tighter than |, each test reads as (a and b) or (c
            // and d).
            if (iFlag == 0 & pFlag == 0)
            {
                strflag = "This folder only";
            }
            else if (iFlag == 3 & pFlag == 1 | iFlag == 3 & pFlag == 0)
            {
                strflag = "This folder, subfolders and files";
            }
            else if (iFlag == 1 & pFlag == 1 | iFlag == 1 & pFlag == 0)
            {
                strflag = "This folder and subfolders";
            }
            else if (iFlag == 2 & pFlag == 1 | iFlag == 2 & pFlag == 0)
            {
                strflag = "This folder and files";
            }
            else if (iFlag == 3 & pFlag == 3 | iFlag == 3 & pFlag == 2)
            {
                strflag = "Subfolders and files only";
            }
            else if (iFlag == 1 & pFlag == 3 | iFlag == 1 & pFlag == 2)
            {
                strflag = "Subfolders only";
            }
            else if (iFlag == 2 & pFlag == 3 | iFlag == 2 & pFlag == 2)
            {
                strflag = "Files only";
            }
            // Any other pairing, such as iFlag 0 with a nonzero pFlag, returns an empty string.
            return await Task.FromResult(strflag);
        }
        /// <summary>
        /// Creates a dictionary object of all hardcoded account names
        /// </summary>
        /// <returns></returns>
        private async Task<Dictionary<string, string>> DoWork()
        {
            // Define known default SID values - from most object all configurations
            Dictionary<string, string> SidArray = new Dictionary<string, string>
            {
                {"S-1-5-32-548", "Account Operators"},
                {"S-1-5-32-554", "Alias to allow previous Windows 2000"},
                {"S-1-5-7", "Anonymous Logon"},
                {"S-1-5-11", "Authenticated Users"},
                {"S-1-5-32-551", "Backup Operators"},
                {"S-1-5-3", "Batch"},
                {"S-1-5-32-544", "Built-in Administrators"},
                {"S-1-5-32-546", "Built in Guests"},
                {"S-1-5-32-545", "Built-in Users"},
                {"S-1-5-32-574", "Certificate Server Administrators"},
                {"S-1-2-1", "Console Logon"},
                {"S-1-3-1", "Creator Group"},
                {"S-1-3-0", "Creator Owner"},
                {"DA", "Domain Administrators"},
                {"DC", "Domain Computers"},
                {"DD", "Domain Controllers"},
                {"DG", "Domain Guests"},
                {"DU", "Domain Users"},
                {"S-1-5-32-573", "Event Log Readers"},
                {"EA", "Enterprise Administrators"},
                {"ED", "Enterprise Domain Controllers"},
                {"S-1-1-0", "Everyone"},
                {"PA", "Group Policy Administrators"},
                {"S-1-5-4", "Interactively logged-on user"},
                {"S-1-5-32-568", "IIS logged-on user"},
                {"LA", "Local Administrator"},
                {"LG", "Local Guest"},
                {"S-1-5-19", "Local Service Account"},
                {"S-1-5-18", "Local System"},
                {"S-1-5-2", "Network Logon User"},
                {"S-1-5-32-556", "Network Configuration Operators"},
                {"S-1-5-20", "Network Service Account"},
                {"S-1-5-32-550", "Printer Operators"},
                {"S-1-5-10", "Self"},
                {"S-1-5-32-547", "Power Users"},
                {"RS", "RAS Servers group"},
                {"S-1-5-13", "Terminal Server Users"},
                {"S-1-5-32-552", "Replicator"},
                {"S-1-5-12", "Restricted Code"},
                {"SA", "Schema Administrators"},
                {"S-1-5-32-549", "Server Operators"},
                {"S-1-5-6", "Service Logon User"}
            };
            // A fresh dictionary is built on every call. Lookups use the default string comparer,
            // so a key must match the identity string exactly, including case.
            return await Task.FromResult(SidArray);
        }
    }
}
