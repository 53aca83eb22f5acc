/*
 * Value-type record of five fields from a logoff event: logon type, target SID, target user name,
 * target domain, and event record ID. Its properties use the same names as the matching ones in
 * LogOnModel and are plain get/set with no checks.
 */
namespace EventLogCollector
{
    /// <summary>
    /// As a struct it is copied on every assignment, so changes made to a copy do not reach the
    /// original.
    /// </summary>
    public struct LogoffModel
    {
        private string _LogonType;
        private string _TargetUserSid;
        private string _TargetUserName;
        private string _TargetDomainName;
        /// <summary>
        /// Defaults to 0, and every string field defaults to null, until it is set.
        /// </summary>
        private int _EventRecordID;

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
    }
}
