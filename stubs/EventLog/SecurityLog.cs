// Stand-in for a domain controller's Security event log: what the Samba DC records in its JSON audit log (the file
// that SECURITY_AD_AUDIT_LOG names; stubs/samba/start.sh turns on dsdb_json_audit, dsdb_group_json_audit and
// dsdb_password_json_audit), read over a session's LDAP connection to that DC. Each successful change becomes the
// Windows Security events that the product offers, with their data in the order Windows documents for the ID:
//   dsdbChange Add     5137; 4662 (Write Property, the class and the attributes given); user 4720, computer 4741,
//                      security group 4727 (global) / 4731 (domain local) / 4754 (universal) by groupType
//   dsdbChange Modify  4662; 5136 per value (added, or deleted; a replaced value is logged as added);
//                      user: userAccountControl 4722 (enabled) / 4725 (disabled), lockoutTime 4740 (set) / 4767 (0);
//                      computer: 4742
//   dsdbChange Delete  5141; user 4726, computer 4743, security group 4730 / 4734 / 4758
//   groupChange        its eventId 4728 / 4729 (global), 4732 / 4733 (domain local), 4756 / 4757 (universal)
//   passwordChange     its eventId 4724 (reset)
// Samba records no rename (modrdn), so 5139 never comes about. The object's class, GUID, SID and account name are
// read from the directory (a deleted object from its tombstone); the acting account is the userSid looked up there.
// RecordId is the audit line's number times 100 plus the event's place among that line's events.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Web.Script.Serialization;
using Novell.Directory.Ldap;

namespace System.Diagnostics.Eventing.Reader
{
    internal class SecurityLog : IDisposable
    {
        private static readonly Dictionary<int, Tuple<string, string, string>> Layouts = new Dictionary<int, Tuple<string, string, string>>();
        private const string Subject = "SubjectUserSid SubjectUserName SubjectDomainName SubjectLogonId";
        private const string Target = "TargetUserName TargetDomainName TargetSid " + Subject;
        private const string DS = "OpCorrelationID AppCorrelationID " + Subject + " DSName DSType";
        private const string Account = Target + " PrivilegeList SamAccountName DisplayName UserPrincipalName HomeDirectory HomePath ScriptPath ProfilePath UserWorkstations PasswordLastSet AccountExpires PrimaryGroupId AllowedToDelegateTo OldUacValue NewUacValue UserAccountControl UserParameters SidHistory LogonHours";

        private static void Layout(string task, string fields, params object[] idTitles)
        {
            for (int i = 0; i < idTitles.Length; i += 2)
                Layouts[(int)idTitles[i]] = Tuple.Create(task, (string)idTitles[i + 1], fields);
        }

        static SecurityLog()
        {
            Layout("Directory Service Access", Subject + " ObjectServer ObjectType ObjectName OperationType HandleId AccessList AccessMask Properties AdditionalInfo AdditionalInfo2",
                4662, "An operation was performed on an object.");
            Layout("Directory Service Changes", DS + " ObjectDN ObjectGUID ObjectClass AttributeLDAPDisplayName AttributeSyntaxOID AttributeValue OperationType", 5136, "A directory service object was modified.");
            Layout("Directory Service Changes", DS + " ObjectDN ObjectGUID ObjectClass", 5137, "A directory service object was created.");
            Layout("Directory Service Changes", DS + " OldObjectDN NewObjectDN ObjectGUID ObjectClass", 5139, "A directory service object was moved.");
            Layout("Directory Service Changes", DS + " ObjectDN ObjectGUID ObjectClass TreeDelete", 5141, "A directory service object was deleted.");
            Layout("Security Group Management", Target + " PrivilegeList SamAccountName SidHistory", 4727, "A security-enabled global group was created.",
                4731, "A security-enabled local group was created.", 4754, "A security-enabled universal group was created.");
            Layout("Security Group Management", Target + " PrivilegeList", 4730, "A security-enabled global group was deleted.",
                4734, "A security-enabled local group was deleted.", 4758, "A security-enabled universal group was deleted.");
            Layout("Security Group Management", "MemberName MemberSid " + Target + " PrivilegeList", 4728, "A member was added to a security-enabled global group.",
                4729, "A member was removed from a security-enabled global group.", 4732, "A member was added to a security-enabled local group.",
                4733, "A member was removed from a security-enabled local group.", 4756, "A member was added to a security-enabled universal group.",
                4757, "A member was removed from a security-enabled universal group.");
            Layout("User Account Management", Account, 4720, "A user account was created.");
            Layout("User Account Management", Target + " PrivilegeList", 4726, "A user account was deleted.");
            Layout("User Account Management", Target, 4724, "An attempt was made to reset an account's password.", 4722, "A user account was enabled.",
                4725, "A user account was disabled.", 4740, "A user account was locked out.", 4767, "A user account was unlocked.");
            Layout("Computer Account Management", Account + " DnsHostName ServicePrincipalNames", 4741, "A computer account was created.");
            Layout("Computer Account Management", "ComputerAccountChange " + Account + " DnsHostName ServicePrincipalNames", 4742, "A computer account was changed.");
            Layout("Computer Account Management", Target + " PrivilegeList", 4743, "A computer account was deleted.");
        }

        private readonly string host, bindName, password;
        private readonly object gate = new object();
        private readonly Dictionary<int, List<EventRecord>> lines = new Dictionary<int, List<EventRecord>>();
        private readonly Dictionary<string, string> accounts = new Dictionary<string, string>(), schema = new Dictionary<string, string>();
        private LdapConnection ldap;
        private string defaultNC, schemaNC, configNC, dnsDomain, netbios, machine;

        internal SecurityLog(string host, string bindName, string password)
        {
            this.host = host;
            this.bindName = bindName;
            this.password = password;
        }

        private static string File_ => Environment.GetEnvironmentVariable("SECURITY_AD_AUDIT_LOG");

        /// <summary>
        /// Connects to the DC: a wrong user or password is refused as Windows refuses it, a DC that can't be reached
        /// or a DC without audit log is an event log error.
        /// </summary>
        internal void Check()
        {
            lock (gate)
            {
                if (ldap != null) return;
                if (string.IsNullOrEmpty(File_) || !File.Exists(File_))
                    throw new EventLogNotFoundException("The specified channel could not be found. (no audit log: SECURITY_AD_AUDIT_LOG)");
                var connection = new LdapConnection();
                try
                {
                    connection.Connect(host, 389);
                    if (bindName != null)
                    {
                        if (password.Length == 0) throw new UnauthorizedAccessException("Attempted to perform an unauthorized operation.");
                        connection.Bind(3, bindName, password);
                    }
                }
                catch (LdapException ex) when (ex.ResultCode == LdapException.INVALID_CREDENTIALS)
                {
                    throw new UnauthorizedAccessException("Attempted to perform an unauthorized operation.", ex);
                }
                catch (LdapException ex)
                {
                    throw new EventLogException("The RPC server is unavailable. (" + host + ": " + ex.Message + ")", ex);
                }
                LdapEntry root = connection.Read("", new[] { "defaultNamingContext", "schemaNamingContext", "configurationNamingContext", "dnsHostName" });
                defaultNC = Value(root, "defaultNamingContext");
                schemaNC = Value(root, "schemaNamingContext");
                configNC = Value(root, "configurationNamingContext");
                machine = Value(root, "dnsHostName") ?? host;
                dnsDomain = string.Join(".", defaultNC.Split(',').Select(p => p.Substring(p.IndexOf('=') + 1)));
                ldap = connection;
                netbios = Search("CN=Partitions," + configNC, "(&(nETBIOSName=*)(nCName=" + defaultNC + "))", "nETBIOSName").Select(e => Value(e, "nETBIOSName")).FirstOrDefault() ?? dnsDomain.Split('.')[0].ToUpperInvariant();
            }
        }

        /// <summary>The RecordId past every event written so far.</summary>
        internal long End() { return ReadLines().Count() * 100L + 99; }

        /// <summary>The events after RecordId after, oldest first.</summary>
        internal List<EventRecord> Read(long after)
        {
            var found = new List<EventRecord>();
            int number = 0;
            foreach (string line in ReadLines())
            {
                number++;
                if (number * 100L + 99 <= after || !line.StartsWith("{")) continue;
                List<EventRecord> events;
                lock (gate)
                {
                    if (!lines.TryGetValue(number, out events))
                        lines[number] = events = Convert(line, number);
                }
                found.AddRange(events.Where(e => e.RecordId > after));
            }
            return found;
        }

        private static IEnumerable<string> ReadLines()
        {
            using (var stream = new FileStream(File_, FileMode.Open, FileAccess.Read, FileShare.ReadWrite | FileShare.Delete))
            using (var reader = new StreamReader(stream))
            {
                string all = reader.ReadToEnd();
                // only whole lines: samba may be writing the last one
                return all.Substring(0, all.LastIndexOf('\n') + 1).Split('\n').Reverse().Skip(1).Reverse().ToList();
            }
        }

        private List<EventRecord> Convert(string line, int number)
        {
            var events = new List<EventRecord>();
            Dictionary<string, object> entry;
            try { entry = new JavaScriptSerializer().DeserializeObject(line) as Dictionary<string, object>; }
            catch (ArgumentException) { return events; }
            if (entry == null || !entry.ContainsKey("type") || !entry.ContainsKey((string)entry["type"])) return events;
            var change = (Dictionary<string, object>)entry[(string)entry["type"]];
            if (!Equals(change.Get("statusCode"), 0)) return events;
            DateTime time = DateTime.Parse(((string)entry["timestamp"]).Insert(((string)entry["timestamp"]).Length - 2, ":"), CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal).ToLocalTime();
            Action<int, Dictionary<string, string>> emit = (id, values) =>
            {
                Tuple<string, string, string> layout = Layouts[id];
                string[] names = layout.Item3.Split(' ');
                events.Add(new EventRecord
                {
                    Id = id, RecordId = number * 100L + events.Count, TimeCreated = time, TaskDisplayName = layout.Item1, Title = layout.Item2, MachineName = machine, Names = names,
                    Properties = names.Select(n => new EventProperty(values.TryGetValue(n, out string v) && !string.IsNullOrEmpty(v) ? v : "-")).ToList()
                });
            };
            var data = new Dictionary<string, string>();
            string userSid = (string)change.Get("userSid") ?? "S-1-5-18";
            string who = AccountOf(userSid);
            data["SubjectUserSid"] = userSid;
            data["SubjectUserName"] = who.Substring(who.IndexOf('\\') + 1);
            data["SubjectDomainName"] = who.Substring(0, Math.Max(0, who.IndexOf('\\')));
            // Windows fills SubjectLogonId with the subject's logon session ID. Here it is a hash
            // of Samba's sessionId, so it matches no real logon, and every change without a
            // sessionId gets the hash of an empty string.
            data["SubjectLogonId"] = "0x" + (((string)change.Get("sessionId") ?? "").GetHashCode() & 0x7fffffff).ToString("x");
            data["PrivilegeList"] = "-";
            data["DSName"] = dnsDomain;
            data["DSType"] = "%%14676";
            data["OpCorrelationID"] = "{" + ((string)change.Get("transactionId") ?? Guid.Empty.ToString()) + "}";
            data["AppCorrelationID"] = "-";

            switch ((string)entry["type"])
            {
                case "dsdbChange":
                    string dn = (string)change["dn"], operation = (string)change["operation"];
                    var attributes = change.Get("attributes") as Dictionary<string, object> ?? new Dictionary<string, object>();
                    LdapEntry target = Lookup(dn);
                    string cls = Value(target, "objectClass") ?? Values(attributes, "objectClass").LastOrDefault() ?? "top";
                    Describe(target, data);
                    data["ObjectDN"] = dn;
                    data["ObjectClass"] = cls;
                    int groupType = int.Parse(Value(target, "groupType") ?? "0");
                    bool user = cls == "user" || cls == "inetOrgPerson", computer = cls == "computer", security = cls == "group" && groupType < 0;
                    int scope = (groupType & 2) != 0 ? 0 : (groupType & 4) != 0 ? 1 : 2;
                    if (operation == "Add")
                    {
                        emit(5137, data);
                        emit(4662, Access(data, cls, attributes.Keys));
                        data["NewUacValue"] = "0x" + int.Parse(Value(target, "userAccountControl") ?? "0").ToString("X");
                        data["OldUacValue"] = "0x0";
                        if (user) emit(4720, data);
                        if (computer) emit(4741, data);
                        if (security) emit(new[] { 4727, 4731, 4754 }[scope], data);
                    }
                    else if (operation == "Modify")
                    {
                        emit(4662, Access(data, cls, attributes.Keys));
                        foreach (var attribute in attributes)
                        {
                            if (attribute.Key == "unicodePwd" || attribute.Key == "dBCSPwd" || attribute.Key == "supplementalCredentials") continue;
                            foreach (Dictionary<string, object> action in (object[])((Dictionary<string, object>)attribute.Value)["actions"])
                            {
                                if (action.Get("values") == null) continue;
                                foreach (Dictionary<string, object> value in (object[])action["values"])
                                {
                                    var one = new Dictionary<string, string>(data);
                                    one["AttributeLDAPDisplayName"] = attribute.Key;
                                    one["AttributeSyntaxOID"] = SchemaOf(attribute.Key, "attributeSyntax");
                                    one["AttributeValue"] = (string)value.Get("value") ?? (string)value.Get("base64Value");
                                    one["OperationType"] = (string)action["action"] == "delete" ? "%%14675" : "%%14674";
                                    emit(5136, one);
                                }
                            }
                        }
                        if (user && attributes.ContainsKey("userAccountControl"))
                            emit((int.Parse(Values(attributes, "userAccountControl").LastOrDefault() ?? "0") & 2) != 0 ? 4725 : 4722, data);
                        if (user && attributes.ContainsKey("lockoutTime"))
                            emit((Values(attributes, "lockoutTime").LastOrDefault() ?? "0") == "0" ? 4767 : 4740, data);
                        if (computer) emit(4742, data);
                    }
                    else if (operation == "Delete")
                    {
                        // Every delete here carries the same TreeDelete value, whereas Windows
                        // records for each deletion whether it was a tree delete.
                        data["TreeDelete"] = "%%1843";
                        emit(5141, data);
                        if (user) emit(4726, data);
                        if (computer) emit(4743, data);
                        if (security) emit(new[] { 4730, 4734, 4758 }[scope], data);
                    }
                    break;
                case "groupChange":
                    int eventId = System.Convert.ToInt32(change.Get("eventId") ?? 0);
                    LdapEntry group = Lookup((string)change["group"]), member = Lookup((string)change["user"]);
                    if (!Layouts.ContainsKey(eventId) || Value(group, "objectClass") != "group") break;
                    Describe(group, data);
                    data["MemberName"] = (string)change["user"];
                    data["MemberSid"] = SidOf(member);
                    emit(eventId, data);
                    break;
                case "passwordChange":
                    if (System.Convert.ToInt32(change.Get("eventId") ?? 0) != 4724) break;
                    Describe(Lookup((string)change["dn"]), data);
                    emit(4724, data);
                    break;
            }
            return events;
        }

        /// <summary>The target's account fields and GUID.</summary>
        private void Describe(LdapEntry target, Dictionary<string, string> data)
        {
            data["TargetUserName"] = data["SamAccountName"] = Value(target, "sAMAccountName");
            data["TargetDomainName"] = netbios;
            data["TargetSid"] = SidOf(target);
            data["ObjectGUID"] = target == null ? null : "{" + new Guid((byte[])(Array)target.getAttribute("objectGUID").ByteValue) + "}";
            data["DisplayName"] = Value(target, "displayName");
            data["UserPrincipalName"] = Value(target, "userPrincipalName");
            data["PrimaryGroupId"] = Value(target, "primaryGroupID");
            data["DnsHostName"] = Value(target, "dNSHostName");
        }

        /// <summary>4662's access: Write Property on the object, its class and the properties written, by schemaIDGUID.</summary>
        private Dictionary<string, string> Access(Dictionary<string, string> data, string cls, IEnumerable<string> attributes)
        {
            var access = new Dictionary<string, string>(data);
            access["ObjectServer"] = "DS";
            access["ObjectType"] = "%{" + SchemaOf(cls, "schemaIDGUID") + "}";
            access["ObjectName"] = data["ObjectGUID"] == null ? null : "%" + data["ObjectGUID"];
            access["OperationType"] = "Object Access";
            access["HandleId"] = "0x0";
            // Every 4662 here has the same access list and mask whatever the change was, whereas
            // Windows logs the access actually used; only Properties varies, with the class and
            // the attributes given.
            access["AccessList"] = "%%7685\r\n\t\t\t\t";
            access["AccessMask"] = "0x20";
            access["Properties"] = "%%7685\r\n\t\t{" + SchemaOf(cls, "schemaIDGUID") + "}\r\n" + string.Concat(attributes.Where(a => a != "objectClass").Select(a => "\t\t\t{" + SchemaOf(a, "schemaIDGUID") + "}\r\n"));
            return access;
        }

        private string SchemaOf(string name, string attribute)
        {
            lock (gate)
            {
                string key = name + "/" + attribute;
                if (!schema.TryGetValue(key, out string value))
                {
                    LdapEntry entry = Search(schemaNC, "(lDAPDisplayName=" + Escape(name) + ")", attribute).FirstOrDefault();
                    value = entry == null ? null : attribute == "schemaIDGUID" ? new Guid((byte[])(Array)entry.getAttribute(attribute).ByteValue).ToString() : Value(entry, attribute);
                    schema[key] = value;
                }
                return value;
            }
        }

        /// <summary>DOMAIN\account of a SID, from the directory; the SID itself when the directory does not know it.</summary>
        private string AccountOf(string sid)
        {
            if (sid == "S-1-5-18") return "NT AUTHORITY\\SYSTEM";
            lock (gate)
            {
                if (!accounts.TryGetValue(sid, out string name))
                {
                    string sam = Search(defaultNC, "(objectSid=" + Escape(sid) + ")", "sAMAccountName").Select(e => Value(e, "sAMAccountName")).FirstOrDefault();
                    accounts[sid] = name = sam == null ? "\\" + sid : netbios + "\\" + sam;
                }
                return name;
            }
        }

        private static string SidOf(LdapEntry entry)
        {
            if (entry?.getAttribute("objectSid") == null) return null;
            return new System.Security.Principal.SecurityIdentifier((byte[])(Array)entry.getAttribute("objectSid").ByteValue, 0).Value;
        }

        private static readonly string[] ObjectAttributes = { "objectClass", "objectGUID", "objectSid", "sAMAccountName", "groupType", "userAccountControl", "displayName", "userPrincipalName", "primaryGroupID", "dNSHostName" };

        /// <summary>The object at dn, or its tombstone when it has been deleted.</summary>
        private LdapEntry Lookup(string dn)
        {
            lock (gate)
            {
                if (ldap == null) return null;
                try { return ldap.Read(dn, ObjectAttributes); }
                catch (LdapException) { }
                int comma = dn.IndexOf(',');
                string rdn = dn.Substring(dn.IndexOf('=') + 1, comma - dn.IndexOf('=') - 1);
                var constraints = (LdapSearchConstraints)ldap.SearchConstraints.Clone();
                constraints.setControls(new LdapControl("1.2.840.113556.1.4.417", true, null));
                // a tombstone is named "rdn\nDEL:guid" and keeps its last parent
                return Search("CN=Deleted Objects," + defaultNC, "(&(isDeleted=TRUE)(lastKnownParent=" + Escape(dn.Substring(comma + 1)) + "))", constraints, ObjectAttributes.Concat(new[] { "name" }).ToArray())
                    .LastOrDefault(e => (Value(e, "name") ?? "").StartsWith(rdn + "\n"));
            }
        }

        private List<LdapEntry> Search(string baseDN, string filter, params string[] attributes) { return Search(baseDN, filter, null, attributes); }

        private List<LdapEntry> Search(string baseDN, string filter, LdapSearchConstraints constraints, string[] attributes)
        {
            var found = new List<LdapEntry>();
            if (ldap == null) return found;
            try
            {
                LdapSearchResults results = ldap.Search(baseDN, 2, filter, attributes, false, constraints ?? ldap.SearchConstraints);
                while (results.hasMore())
                {
                    try { found.Add(results.next()); } catch (LdapReferralException) { }
                }
            }
            catch (LdapException) { }
            return found;
        }

        private static string Value(LdapEntry entry, string attribute)
        {
            LdapAttribute values = entry?.getAttribute(attribute);
            return values == null ? null : values.StringValueArray.Last();
        }

        private static IEnumerable<string> Values(Dictionary<string, object> attributes, string name)
        {
            if (!attributes.TryGetValue(name, out object attribute)) return Enumerable.Empty<string>();
            return ((object[])((Dictionary<string, object>)attribute)["actions"]).Cast<Dictionary<string, object>>().Where(a => (string)a["action"] != "delete" && a.Get("values") != null)
                .SelectMany(a => ((object[])a["values"]).Cast<Dictionary<string, object>>().Select(v => (string)v.Get("value")));
        }

        private static string Escape(string value)
        {
            var text = new StringBuilder();
            foreach (char c in value)
                text.Append(c == '*' || c == '(' || c == ')' || c == '\\' || c == '\0' ? "\\" + ((int)c).ToString("x2") : c.ToString());
            return text.ToString();
        }

        public void Dispose()
        {
            lock (gate)
            {
                if (ldap != null && ldap.Connected) ldap.Disconnect();
            }
        }
    }

    internal static class JsonExtensions
    {
        internal static object Get(this Dictionary<string, object> entry, string key) { return entry.TryGetValue(key, out object value) ? value : null; }
    }
}
