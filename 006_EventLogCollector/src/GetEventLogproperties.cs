/*
 * Builds a UNC-style path from an event ID, a machine name and a path string. For 4663 and 4670 it
 * puts "\\machine\" in front of the whole path. For 5140, 5142, 5143 and 5144 it first drops the
 * path's first three characters. Any other code returns an empty string.
 */
using System.Collections.Generic;

namespace EventLogCollector
{
    public class GetEventLogproperties
    {
        internal string GetFilePath(string eventcode, string mechinename, string filepath)
        {
            string str = string.Empty;
            switch (eventcode)
            {
                case "4663":
                    // Example: machine "SRV1" and path "D\logs" give "\\SRV1\D\logs". A null path
                    // is formatted as empty text and does not throw here.
                    str = string.Format("{0}{1}{2}{3}", "\\\\", mechinename, "\\", filepath);
                    break;
                case "4670":
                    str = string.Format("{0}{1}{2}{3}", "\\\\", mechinename, "\\", filepath);
                    break;
                case "5140":
                    // Remove(0, 3) throws ArgumentOutOfRangeException when the path is shorter
                    // than three characters, and NullReferenceException when it is null. The
                    // caller gets the exception, because nothing here catches it.
                    str = string.Format("{0}{1}{2}", "\\\\", mechinename, filepath.Remove(0, 3));
                    break;
                case "5142":
                    str = string.Format("{0}{1}{2}", "\\\\", mechinename, filepath.Remove(0, 3));
                    break;
                case "5144":
                    str = string.Format("{0}{1}{2}", "\\\\", mechinename, filepath.Remove(0, 3));
                    break;
                case "5143":
                    str = string.Format("{0}{1}{2}", "\\\\", mechinename, filepath.Remove(0, 3));
                    break;
            }
            return str;
        }
    }
}
