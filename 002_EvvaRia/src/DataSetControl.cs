/*
 * Filters a DataTable with a DataTable.Select expression and copies the matching rows into a new
 * table with the same columns. It returns null, not an empty table, when nothing matches.
 */
using System.Linq;

namespace EvvaRia
{
    class DataSetControl
    {
        public System.Data.DataTable SelectWhere(System.Data.DataTable dt, string where)
        {
            System.Data.DataTable ResultedTable = null;

            System.Data.DataRow[] rows = dt.Select(where);

            if (rows != null)
            {
                if (rows.Length != 0)
                {
                    ResultedTable = rows[0].Table.Clone();

                    for (int i = 0; i < rows.Length; i++)
                        ResultedTable.ImportRow(rows[i]);
                }
            }

            return ResultedTable;
        }


    }
}
