/*
 * Holds one column name and atom value pair; each is trimmed of surrounding whitespace when set,
 * and both stay null until assigned.
 */
namespace Valvalin
{
    using System;

    public class Cell
    {
        private string column;
        private string atom;

        public Cell()
        {
        }

        public string Column
        {
            set { column = value.Trim(); }
            get { return column; }
        }

        public string Atom
        {
            set { atom = value.Trim(); }
            get { return atom; }
        }

        public override string ToString()
        {
            return column + " " + atom;
        }
    }
}
