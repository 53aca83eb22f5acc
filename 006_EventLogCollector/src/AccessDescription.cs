/*
 * Maps raw event field values to readable text by exact string comparison. GetObjectAccessName
 * turns a coded access value into a right name, and DetermineChangeType classifies that name. The
 * remaining methods map hex access masks and event ID strings to fixed descriptions or change
 * labels. None of the methods keeps state, and each match is exact.
 */
namespace EventLogCollector
{
    using System.Linq;

    public class AccessDescription
    {
        /// <summary>
        /// Input must match one of the hex strings exactly, so "0x01" or "0X1" falls through. Any
        /// value not listed, including a combined mask other than 0x6, or null, returns an empty
        /// string.
        /// </summary>
        internal string GetObjectAccessDescription(string AccessVal)
        {
            string accessValueDesc = string.Empty;

            switch (AccessVal)
            {
                case "0x1":
                    accessValueDesc = "Grants the right to read data from the file. For a directory, this value grants the right to list the contents of the directory.";
                    break;
                case "0x2":
                    accessValueDesc = "Grants the right to write data to the file. For a directory, this value grants the right to create a file in the directory";
                    break;
                case "0x4":
                    accessValueDesc = "Grants the right to append data to the file. For a directory, this value grants the right to create a subdirectory.";
                    break;
                case "0x6":
                    accessValueDesc = "Grants the right to append data to the file. For a directory, this value grants the right to create a subdirectory.";
                    break;
                case "0x8":
                    accessValueDesc = "Grants the right to read extended attributes.";
                    break;
                case "0x10":
                    accessValueDesc = "Grants the right to write extended attributes.";
                    break;
                case "0x80":
                    accessValueDesc = "Grants the right to read file attributes.";
                    break;
                case "0x100":
                    accessValueDesc = "Grants the right to change file attributes.";
                    break;
                case "0x10000":
                    accessValueDesc = "Grants the right to delete the object.";
                    break;
                case "0x40000":
                    accessValueDesc = "Grants the right to modify the DACL in the object security descriptor for the object.";
                    break;
                case "0x80000":
                    accessValueDesc = "Grants the right to change the owner in the security descriptor for the object.";
                    break;
            }

            return accessValueDesc;
        }

        /// <summary>
        /// Translates a coded access value into a right name. For example, "%%4416" gives
        /// "ReadData". Unlisted codes and null return an empty string.
        /// </summary>
        internal string GetObjectAccessName(string accessVal)
        {
            string accessValueName = string.Empty;

            switch (accessVal)
            {
                case "%%4417":
                    accessValueName = "WriteData";
                    break;
                case "%%1537":
                    accessValueName = "DELETE";
                    break;
                case "%%4424":
                    accessValueName = "WriteAttributes";
                    break;
                case "%%1539":
                    accessValueName = "WRITE_DAC";
                    break;
                case "%%4418":
                    accessValueName = "AppendData";
                    break;
                case "%%1540":
                    accessValueName = "WRITE_OWNER";
                    break;
                case "%%4416":
                    accessValueName = "ReadData";
                    break;
                case "%%4423":
                    accessValueName = "ReadAttributes";
                    break;
            }

            return accessValueName;
        }

        /// <summary>
        /// Only the two read rights count as "Accessed" and only DELETE counts as "Deleted".
        /// Everything else falls to default, including an empty string or null. For example, an
        /// unknown code that GetObjectAccessName turned into "" ends up here as "Modified".
        /// </summary>
        internal string DetermineChangeType(string accessValueName)
        {
            string changeType = string.Empty;

            switch (accessValueName)
            {
                case "ReadData":
                case "ReadAttributes":
                    changeType = "Accessed";
                    break;
                case "DELETE":
                    changeType = "Deleted";
                    break;
                default:
                    changeType = "Modified";
                    break;
            }

            return changeType;
        }

        /// <summary>
        /// This handles three share events: 5140, 5142 and 5144. Any other event ID, including
        /// 5143, returns an empty string.
        /// </summary>
        internal string DetermineChangeTypeNetworkShare(string eventId)
        {
            string changeType = string.Empty;
            switch (eventId)
            {
                case "5140":
                    changeType = "Share Accessed";
                    break;
                case "5142":
                    changeType = "Share Added";
                    break;
                case "5144":
                    changeType = "Share Deleted";
                    break;
            }

            return changeType;
        }

        /// <summary>
        /// Despite the parameter name, the cases are event ID strings. For example, "4670" gives
        /// the permissions-changed text, and any unlisted ID returns an empty string.
        /// </summary>
        internal string GetEventIdDescription(string accessValueName)
        {
            string eventDesc = string.Empty;

            switch (accessValueName)
            {
                case "4663":
                    eventDesc = "An attempt was made to access an object.";
                    break;
                case "4670":
                    eventDesc = "Permissions on an object were changed.";
                    break;
                case "5140":
                    eventDesc = "A network share object was accessed.";
                    break;
                case "5142":
                    eventDesc = "A network share object was added.";
                    break;
                case "5143":
                    eventDesc = "A network share object was modified.";
                    break;
                case "5144":
                    eventDesc = "A network share object was deleted.";
                    break;
            }

            return eventDesc;
        }
    }
}
