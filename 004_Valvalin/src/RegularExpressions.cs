/// <summary>
/// Expression class that holds all of the Regular Expression strings used in the Expression parcer
/// Contains virtual methods that can be overridden by children using the expression parser class.
/// </summary>

namespace Valvalin
{
    /// <summary>
    /// Class encapsulates all regular expressions that the Mork 2.0 parser uses. Child classes of
    /// the indexed parser can inherit this class and provide their own variants of the expressions
    /// </summary>
    public class Expressions
    {
        #region member_variables
        /// <summary>
        /// These patterns are used with the default Regex options, so "." does not match a newline
        /// and "^" anchors only at the start of the substring being matched.
        /// </summary>
        private string commentExpression = @"(\/\/\s<.*?>\s.*?>)";
        private string newLineTermExpression = @"(\n\s*)|(\r\s*)|(\r\n\s*)";
        private string lineContinuationExpression = @"(\\(?:\r|\n))";
        /// <summary>
        /// The cell pattern is lazy, so a value that contains ")" ends the cell early; the value
        /// patterns then take only the text before it.
        /// </summary>
        private string cellExpression = @"(\(.+?\))";
        private string spaceExpression = @"\s+";
        private string columnDictionaryExpression = @"^<\s*<\(a=c\)>\s*(?:\/\/)?\s*(\(.+?\))\s*>";
        private string atomDictionaryExpression = @"^<\s*(\(.+?\))\s*>";
        /// <summary>
        /// Groups are: 1 table ID in digits, 2 kind key, 3 scope key, 4 row-scope section, 5 table
        /// body. Both keys are exactly two characters.
        /// </summary>
        private string tableExpression = @"^\{-?(\d+):\^(..)\s*\{\(k\^(..):c\)\(s=9u?\)\s*(.*?)\}\s*(.+?)\}";
        /// <summary>
        /// Group 1 is an optional leading "-", group 2 the row ID and scope up to the first cell,
        /// group 3 the cells. The parsers read the deletion marker from group 2, not group 1.
        /// </summary>
        private string rowExpression = @"(-?)\s*\[(.+?)((\(.+?\)\s*)*)\]";
        /// <summary>
        /// A transaction starts with "@$${", an ID and "{@"; the end pattern matches the same form
        /// with "}".
        /// </summary>
        private string transBeginExpression = @"^@\$\$\{.+?\{\@";
        private string transEndExpression = @"^@\$\$\}.+?\}\@";
        private string cellEscapeExpression = @"((?:\\[\$\0abtnvfr])|(?:\$..))";
        /// <summary>
        /// Group 1 is the column key and group 2 the text up to the end of the cell, including its
        /// closing ")".
        /// </summary>
        private string cellTextExpression = @"\^(.+?)=(.*)";
        /// <summary>
        /// Group 1 is the column key and group 2 the atom ID, also with the trailing ")" that
        /// callers strip.
        /// </summary>
        private string cellOIDExpression = @"\^(.+?)\^(.+)";
        private string mailStartExpression = @"From - .*(?=From - )|(.*)";

        #endregion //member_variables
        #region ctor
        /// <summary>
        /// Constructor does nothing, used by child classes
        /// </summary>
        public Expressions()
        {
        }
        #endregion //ctor
        #region member_functions/properties
        public string MailStartExpression
        {
            get
            {
                return mailStartExpression;
            }
        }

        public string CellTextExpression
        {
            get
            {
                return cellTextExpression;
            }
        }

        public string CellOIDExpression
        {
            get
            {
                return cellOIDExpression;
            }
        }
        /// <summary>
        /// Access the cell escape expression
        /// </summary>
        public string CellEscapeExpression
        {
            get
            {
                return cellEscapeExpression;
            }
        }

        /// <summary>
        /// Access the comment expression found in address books
        /// </summary>
        public string CommentExpression
        {
            get
            {
                return commentExpression;
            }
        }
        /// <summary>
        /// Access the new line terminator expression
        /// </summary>
        public string NewLineTermExpression
        {
            get
            {
                return newLineTermExpression;
            }
        }
        /// <summary>
        /// Access the escape expression, used for filling line combinations
        /// </summary>
        public string LineContinuationExpression
        {
            get
            {
                return lineContinuationExpression;
            }
        }
        /// <summary>
        /// Access the expression that represents a cell token
        /// </summary>
        public string CellExpression
        {
            get
            {
                return cellExpression;
            }
        }
        /// <summary>
        /// Access the expression that represents a global space
        /// </summary>
        public string SpaceExpression
        {
            get
            {
                return spaceExpression;
            }
        }
        /// <summary>
        /// Access the column dictionary expression
        /// </summary>
        public string ColumnDictionaryExpression
        {
            get
            {
                return columnDictionaryExpression;
            }
        }
        /// <summary>
        /// Access the atom dictionary expression
        /// </summary>
        public string AtomDictionaryExpression
        {
            get
            {
                return atomDictionaryExpression;
            }
        }
        /// <summary>
        /// Access the main table expression
        /// </summary>
        public virtual string TableExpression
        {
            get
            {
                return tableExpression;
            }
        }
        /// <summary>
        /// Access the row expression for tables
        /// </summary>
        public virtual string RowExpression
        {
            get
            {
                return rowExpression;
            }
        }
        /// <summary>
        /// Access the beginning transaction bracket for X-Man and Outlook Express
        /// </summary>
        public virtual string TransBeginExpression
        {
            get
            {
                return transBeginExpression;
            }
        }
        /// <summary>
        /// Access the ending transaction bracket for X-Man and Outlook Express
        /// </summary>
        public virtual string TransEndExpression
        {
            get
            {
                return transEndExpression;
            }
        }
        #endregion //member_functions/properties
    }

    /// <summary>
    /// The MSF variants accept table and transaction IDs made of upper-case letters and digits,
    /// where the base patterns take digits or any characters.
    /// </summary>
    public class MSFExpression : Expressions
    {
        public override string RowExpression
        {
            get
            {
                return @"(-?)\s*\[(.+?)((\(.+?\)\s*)*)\]";
            }
        }
        public override string TableExpression
        {
            get
            {
                return @"^\{-?([A-Z0-9]+):\^(..)\s*\{\(k\^(..):c\)\(s=9u?\)\s*(.*?)\}\s*(.+?)\}";
            }
        }

        public override string TransBeginExpression
        {
            get
            {
                // The ID between the braces may be empty here, which the base pattern's ".+?" does
                // not allow.
                return @"^@\$\$\{[A-Z0-9]*\{\@";
            }
        }

        public override string TransEndExpression
        {
            get
            {
                return @"^@\$\$\}[A-Z0-9]*\}\@";
            }
        }

    }
}
