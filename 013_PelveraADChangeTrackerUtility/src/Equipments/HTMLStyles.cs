/*
 * Supplies HTML fragments as strings: Bold wraps its text in a B element, and the horizontal line
 * carries an inline black style.
 */
namespace Pelvera.ADChangeTracker.Utility.Equipments
{
    public class HTMLStyles
    {
        private const string ClassName = "Utility.Equipments.HTMLStyles";
        public static string Bold(string Text)
        {
            return string.Format("<B>{0}</B>", Text);
        }
        public static readonly string HorizontalHTMLLine = "<hr/><style type=\"text/css\">hr{color: black;} </style>";
    }
}
