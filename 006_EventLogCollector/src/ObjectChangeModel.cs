/*
 * Value-type record of a directory object change: the subject account's SID, name and domain, the
 * event record ID, the account that made the change, DSType, and the object's DN, name and class.
 * Each property is a plain get/set over its own private field, with no validation and no link
 * between fields.
 */
namespace EventLogCollector
{
    /// <summary>
    /// Being a struct, it is copied whole on assignment. A property set on a copy taken from a
    /// collection must be written back for the change to last.
    /// </summary>
    public struct ObjectChangeModel
    {
        private string _SubjectUserSid;
        private string _SubjectUserName;
        private string _SubjectDomainName;

        /// <summary>
        /// The only integer field, defaulting to 0. It matches the int "Event Record ID" column in
        /// the GetDataTable tables.
        /// </summary>
        private int _EventRecordID;
        /// <summary>
        /// Kept apart from the subject name and domain fields, and never built from them here.
        /// </summary>
        private string _ChangeMadeBy;
        private string _DSType;


        /// <summary>
        /// ObjectDN, ObjectName and ObjectClass are independent strings, and setting one does not
        /// fill in or check the others.
        /// </summary>
        private string _ObjectDN;
        private string _ObjectName;
        private string _ObjectClass;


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


        public string DSType
        {
            get
            {
                return this._DSType;
            }
            set
            {
                this._DSType = value;
            }
        }


        public string ObjectDN
        {
            get
            {
                return this._ObjectDN;
            }
            set
            {
                this._ObjectDN = value;
            }
        }


        public string ObjectName
        {
            get
            {
                return this._ObjectName;
            }
            set
            {
                this._ObjectName = value;
            }
        }


        public string ObjectClass
        {
            get
            {
                return this._ObjectClass;
            }
            set
            {
                this._ObjectClass = value;
            }
        }
    }
}
