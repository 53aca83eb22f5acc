/*
 * Decides which field names a database table lacks and builds the bracketed nvarchar column list
 * for them. FindNewColumnNamesAsync reads the table's columns through DatabaseOperations and keeps
 * the names with no exact match. FormSQLTableCreationQueryFormString gives each name a length
 * taken from fixed attribute lists, and names not in any list get nvarchar(max). Both paths test
 * membership with List.Exists(Contain), and Contain reads the shared contains field. That field
 * must be set just before each Exists call, so calls on one instance must not overlap. Every
 * failure is caught and logged rather than thrown.
 */
namespace EventLogCollector
{
    using System;
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using System.Linq;
    using System.Text;
    using System.Threading.Tasks;

    public class AdObjectsDataParallelism
    {
        /// <summary>
        /// Created in the constructor. Every catch block logs through it, passing the module name,
        /// a method label and the exception message.
        /// </summary>
        private IWriteLog loggerComponentReference;
        /// <summary>
        /// Holds the column list built by FormSQLTableCreationQueryFormString. It is replaced at
        /// the start of each build, and its content is left in place for later use.
        /// </summary>
        StringBuilder stbFormSQLTableCreationQueryFormString = new StringBuilder();
        /// <summary>
        /// Holds the value that Contain compares against. Each lookup sets it first, because
        /// List.Exists can only pass the candidate item to the predicate.
        /// </summary>
        private string contains = string.Empty;
        public string _moduleName = "EventLogCollector";
        public string _className = "AdObjectsDataParallelism";

        public AdObjectsDataParallelism()
        {
            this.loggerComponentReference = new WriteLog();
        }

        /// <summary>
        /// Returns the names in allFieldsName that have no exact, case-sensitive match among the
        /// table's columns. For example, fields ["name", "mail"] against columns ["name"] give
        /// ["mail"]. Duplicate missing names are returned twice.
        /// </summary>
        private async Task<List<string>> FindNewColumnNamesAsync(List<string> allFieldsName, string mstrTableName, SqlConnection objCn)
        {
            List<string> allFieldsNameExistsInDb = new List<string>();
            List<string> newFields = new List<string>();
            DatabaseOperations databaseOperationsReferenceObject = new DatabaseOperations();
            try
            {
                allFieldsNameExistsInDb = await databaseOperationsReferenceObject.GetAllColumnsNamesFromTableAsync(objCn, mstrTableName);


                foreach (var fieldName in allFieldsName)
                {
                    // This must be set before Exists runs, or Contain would compare against the
                    // previous field name.
                    contains = fieldName;
                    if (!allFieldsNameExistsInDb.Exists(Contain))
                        newFields.Add(fieldName);
                }
            }
            catch (Exception ex)
            {
                // The name list collected before the failure is still returned, so a failed column
                // read can yield an empty or partial list.
                this.loggerComponentReference.WriteToLog(_moduleName, "FindNewColumnNames", ex.Message, 0, "");
            }

            return await Task.FromResult(newFields);
        }

        /// <summary>
        /// This is an ordinal, case-sensitive equality test, so "objectGUID" does not match
        /// "objectguid".
        /// </summary>
        public bool Contain(string stringValue)
        {
            return stringValue == contains;
        }

        /// <summary>
        /// Clears the builder, appends one definition per name, then drops the trailing ", ". For
        /// example, ["c", "mail"] becomes "[c] nvarchar(7), [mail] nvarchar(256)". An empty list
        /// leaves the builder empty.
        /// </summary>
        private void FormSQLTableCreationQueryFormString(List<string> allFieldsName)
        {
            try
            {
                this.stbFormSQLTableCreationQueryFormString = new StringBuilder("");
                if (allFieldsName.Count > 0)
                {
                    allFieldsName.ForEach(propertyName => FormSQLTableCreationInsertQuery(propertyName));
                }

                // The trim only runs when something was appended, and each definition ends with ",
                // ", so a non-empty build always loses exactly its final separator.
                if (!string.IsNullOrWhiteSpace(this.stbFormSQLTableCreationQueryFormString.ToString()))
                {
                    if (this.stbFormSQLTableCreationQueryFormString.ToString().EndsWith(", "))
                    {
                        this.stbFormSQLTableCreationQueryFormString.Remove(this.stbFormSQLTableCreationQueryFormString.Length - 2, 2);
                    }
                }
            }
            catch (Exception ex)
            {
                // If an exception is thrown part-way, the builder keeps whatever was appended so
                // far, possibly with its trailing separator.
                this.loggerComponentReference.WriteToLog(_moduleName, "FormSQLTableCreationQuery", ex.Message, 0, "");
            }
        }

        /// <summary>
        /// The lists are checked from the smallest length upward, and the first match wins. Each
        /// check rebuilds its list. A name found in no list gets "max".
        /// </summary>
        private void FormSQLTableCreationInsertQuery(string propertyName)
        {
            string strPropertyName = string.Empty;
            string attributeMaxLength = string.Empty;

            strPropertyName = propertyName;
            // Contain compares against this field, so it has to be set before the chain of Exists
            // calls.
            contains = propertyName;

            if (GetAttributesHavingMaxLength(AttributeOfLengthEnum.AttributeOfLength7).Exists(Contain))
                attributeMaxLength = "7";
            else if (GetAttributesHavingMaxLength(AttributeOfLengthEnum.AttributeOfLength16).Exists(Contain))
                attributeMaxLength = "16";
            else if (GetAttributesHavingMaxLength(AttributeOfLengthEnum.AttributeOfLength40).Exists(Contain))
                attributeMaxLength = "40";
            else if (GetAttributesHavingMaxLength(AttributeOfLengthEnum.AttributeOfLength65).Exists(Contain))
                attributeMaxLength = "65";
            else if (GetAttributesHavingMaxLength(AttributeOfLengthEnum.AttributeOfLength128).Exists(Contain))
                attributeMaxLength = "128";
            else if (GetAttributesHavingMaxLength(AttributeOfLengthEnum.AttributeOfLength256).Exists(Contain))
                attributeMaxLength = "256";
            else if (GetAttributesHavingMaxLength(AttributeOfLengthEnum.AttributeOfLength1024).Exists(Contain))
                attributeMaxLength = "1024";
            else if (GetAttributesHavingMaxLength(AttributeOfLengthEnum.AttributeOfLength2048).Exists(Contain))
                attributeMaxLength = "2048";
            else
            {
                // This is the fallback for any unlisted or differently cased name. A null name
                // also lands here, because no list contains null.
                attributeMaxLength = "max";
            }

            // Doubling "]" keeps the bracket-quoted identifier closed, so "a]b" becomes "[a]]b]
            // nvarchar(max), ". A null name becomes "[]".
            this.stbFormSQLTableCreationQueryFormString.Append("[" + (propertyName ?? string.Empty).Replace("]", "]]") + "] nvarchar(" + attributeMaxLength + "), ");
        }

        /// <summary>
        /// Builds a fresh list on every call. The Unknown case, the 1123 case and any enum value
        /// without a case all return an empty list, which no name can match.
        /// </summary>
        private List<string> GetAttributesHavingMaxLength(AttributeOfLengthEnum attributeOfLength)
        {
            List<string> attributesList = new List<string>();
            try
            {
                switch (attributeOfLength)
                {
                    case AttributeOfLengthEnum.AttributeOfLengthUnknown:
                        break;
                    // length 7
                    case AttributeOfLengthEnum.AttributeOfLength7:
                        attributesList.AddRange(new List<string>()
                        {
                            "c",
                            "initials",
                            "countryCode",
                            "msNPAllowDialin",
                            "deliverAndRedirect",
                            "mdbusedefaults",
                            "msExchHideFromAddressLists"
                        });
                        break;
                    // length 16
                    case AttributeOfLengthEnum.AttributeOfLength16:
                        attributesList.AddRange(new List<string>()
                        {
                            "employeeID"
                        });
                        break;
                    // length 40
                    case AttributeOfLengthEnum.AttributeOfLength40:
                        attributesList.AddRange(new List<string>()
                        {
                            "postalCode",
                            "telexNumber"
                        });
                        break;
                    // length 65
                    case AttributeOfLengthEnum.AttributeOfLength65:
                        attributesList.AddRange(new List<string>()
                        {
                            "primaryGroupID",
                            "msExchMasterAccountSid",
                            "objectguid",
                            "objectsid",
                            "givenName",
                            "sn",
                            "telephoneNumber",
                            "homePhone",
                            "pager",
                            "mobile",
                            "facsimileTelephoneNumber",
                            "ipPhone",
                            "department",
                            "company",
                            "middleName",
                            "primaryTelexNumber",
                            "primaryInternationalISDNNumber",
                            "mailNickName"
                        });
                        break;
                    // length 128
                    case AttributeOfLengthEnum.AttributeOfLength128:
                        attributesList.AddRange(new List<string>()
                        {
                            "physicalDeliveryOfficeName",
                            "l",
                            "st",
                            "co",
                            "title",
                            "userAccountControl"
                        });
                        break;
                    // length 256
                    case AttributeOfLengthEnum.AttributeOfLength256:
                        attributesList.AddRange(new List<string>()
                        {
                            "name",
                            "displayNamePrintable",
                            "division",
                            "badPwdCount",
                            "logonCount",
                            "mail",
                            "badPasswordTime",
                            "lastLogoff",
                            "lastLogon",
                            "lastLogonTimestamp",
                            "lockoutTime",
                            "pwdLastSet",
                            "sAMAccountName",
                            "uSNCreated",
                            "uSNChanged",
                            "whenChanged",
                            "whenCreated",
                            "displayName"
                        });
                        break;
                    // length 1024
                    case AttributeOfLengthEnum.AttributeOfLength1024:
                        attributesList.AddRange(new List<string>()
                        {
                            "description",
                            "street",
                            "info",
                            "userPrincipalName",
                            "userWorkstations",
                            "streetAddress",
                            "location",
                            "extensionAttribute1",
                            "extensionAttribute2",
                            "extensionAttribute3",
                            "extensionAttribute4",
                            "extensionAttribute5",
                            "extensionAttribute6",
                            "extensionAttribute7",
                            "extensionAttribute8",
                            "extensionAttribute9",
                            "extensionAttribute10",
                            "autoReplyMessage",
                            "textEncodedORAddress",
                            "adminDescription"
                        });
                        break;
                    // length 1123
                    case AttributeOfLengthEnum.AttributeOfLength1123:
                        // Adds nothing. FormSQLTableCreationInsertQuery never requests this length
                        // either, so no column is ever sized 1123.
                        break;
                    // length 2048
                    case AttributeOfLengthEnum.AttributeOfLength2048:
                        attributesList.AddRange(new List<string>()
                        {
                            "wWWHomePage",
                            "url",
                            "dNSHostName",
                            "extensionAttribute11",
                            "extensionAttribute12",
                            "extensionAttribute13",
                            "extensionAttribute14",
                            "extensionAttribute15"
                        });
                        break;
                }
            }
            catch (Exception ex)
            {
                this.loggerComponentReference.WriteToLog(_moduleName, "GetAttributesHavingMaxLength", ex.Message, 0, "");
            }

            return attributesList;
        }
    }
}
