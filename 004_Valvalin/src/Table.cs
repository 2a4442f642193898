using System.Collections.Generic;

namespace Valvalin
{
    /// <summary>
    /// A table of a Mork database: its rows, found by ID through the search ID.
    /// </summary>
    public class Table
    {
        private string id;
        private string kind;
        private string scope;
        private string searchID;
        private List<Row> rows = new List<Row>();

        public string ID { get { return id; } set { id = value.Trim(); } }
        public string Kind { get { return kind; } set { kind = value; } }
        public string Scope { get { return scope; } set { scope = value; } }
        public List<Row> GetRows { get { return rows; } }

        public void AddRow(Row row) { rows.Add(row); }

        public void SetSearchID(string id) { searchID = id.Trim(); }

        public void DeleteRow(string id)
        {
            SetSearchID(id);
            rows.RemoveAll(FindRow);
        }

        /// <summary>The row with that ID, or null.</summary>
        public Row GetRow(string id)
        {
            SetSearchID(id);
            return rows.Find(FindRow);
        }

        private bool FindRow(Row obj)
        {
            return obj.ID.ToUpper() == searchID.ToUpper();
        }
    }

    /// <summary>
    /// A row of a Mork table: its cells, found by column name through SetCellColumnName.
    /// </summary>
    public class Row
    {
        private string id;
        private string scope;
        private string columnName;
        private List<Cell> cells = new List<Cell>();

        public string ID { get { return id; } set { id = value.Trim(); } }
        public string Scope { get { return scope; } set { scope = value; } }
        public List<Cell> GetCells { get { return cells; } }

        public void AddCell(Cell cell) { cells.Add(cell); }

        public void SetCellColumnName(string name) { columnName = name.Trim(); }

        /// <summary>The cell of that column, or null.</summary>
        public Cell GetCell(string column)
        {
            SetCellColumnName(column);
            return cells.Find(FindCell);
        }

        private bool FindCell(Cell obj)
        {
            return obj.Column.ToUpper() == columnName.ToUpper();
        }
    }
}
