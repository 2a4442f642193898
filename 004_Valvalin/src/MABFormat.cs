using System.Text.RegularExpressions;

namespace Valvalin
{
    /// <summary>
    /// Makes an address book ready for IndexdParser: the comments, line continuations and line
    /// breaks are removed, so every table, row and dictionary stands on one line.
    /// </summary>
    public class MABFormat
    {
        private string formattedContents;

        public MABFormat(string fileText)
        {
            Expressions expression = new Expressions();
            string text = Regex.Replace(fileText, expression.CommentExpression, "");
            text = Regex.Replace(text, expression.LineContinuationExpression, "");
            formattedContents = Regex.Replace(text, expression.NewLineTermExpression, "");
        }

        public string AddressBookFormattedContents
        {
            get { return formattedContents; }
        }
    }
}
