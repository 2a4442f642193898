/// <summary>
/// Parser class that parses Mork formatted files containg structured data.
/// The parser is designed to store data as a representation of a database consisting of rows and columns.
/// Members of the class are utilized to create database objects that can store data through several methods.
/// Methods function to populate the database objects with data
/// </summary>
using System;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;

namespace Valvalin
{
    /// <summary>
    /// Class to represent all tables and dictionaries for a raldaVia object
    /// </summary>
    public class IndexdParser
    {
        #region member_variables
        /// <summary>
        /// Database object that holds tables and dictionaries containing data from the .dat files
        /// </summary>
        protected Database db;

        /// <summary>
        /// Dictionaries that contain entries for row titles
        /// </summary>
        protected Dictionary cDict;

        /// <summary>
        /// Dictionaries that contain entries for cell contents
        /// </summary>
        protected Dictionary aDict;

        /// <summary>
        /// The current table being processed in the parser
        /// </summary>
        protected Table currentTable;

        /// <summary>
        /// Table definition used to create and process the current table
        /// </summary>
        protected Table entry;

        /// <summary>
        /// Access rest of the regular expression patterns to be checking against
        /// </summary>
        private Expressions expression = new Expressions();

        /// <summary>
        /// Input that has been formatted to remove line continuation characters and return a
        /// continous string without breaks.
        /// </summary>
        protected StringBuilder formattedContent = new StringBuilder();

        /// <summary>
        /// ID of the table currently being processed
        /// </summary>
        protected String tableID = "";

        /// <summary>
        /// Current root of the row index from the value that the last Match statement found
        /// </summary>
        protected int index = 0;

        /// <summary>
        /// Transaction boolean flag that indicates if there is a transaction in progress
        /// </summary>
        protected bool transaction = false;

        #endregion //member_variables

        #region ctor
        /// <summary>
        /// Constructor creates a parser with an empty database
        /// </summary>
        public IndexdParser()
        {
            // The database and both dictionaries exist before any parse, so a parser never holds
            // null cDict or aDict references.
            CreateDataBase();
        }
        #endregion //ctor

        #region member_functions/properties
        /// <summary>
        /// Recieve an indexed list of tables for raldaVia
        /// </summary>
        public Database ThunderBirdDB
        {
            get
            {
                // The same Database instance is returned on every call, so callers see rows added
                // by later parses of further content.
                return db;
            }
        }
        /// <summary>
        /// Property to indicate if a transaction is in progress
        /// </summary>
        protected Boolean Transaction
        {
            get
            {
                return transaction;
            }
            set
            {
                transaction = value;
            }
        }
        /// <summary>
        /// Are we currently in a transaction?
        /// </summary>
        /// <returns>bool indicating if the transaction property is set to on</returns>
        protected bool IsTransaction()
        {
            // The flag is set by a transaction-begin token and cleared by a transaction-end token;
            // while set, each row parsed first deletes any existing row with the same ID.
            return Transaction;
        }
        /// <summary>
        /// Receive the current root of the index
        /// </summary>
        protected int Index
        {
            get
            {
                return index;
            }
        }
        /// <summary>
        /// Set the current root extension of the index
        /// </summary>
        /// <param name="num"></param>
        protected void SetIndex(int num)
        {
            // The argument is added to the current position, not assigned, so callers pass the
            // length they just consumed; for example, index 40 and a match of length 12 leave
            // index at 52.
            index += num;
        }
        /// <summary>
        /// Sets up the container to hold all of the data from Thunderbird files
        /// </summary>
        protected void CreateDataBase()
        {
            //Create the database object
            db = new Database();

            //Create atom and column dictionaries
            aDict = new Dictionary("aDict");
            // The names "aDict" and "cDict" are the keys AddCells later uses with
            // db.GetDictionary, so they must stay the same in both places.
            cDict = new Dictionary("cDict");

            //Add dictionaries to database
            db.AddDictionary(aDict);
            db.AddDictionary(cDict);
        }

        /// <summary>
        /// Primary X-Man parser 
        /// </summary>
        /// <param name="content">String containing X-Man Mork formatted data</param>
        public virtual void ParseMorkFormatContents(string content)
        {
            // formattedContent holds this call's content alone, scanned from position zero.
            StringBuilder containerBuilder = new StringBuilder();
            formattedContent.Length = 0;
            formattedContent.Append(content);
            index = 0;
            // The loop runs while index equals the length, so the last pass matches against an
            // empty substring, and every branch must either consume a match or advance by one to
            // end the loop.
            while (index <= formattedContent.Length)
            {
                //Check against column dictionary entry
                Regex columnDictionaryMatch = new Regex(expression.ColumnDictionaryExpression);
                // Each pattern is tried in a fixed order at the current position; the column
                // dictionary is tested before the atom dictionary because a column dictionary also
                // begins with "<" and would otherwise be taken as atoms.
                Match columnMatch = columnDictionaryMatch.Match(formattedContent.ToString().Substring(index));
                if (columnMatch.Success)
                {
                    Regex cellMatch = new Regex(expression.CellExpression);
                    MatchCollection cellMatchList = cellMatch.Matches(columnMatch.Groups[1].Value);
                    cDict.AddDictionaryCells(cellMatchList);
                    // The position advances by the whole match, which is measured from the current
                    // index because the patterns are anchored with ^.
                    SetIndex(columnMatch.Length);
                    columnMatch = null;
                    continue; //Continue the while loop
                }

                columnDictionaryMatch = new Regex(expression.AtomDictionaryExpression);
                Match atomMatch = columnDictionaryMatch.Match(formattedContent.ToString().Substring(index));

                if (atomMatch.Success)
                {
                    // Here the index is moved before the cells are read; the order does not matter
                    // because the match text is already captured.
                    SetIndex(atomMatch.Length);
                    Regex cellMatch = new Regex(expression.CellExpression);
                    MatchCollection cellMatchList = cellMatch.Matches(atomMatch.Groups[1].Value);
                    aDict.AddDictionaryCells(cellMatchList);
                    columnDictionaryMatch = null;
                    continue; //Continue the while loop
                }

                //checking against a table format
                columnDictionaryMatch = new Regex(expression.TableExpression);
                Match tableMatch = columnDictionaryMatch.Match(formattedContent.ToString().Substring(index));

                if (tableMatch.Success)
                {
                    // The table lookup runs only when the ID differs from the last table seen, so
                    // consecutive sections for one table reuse currentTable without searching.
                    if (tableID != tableMatch.Groups[1].Value.Trim())
                    {
                        //Make sure the table has not already been created
                        if (!db.FindCurrentTable(tableMatch.Groups[1].Value.Trim()))
                        {
                            //New table has been found
                            entry = new Table();
                            entry.ID = tableMatch.Groups[1].Value.Trim();
                            // Kind and scope are looked up in the column dictionary, so a table
                            // section that comes before its column dictionary gets whatever
                            // GetDictionaryItem returns for an unknown key.
                            entry.Kind = cDict.GetDictionaryItem(tableMatch.Groups[2].Value.Trim());
                            entry.Scope = cDict.GetDictionaryItem(tableMatch.Groups[3].Value.Trim());
                            db.AddTable(entry);
                            currentTable = entry;
                            tableID = currentTable.ID;
                        }
                        else
                        {
                            // A table ID seen before resolves to the existing table, so rows from
                            // later sections are added to it instead of a duplicate table being
                            // created.
                            currentTable = db.GetCurrentTable(tableMatch.Groups[1].Value.Trim());
                            tableID = currentTable.ID;
                        }
                    }

                    //Checking against row table format
                    Regex rowMatch = new Regex(expression.RowExpression);
                    // Rows are matched inside the whole table text, group 0, not only the row
                    // section, so any bracketed row anywhere in the table block is taken.
                    MatchCollection rowMatchList = rowMatch.Matches(tableMatch.Groups[0].Value.Trim());
                    foreach (Match row in rowMatchList)
                    {
                        // Inside a transaction an incoming row replaces the earlier one: the old
                        // row with the same ID is removed, then the new row is added below.
                        if (Transaction)
                        {
                            if (row.Groups[2].Value.Contains("-"))
                            {
                                // A "-" in the row ID marks a deleted row; every "-" is stripped
                                // before the row is searched, so "-1A" and "1A" name the same row.
                                string find = row.Groups[2].Value.Replace("-", "");
                                currentTable.SetSearchID(find.Trim());
                                currentTable.DeleteRow(find.Trim());
                            }
                            else
                            {
                                currentTable.SetSearchID(row.Groups[2].Value.Trim());
                                currentTable.DeleteRow(row.Groups[2].Value.Trim());
                            }
                        }
                        Row entry = new Row();

                        // The minus sign is stripped again here, so a row marked for deletion is
                        // still added back as a new row under the bare ID.
                        if (row.Groups[2].Value.Contains("-"))
                        {
                            string find = row.Groups[2].Value.Replace("-", "");
                            entry.ID = find.Trim();
                        }
                        else
                            entry.ID = row.Groups[2].Value.Trim();

                        if (row.Groups[2].Value.Trim().Contains(":^"))
                        {
                            // The scope token is the two characters after "^"; for an ID such as
                            // "1A:^80" the check value is "80". An ID with "^" as one of its last
                            // two characters makes Substring throw.
                            int start = row.Groups[2].Value.Trim().IndexOf('^');
                            string check = row.Groups[2].Value.Trim().Substring(start + 1, 2);
                            entry.Scope = cDict.GetDictionaryItem(check);
                        }
                        else
                            entry.Scope = "None";

                        AddTableRow(entry);
                        AddCells(entry, row.Groups[0].Value.Trim());
                    }
                    // The table match has already been fully processed, so the whole table block
                    // is skipped in one step.
                    SetIndex(tableMatch.Length);
                    tableMatch = null;
                    continue; //Continue the while loop
                }

                //checking for transaction variables
                columnDictionaryMatch = new Regex(expression.TransBeginExpression);
                Match transStart = columnDictionaryMatch.Match(formattedContent.ToString().Substring(index));

                if (transStart.Success)
                {
                    // The transaction stays open across later tables and loose rows until an end
                    // token is matched; content with no end token leaves it set.
                    Transaction = true;
                    SetIndex(transStart.Length);
                    columnDictionaryMatch = null;
                    continue; //Continue the while loop
                }

                columnDictionaryMatch = new Regex(expression.TransEndExpression);
                Match transEnd = columnDictionaryMatch.Match(formattedContent.ToString().Substring(index));

                if (transEnd.Success)
                {
                    Transaction = false;
                    SetIndex(transEnd.Length);
                    columnDictionaryMatch = null;
                    continue; //Continue the while loop
                }

                //check for loose row match outside of a table
                columnDictionaryMatch = new Regex(expression.RowExpression);
                // The row pattern is not anchored with ^, so only a row at the current position is
                // taken; a row further ahead is reached as the index moves on. A row before any
                // table has no table to go into and is skipped the same way.
                Match looseRow = columnDictionaryMatch.Match(formattedContent.ToString().Substring(index));

                if (looseRow.Success && looseRow.Index == 0 && currentTable != null)
                {
                    if (Transaction)
                    {
                        if (looseRow.Groups[2].Value.Contains("-"))
                        {
                            string find = looseRow.Groups[2].Value.Replace("-", "");
                            // A loose row goes into whatever table was matched last.
                            currentTable.SetSearchID(find.Trim());
                            currentTable.DeleteRow(find.Trim());
                        }
                        else
                        {
                            currentTable.SetSearchID(looseRow.Groups[2].Value.Trim());
                            currentTable.DeleteRow(looseRow.Groups[2].Value.Trim());
                        }
                    }
                    Row entry = new Row();

                    if (looseRow.Groups[2].Value.Contains("-"))
                    {
                        string find = looseRow.Groups[2].Value.Replace("-", "");
                        entry.ID = find.Trim();
                    }
                    else
                        entry.ID = looseRow.Groups[2].Value.Trim();

                    if (looseRow.Groups[2].Value.Trim().Contains(":^"))
                    {
                        int start = looseRow.Groups[2].Value.Trim().IndexOf('^');
                        string check = looseRow.Groups[2].Value.Trim().Substring(start + 1, 2);
                        entry.Scope = cDict.GetDictionaryItem(check);
                    }
                    else
                        entry.Scope = "None";

                    AddTableRow(entry);
                    AddCells(entry, looseRow.Groups[0].Value);
                    SetIndex(looseRow.Length);
                    looseRow = null;
                }
                else
                {
                    // Text that matches no pattern, such as whitespace or a comment, is skipped
                    // one character at a time.
                    SetIndex(1);
                }
            }
        }

        /// <summary>
        /// Add a new row to the table
        /// </summary>
        /// <param name="r"></param>
        public virtual void AddTableRow(Row r)
        {
            // Subclasses may override this to redirect or filter rows; the base version requires
            // currentTable to be set.
            currentTable.AddRow(r);
        }

        /// <summary>
        /// Add a list of cells to a given row
        /// </summary>
        /// <param name="r">The row to add the cells to</param>
        /// <param name="cellsList">The string containing cell data</param>
        public virtual void AddCells(Row r, string cellsList)
        {
            string col, atom;
            //fetch dictionaries
            Dictionary columnDict = db.GetDictionary("cDict");
            // Cells resolve their column through cDict and, for "^col^atom" cells, their value
            // through aDict, so both dictionaries must be filled before the rows that refer to
            // them.
            Dictionary atomDict = db.GetDictionary("aDict");

            //match cells
            Expressions e = new Expressions();
            Regex cMatch = new Regex(e.CellExpression);
            MatchCollection cMatchList = cMatch.Matches(cellsList);
            foreach (System.Text.RegularExpressions.Match cell in cMatchList)
            {
                Regex cellTextMatch = new Regex(e.CellTextExpression);
                Regex cellOIDMatch = new Regex(e.CellOIDExpression);
                // Each cell is tried against both forms: "(^col^atomId)" refers to a value by atom
                // ID, "(^col=text)" holds the text inline.
                MatchCollection oidMatch = cellOIDMatch.Matches(cell.Value);

                // A cell like "(^80^8A)" also fits the inline-text pattern, since ".+?" is allowed
                // to span the second "^"; it then fails only because no column key of that form
                // exists in cDict.
                MatchCollection textMatch = cellTextMatch.Matches(cell.Value);
                foreach (Match c in oidMatch)
                {
                    GroupCollection gc = c.Groups;
                    // The closing ")" captured at the end of the value is turned into a space and
                    // then trimmed away, so "8A)" becomes the key "8A".
                    string atomic = gc[2].Value.Replace(')', ' ');

                    if (columnDict.FindDictionaryItem(gc[1].Value.Trim()))
                        col = columnDict.GetDictionaryItem(gc[1].Value.Trim());
                    else
                        col = "";

                    if (atomDict.FindDictionaryItem(atomic.Trim()))
                        atom = atomDict.GetDictionaryItem(atomic.Trim());
                    else
                        atom = "";

                    // A cell is added only when both its column and its atom resolve to non-empty
                    // text; unknown keys and empty values are dropped without any error.
                    if (col.Trim().Length > 0 && atom.Trim().Length > 0)
                    {
                        Cell newCell = new Cell();
                        newCell.Column = col.Trim();
                        newCell.Atom = atom.Trim();
                        r.AddCell(newCell);
                    }
                }
                foreach (Match c in textMatch)
                {
                    GroupCollection gc = c.Groups;
                    string atomic = gc[2].Value.Replace(')', ' ');

                    if (columnDict.FindDictionaryItem(gc[1].Value.Trim()))
                        col = columnDict.GetDictionaryItem(gc[1].Value.Trim());
                    else
                        col = "";

                    // For inline text the value itself is stored, so an empty "(^81=)" cell is
                    // dropped in the same way as an unknown atom.
                    if (col.Trim().Length > 0 && atomic.Trim().Length > 0)
                    {
                        Cell newCell = new Cell();
                        newCell.Column = col.Trim();
                        newCell.Atom = atomic.Trim();
                        r.AddCell(newCell);
                    }
                }
            }
        }
        #endregion //member_functions/properties
    }
}
