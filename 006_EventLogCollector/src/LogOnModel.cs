/*
 * Value-type record of fields taken from a logon event: logon type, target and subject account
 * identity, event record ID, workstation, process ID, the account that made the change, and IP
 * address. Every property is a plain get/set over its private field, with no validation or
 * conversion.
 */
namespace EventLogCollector
{
    /// <summary>
    /// Because this is a struct, assigning or returning it copies all eleven fields. Setting a
    /// property on a copy, for example one read out of a List&lt;LogOnModel&gt;, leaves the stored
    /// value unchanged, and the compiler rejects setting a property directly through a List
    /// indexer.
    /// </summary>
    public struct LogOnModel
    {
        /// <summary>
        /// Logon type is kept as text, not as a number, so a caller must compare it as a string.
        /// </summary>
        private string _LogonType;
        private string _TargetUserSid;
        private string _TargetUserName;
        private string _TargetDomainName;

        private string _SubjectUserSid;
        private string _SubjectUserName;
        private string _SubjectDomainName;

        /// <summary>
        /// This is the only non-string field. A default instance holds 0 here and null in every
        /// string field.
        /// </summary>
        private int _EventRecordID;
        private string _WorkstationName;
        private string _ProcessID;
        private string _ChangeMadeBy;
        /// <summary>
        /// The address is stored as given, and nothing here parses or checks its format.
        /// </summary>
        private string _IpAddress;


        public string LogonType
        {
            get
            {
                return this._LogonType;
            }
            set
            {
                this._LogonType = value;
            }
        }


        public string TargetUserSid
        {
            get
            {
                return this._TargetUserSid;
            }
            set
            {
                this._TargetUserSid = value;
            }
        }


        public string TargetUserName
        {
            get
            {
                return this._TargetUserName;
            }
            set
            {
                this._TargetUserName = value;
            }
        }


        public string TargetDomainName
        {
            get
            {
                return this._TargetDomainName;
            }
            set
            {
                this._TargetDomainName = value;
            }
        }


        public string SubjectUserSid
        {
            get
            {
                return this._SubjectUserSid;
            }
            set
            {
                this._SubjectUserSid = value;
            }
        }


        public string SubjectUserName
        {
            get
            {
                return this._SubjectUserName;
            }
            set
            {
                this._SubjectUserName = value;
            }
        }


        public string SubjectDomainName
        {
            get
            {
                return this._SubjectDomainName;
            }
            set
            {
                this._SubjectDomainName = value;
            }
        }


        /// <summary>
        /// Typed int, which matches the int "Event Record ID" column in the tables built by
        /// GetDataTable, so it can be stored there without conversion.
        /// </summary>
        public int EventRecordID
        {
            get
            {
                return this._EventRecordID;
            }
            set
            {
                this._EventRecordID = value;
            }
        }


        public string WorkstationName
        {
            get
            {
                return this._WorkstationName;
            }
            set
            {
                this._WorkstationName = value;
            }
        }


        public string ProcessID
        {
            get
            {
                return this._ProcessID;
            }
            set
            {
                this._ProcessID = value;
            }
        }


        /// <summary>
        /// Set on its own: nothing here derives it from the subject or target name and domain
        /// fields.
        /// </summary>
        public string ChangeMadeBy
        {
            get
            {
                return this._ChangeMadeBy;
            }
            set
            {
                this._ChangeMadeBy = value;
            }
        }


        public string IpAddress
        {
            get
            {
                return this._IpAddress;
            }
            set
            {
                this._IpAddress = value;
            }
        }
    }
}
