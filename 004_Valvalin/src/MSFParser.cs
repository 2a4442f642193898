/*
 * Parses Mork-formatted content into the inherited database along the same scan as IndexdParser,
 * but with MSF patterns and extra handling for row updates inside transactions. Each call starts
 * at index zero and, at each position, tries the column dictionary, atom dictionary, table,
 * transaction begin, transaction end and loose row patterns in that order, advancing by the match
 * length or by one character. Dictionaries, tables, currentTable, tableID and the transaction flag
 * are not reset, so a later call can use entries and tables from an earlier one and may start
 * inside an open transaction. UpdateCells overwrites cells of a row that already exists.
 */
using System;
using System.Collections;
using System.Text;
using System.Text.RegularExpressions;

namespace Valvalin
{
    public class MSFParser : IndexdParser
    {
        #region MemberVariables
        /// <summary>
        /// A separate instance from the base parser's private one; its overrides change only the
        /// table and transaction patterns, since the row pattern has the same text as the base one.
        /// </summary>
        private MSFExpression expression = new MSFExpression();
        private ArrayList messageIDs = new ArrayList();
        #endregion

        #region CTOR
        /// <summary>
        /// The base constructor creates the database and registers the empty aDict and cDict, so
        /// the parser is ready for its first call.
        /// </summary>
        public MSFParser()
            : base()
        {
        }
        #endregion

        #region MemberFunctionsAndProperties
        /// <summary>
        /// Overriden Mork 2.0 parser
        /// </summary>
        /// <remarks>
        /// Notes - this content is very similar for MSF and Outlook express. The only 
        /// differences was the ammendments for Scope and the TransBegin/End Expressions
        /// These changes were minimal and was incorperated into the main indexed parser.
        /// The only difference for the MSF parsers was the ability to incorperate updates
        /// into the index.
        /// </remarks>
        /// <param name="content"></param>
        public override void ParseMorkFormatContents(string content)
        {
            StringBuilder containerBuilder = new StringBuilder();
            // As in the base class, each call scans its own content alone from the start.
            formattedContent.Length = 0;
            formattedContent.Append(content);
            index = 0;
            // The loop also runs when index equals the length: Substring(index) is then "", no
            // pattern matches, and SetIndex(1) ends the loop.
            while (index <= formattedContent.Length)
            {
                //Check against column dictionary entry
                Regex columnDictionaryMatch = new Regex(expression.ColumnDictionaryExpression);
                // The dictionary, table and transaction patterns are anchored with ^, so each
                // matches only a block that starts exactly at the current position.
                Match columnMatch = columnDictionaryMatch.Match(formattedContent.ToString().Substring(index));
                if (columnMatch.Success)
                {
                    Regex cellMatch = new Regex(expression.CellExpression);
                    // Group 1 runs from the first '(' to the ')' just before the closing '>',
                    // because the lazy match can end only there; the cell pattern then splits it
                    // into single (...) entries for cDict.
                    MatchCollection cellMatchList = cellMatch.Matches(columnMatch.Groups[1].Value);
                    cDict.AddDictionaryCells(cellMatchList);
                    SetIndex(columnMatch.Length);
                    columnMatch = null;
                    continue; //Continue the while loop
                }

                columnDictionaryMatch = new Regex(expression.AtomDictionaryExpression);
                Match atomMatch = columnDictionaryMatch.Match(formattedContent.ToString().Substring(index));

                if (atomMatch.Success)
                {
                    // Moving index first does no harm because atomMatch already holds its groups;
                    // the cells then go into aDict, as with the column dictionary.
                    SetIndex(atomMatch.Length);
                    Regex cellMatch = new Regex(expression.CellExpression);
                    MatchCollection cellMatchList = cellMatch.Matches(atomMatch.Groups[1].Value);
                    aDict.AddDictionaryCells(cellMatchList);
                    columnDictionaryMatch = null;
                    continue; //Continue the while loop
                }

                //checking against a table format
                columnDictionaryMatch = new Regex(expression.TableExpression);
                // The MSF table pattern takes an ID of uppercase letters and digits after an
                // optional '-', then two-character kind and scope tokens as groups 2 and 3.
                Match tableMatch = columnDictionaryMatch.Match(formattedContent.ToString().Substring(index));

                if (tableMatch.Success)
                {
                    // tableID remembers the last table, so a block for the same table reuses
                    // currentTable without a lookup; a different ID either reuses the stored table
                    // or creates and stores a new one.
                    if (tableID != tableMatch.Groups[1].Value.Trim())
                    {
                        //Make sure the table has not already been created
                        if (!db.FindCurrentTable(tableMatch.Groups[1].Value.Trim()))
                        {
                            //New table has been found
                            entry = new Table();
                            entry.ID = tableMatch.Groups[1].Value.Trim();
                            // Kind and Scope are looked up in cDict by those two-character tokens.
                            entry.Kind = cDict.GetDictionaryItem(tableMatch.Groups[2].Value.Trim());
                            entry.Scope = cDict.GetDictionaryItem(tableMatch.Groups[3].Value.Trim());
                            db.AddTable(entry);
                            currentTable = entry;
                            tableID = currentTable.ID;
                        }
                        else
                        {
                            currentTable = db.GetCurrentTable(tableMatch.Groups[1].Value.Trim());
                            tableID = currentTable.ID;
                        }
                    }

                    //Checking against row table format
                    Regex rowMatch = new Regex(expression.RowExpression);
                    // All rows inside the matched table block are found in one pass over its full
                    // text, so the whole table is consumed at once.
                    MatchCollection rowMatchList = rowMatch.Matches(tableMatch.Groups[0].Value.Trim());
                    foreach (Match row in rowMatchList)
                    {
                        // Inside a transaction, DeleteRow is called for the row's ID, without any
                        // '-', before the new row with that ID is added below.
                        if (Transaction)
                        {
                            if (row.Groups[2].Value.Contains("-"))
                            {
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

                        // Replace drops every '-', not only a leading one; for a row
                        // "[-12(^83=x)]" group 2 is "-12" and the ID becomes "12".
                        if (row.Groups[2].Value.Contains("-"))
                        {
                            string find = row.Groups[2].Value.Replace("-", "");
                            entry.ID = find.Trim();
                        }
                        else
                            entry.ID = row.Groups[2].Value.Trim();

                        // For "[12:^80(^83=x)]" group 2 is "12:^80", which stays in the ID; '^' is
                        // at 3, so the two characters from 4, "80", are looked up in cDict for the
                        // scope. At least two characters must follow '^' for Substring to succeed.
                        if (row.Groups[2].Value.Trim().Contains(":^"))
                        {
                            int start = row.Groups[2].Value.Trim().IndexOf('^');
                            string check = row.Groups[2].Value.Trim().Substring(start + 1, 2);
                            entry.Scope = cDict.GetDictionaryItem(check);
                        }
                        else
                            entry.Scope = "None";

                        AddTableRow(entry);
                        AddCells(entry, row.Groups[0].Value.Trim());
                    }
                    SetIndex(tableMatch.Length);
                    tableMatch = null;
                    continue; //Continue the while loop
                }

                //checking for transaction variables
                columnDictionaryMatch = new Regex(expression.TransBeginExpression);
                Match transStart = columnDictionaryMatch.Match(formattedContent.ToString().Substring(index));

                if (transStart.Success)
                {
                    // The flag stays on until an end marker, even across calls, and it changes how
                    // both table rows and loose rows are stored.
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
                Match looseRow = columnDictionaryMatch.Match(formattedContent.ToString().Substring(index));

                // Only a row at the current position is taken, as in the base class.
                if (looseRow.Success && looseRow.Index == 0)
                {
                    if (Transaction)
                    {
                        // Only inside a transaction does a loose row whose text holds ":^" take
                        // this update path; msgID is the text from the second character up to the
                        // first colon, so "[12:^80(^83=x)]" gives "12" and "[-12:^80(^83=x)]"
                        // gives "-12".
                        if (looseRow.Value.ToString().Contains(":^"))
                        {
                            int colon = looseRow.Value.ToString().IndexOf(':');
                            if (colon > 0)
                            {
                                string msgID = looseRow.Value.ToString().Substring(1, colon - 1);
                                // An empty msgID, as in "[:^80(^83=x)]", skips the update path and
                                // falls through to the general path below.
                                if (msgID != string.Empty)
                                {
                                    if (msgID.Contains("-"))
                                    {
                                        // A deleted ID is removed, without its leading "-", from the
                                        // current table; the row built here is filled but never
                                        // added to any table.
                                        currentTable.SetSearchID(msgID.Substring(1));
                                        currentTable.DeleteRow(msgID.Substring(1));
                                        Row newRow = new Row();
                                        AddCells(newRow, looseRow.Groups[0].Value);
                                        // The continue after moving index keeps the general path
                                        // below from handling this row as well.
                                        SetIndex(looseRow.Length);
                                        looseRow = null;
                                        continue; //Continue the while loop
                                    }
                                    else
                                    {
                                        // A row update goes to the row of that ID in the current
                                        // table, as the other loose rows do.
                                        Row findRow = currentTable.GetRow(msgID);
                                        // An existing row has its cells overwritten in place, by
                                        // column, rather than being replaced.
                                        if (findRow != null)
                                            UpdateCells(findRow, looseRow.Groups[0].Value);
                                        else
                                        {
                                            // A row not found yet is added with its ID.
                                            Row newRow = new Row();
                                            // The new row's ID is msgID without the scope suffix,
                                            // and no Scope is assigned here, unlike on the general
                                            // path.
                                            newRow.ID = msgID;
                                            AddTableRow(newRow);
                                            AddCells(newRow, looseRow.Groups[0].Value);
                                        }
                                        SetIndex(looseRow.Length);
                                        looseRow = null;
                                        continue; //Continue the while loop
                                    }
                                }
                            }
                        }

                        // The general path takes rows outside a transaction and transaction rows
                        // without ":^" or with an empty msgID; inside a transaction, DeleteRow is
                        // first called for the ID, as for table rows.
                        if (looseRow.Groups[2].Value.Contains("-"))
                        {
                            string find = looseRow.Groups[2].Value.Replace("-", "");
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

                    // Without a current table, the row is still built and its cells parsed, but it
                    // is stored nowhere.
                    if (currentTable != null)
                        AddTableRow(entry);

                    AddCells(entry, looseRow.Groups[0].Value);
                    SetIndex(looseRow.Length);
                    looseRow = null;
                }
                else
                {
                    // Nothing matched here, so the scan steps one character; this is how
                    // whitespace and unrecognised text between blocks are passed over.
                    SetIndex(1);
                }
            }
        }

        /// <summary>
        /// Update basic cell contents
        /// </summary>
        /// <param name="cellsList">List of cells as a string</param>
        /// <param name="r">Row in a table that is being updated</param>
        public void UpdateCells(Row r, string cellsList)
        {
            // Reads cells the same way as AddCells, but for each known column it sets the Atom of
            // the row's existing cell of that name and adds a new cell only when there is none.
            // Cells of the form "(^col^atomid)" take their value from aDict, and those of the form
            // "(^col=text)" take the text itself; a cell whose column, or OID atom, is not found
            // in the dictionaries is skipped.
            string col, atom;
            //fetch dictionaries
            Dictionary columnDict = db.GetDictionary("cDict");
            Dictionary atomDict = db.GetDictionary("aDict");

            //match cells
            Expressions e = new Expressions();
            Regex cMatch = new Regex(e.CellExpression);
            MatchCollection cMatchList = cMatch.Matches(cellsList);
            foreach (System.Text.RegularExpressions.Match cell in cMatchList)
            {
                Regex cellTextMatch = new Regex(e.CellTextExpression);
                Regex cellOIDMatch = new Regex(e.CellOIDExpression);
                MatchCollection oidMatch = cellOIDMatch.Matches(cell.Value);

                MatchCollection textMatch = cellTextMatch.Matches(cell.Value);
                foreach (Match c in oidMatch)
                {
                    GroupCollection gc = c.Groups;
                    // For "(^83^A1)" group 1 is "83" and group 2 is "A1)"; Replace turns ')' into
                    // a space, which Trim then drops, giving the atom ID "A1".
                    string atomic = gc[2].Value.Replace(')', ' ');
                    if (columnDict.FindDictionaryItem(gc[1].Value.Trim()))
                        col = columnDict.GetDictionaryItem(gc[1].Value.Trim());
                    else
                        col = "";

                    if (atomDict.FindDictionaryItem(atomic.Trim()))
                        atom = atomDict.GetDictionaryItem(atomic.Trim());
                    else
                        atom = "";

                    if (col.Trim().Length > 0 && atom.Trim().Length > 0)
                    {
                        r.SetCellColumnName(col.Trim());
                        Cell ce = r.GetCell(col.Trim());
                        if (ce != null)
                            ce.Atom = atom.Trim();
                        else
                        {
                            Cell newCell = new Cell();
                            newCell.Column = col.Trim();
                            newCell.Atom = atom.Trim();
                            r.AddCell(newCell);
                        }
                    }
                }
                foreach (Match c in textMatch)
                {
                    GroupCollection gc = c.Groups;
                    // For "(^83=Smith)" the text is "Smith" once the ')' is replaced and trimmed;
                    // every ')' becomes a space, so one inside the text would as well.
                    string atomic = gc[2].Value.Replace(')', ' ');
                    if (columnDict.FindDictionaryItem(gc[1].Value.Trim()))
                        col = columnDict.GetDictionaryItem(gc[1].Value.Trim());
                    else
                        col = "";

                    // Text cells need only a known column; the text itself is stored without a
                    // dictionary lookup.
                    if (col.Trim().Length > 0 && atomic.Trim().Length > 0)
                    {
                        r.SetCellColumnName(col.Trim());
                        Cell ce = r.GetCell(col.Trim());
                        if (ce != null)
                            ce.Atom = atomic.Trim();
                        else
                        {
                            Cell newCell = new Cell();
                            newCell.Column = col.Trim();
                            newCell.Atom = atomic.Trim();
                            r.AddCell(newCell);
                        }
                    }
                }
            }
        }

        #endregion
    }
}
