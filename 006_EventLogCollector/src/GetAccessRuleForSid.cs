/*
 * Converts security-descriptor strings and share attributes taken from an event into lists of
 * strings that describe what changed. The first GetAccessRule overload handles one descriptor:
 * readerName chooses the old or new side, an SDDL string beginning with "O:" is resolved to the
 * owner's account name through GetSidInfo, and anything else is expanded into access-rule values
 * through GetAccessRuleValues. The second overload compares old and new remark, maximum-user and
 * SID pairs and appends one group of four strings for each changed attribute. Both overloads
 * return an empty list when nothing applies.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.DirectoryServices;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Text;
using System.Threading.Tasks;
using Microsoft.Win32;
using System.Net.NetworkInformation;


namespace EventLogCollector
{
    public class GetAccessRuleForSid
    {
        private string resultValue;
        private string ownerValue = string.Empty;
        private string accessValue = string.Empty;
        private string permissionValue = string.Empty;
        /// <summary>
        /// Only the old side appends a change-type label as the last element; the new side returns
        /// bare values, so callers tell the label apart by its position.
        /// </summary>
        internal async Task<List<string>> GetAccessRule(string eventId, string readerName, string sidValue, string hostName)
        {
            var sdDetails = new StringBuilder();
            var directorySecurity = new DirectorySecurity();
            var ruleCollection = new AuthorizationRuleCollection();
            var changeTypes = new List<string>();
            var accessRules = new List<string>();

            #region Checking Old SD
            // readerName is compared case-sensitively, and any value other than "OldSd" or "NewSd"
            // falls through to the empty list at the end.
            if (readerName == "OldSd")
            {
                var ownerResult = new List<string>();

                if (sidValue.StartsWith("O:")) //Owner
                {
                    changeTypes.Add("Owner");
                    // Only the owner section of the SDDL is parsed, so any group or ACL parts of
                    // the string are ignored here.
                    directorySecurity.SetSecurityDescriptorSddlForm(sidValue, AccessControlSections.Owner);
                    var sidInfo = new GetSidInfo();
                    List<AccInfo> accountInfo = new List<AccInfo>();
                    accountInfo = await sidInfo.GetAccountNameFromSecurityIdentifier((SecurityIdentifier)directorySecurity.GetOwner(typeof(SecurityIdentifier)), hostName);
                    // Only the first account returned is used, which gives a two-element result:
                    // the owner name, then "Owner".
                    ownerResult.Add(accountInfo[0].accountName);
                    ownerResult.Add(changeTypes[0]);
                    // Awaiting Task.FromResult just yields the list already built; no further
                    // asynchronous work happens here.
                    return await Task.FromResult(ownerResult);
                }
                else //Security Permissions
                {
                    changeTypes.Add("Security Permissions");
                    var ruleValues = new GetAccessRuleValues();
                    accessRules = await ruleValues.GetAccessRuleValue(sidValue, hostName);
                    // The label goes after all rule values, so the result ends with "Security
                    // Permissions" however many rules came back.
                    accessRules.Add(changeTypes[0]);
                    return await Task.FromResult(accessRules);
                }
            }
            #endregion

            #region Checking New SD
            else if (readerName == "NewSd")
            {
                var newOwnerResult = new List<string>();

                if (sidValue.StartsWith("O:")) //Owner
                {
                    // This is the same owner lookup as on the old side, but the result holds only
                    // the account name, with no change-type label.
                    directorySecurity.SetSecurityDescriptorSddlForm(sidValue, AccessControlSections.Owner);
                    var newSidInfo = new GetSidInfo();
                    string accountName = string.Empty;
                    var newAccountInfo = new List<AccInfo>();
                    newAccountInfo = await newSidInfo.GetAccountNameFromSecurityIdentifier((SecurityIdentifier)directorySecurity.GetOwner(typeof(SecurityIdentifier)), hostName);
                    newOwnerResult.Add(newAccountInfo[0].accountName);
                    return await Task.FromResult(newOwnerResult);
                }
                else //Security Permissions
                {
                    var newRuleValues = new GetAccessRuleValues();
                    accessRules = await newRuleValues.GetAccessRuleValue(sidValue, hostName);
                    return await Task.FromResult(accessRules);
                }

            }
            #endregion

            #region Final Return if no data
            // Reached only when readerName matches neither branch; accessRules is still the empty
            // list created at the start.
            return await Task.FromResult(accessRules);
            #endregion
        }

        /// <summary>
        /// Each changed attribute adds four entries in this order: new value, old value, attribute
        /// name, change type. Remark is checked first, then maximum users, then SID, so with all
        /// three changed the list has twelve entries.
        /// </summary>
        internal async Task<List<string>> GetAccessRule(string attribute, string oldSid, string newSid, string oldRemark, string newRemark, string oldMaxUsers, string newMaxUsers, string hostName)
        {
            var changedAttributes = new List<string>();
            var changes = new List<string>();

            string changeType = string.Empty;

            #region if remark is added or deleted or modified
            // Both values must be non-blank to be compared, and the literal "N/A" marks an absent
            // value: N/A to text counts as an addition, text to N/A as a deletion, and N/A on both
            // sides adds nothing.
            if (!String.IsNullOrWhiteSpace(oldRemark) && !String.IsNullOrWhiteSpace(newRemark))
            {
                //If Remark is Modified
                if (!string.Equals(oldRemark, "N/A") && !string.Equals(newRemark, "N/A"))
                {
                    // The comparison ignores case, so a remark changed only in capitalisation is
                    // not reported.
                    if (!oldRemark.Equals(newRemark, StringComparison.InvariantCultureIgnoreCase))
                    {
                        changedAttributes.Add("Description");
                        changeType = "Modified (Value Changed)";
                        changes.Add(newRemark);
                        changes.Add(oldRemark);
                        // Index 0 is "Description" here because the remark block runs before any
                        // other attribute is added.
                        changes.Add(changedAttributes[0]);
                        changes.Add(changeType);
                    }
                }
                else if (string.Equals(oldRemark, "N/A") && !string.Equals(newRemark, "N/A"))
                {
                    changedAttributes.Add("Description");
                    changeType = "Modified (Value Added)";
                    changes.Add(newRemark);
                    changes.Add(oldRemark);
                    changes.Add(changedAttributes[0]);
                    changes.Add(changeType);
                }
                else if (!string.Equals(oldRemark, "N/A") && string.Equals(newRemark, "N/A"))
                {
                    changedAttributes.Add("Description");
                    changeType = "Modified (Value Deleted)";
                    changes.Add(newRemark);
                    changes.Add(oldRemark);
                    changes.Add(changedAttributes[0]);
                    changes.Add(changeType);
                }
            }
            #endregion

            #region if maxusers is added or deleted or modified
            if (!String.IsNullOrWhiteSpace(oldMaxUsers) && !String.IsNullOrWhiteSpace(newMaxUsers))
            {
                //If Max Users is Modified
                if (!string.Equals(oldMaxUsers, "N/A") && !string.Equals(newMaxUsers, "N/A"))
                {
                    if (!oldMaxUsers.Equals(newMaxUsers, StringComparison.InvariantCultureIgnoreCase))
                    {
                        changedAttributes.Add("Max Users Count");
                        changeType = "Modified (Value Changed)";

                        //Convert hex value to 32 bit => returns int
                        var newCount = System.Convert.ToInt32(newMaxUsers, 16);
                        var oldCount = System.Convert.ToInt32(oldMaxUsers, 16);

                        // The hex strings are parsed as 32-bit values, so "ffffffff" parses to -1,
                        // which is then reported as 2147483647, the largest int.
                        if (newCount == -1) { newCount = 2147483647; }
                        if (oldCount == -1) { oldCount = 2147483647; }

                        changes.Add(newCount.ToString());
                        changes.Add(oldCount.ToString());

                        // Count - 1 picks the entry just added, since "Description" may already
                        // sit at index 0.
                        changes.Add(changedAttributes[changedAttributes.Count - 1]);
                        changes.Add(changeType);
                    }
                }
                else if (string.Equals(oldMaxUsers, "N/A") && !string.Equals(newMaxUsers, "N/A"))
                {
                    changedAttributes.Add("Max Users Count");
                    changeType = "Modified (Value Added)";
                    // In the added and deleted cases the raw strings are stored unconverted, so
                    // one side stays "N/A" and the other keeps its hexadecimal form.
                    changes.Add(newMaxUsers);
                    changes.Add(oldMaxUsers);
                    changes.Add(changedAttributes[changedAttributes.Count - 1]);
                    changes.Add(changeType);
                }
                else if (!string.Equals(oldMaxUsers, "N/A") && string.Equals(newMaxUsers, "N/A"))
                {
                    changedAttributes.Add("Max Users Count");
                    changeType = "Modified (Value Deleted)";
                    changes.Add(newMaxUsers);
                    changes.Add(oldMaxUsers);
                    changes.Add(changedAttributes[changedAttributes.Count - 1]);
                    changes.Add(changeType);
                }
            }
            #endregion

            #region if sid is added or deleted or modified
            // SIDs are compared with ordinal, case-sensitive equality and with no "N/A" handling,
            // unlike the remark and maximum-user checks.
            if (!String.IsNullOrWhiteSpace(oldSid) && !String.IsNullOrWhiteSpace(newSid))
            {
                //If SID is Modified
                if (!oldSid.Equals(newSid))
                {
                    changedAttributes.Add("Share Permissions");
                    changeType = "Modified (Value Changed)";

                    #region Getting Access Rules Values for Old and New SID
                    var ruleValues = new GetAccessRuleValues();

                    var oldRules = new List<string>();
                    var newRules = new List<string>();

                    oldRules = await ruleValues.GetAccessRuleValue(oldSid, hostName);

                    newRules = await ruleValues.GetAccessRuleValue(newSid, hostName);

                    // Only the first rule value of each descriptor is kept, new before old,
                    // matching the order of the other groups.
                    changes.Add(newRules[0]);
                    changes.Add(oldRules[0]);

                    changes.Add(changedAttributes[changedAttributes.Count - 1]);
                    changes.Add(changeType);


                    #endregion

                }
            }
            #endregion
            // Returns the empty list when no attribute differs.
            return await Task.FromResult(changes);
        }
    }
}
