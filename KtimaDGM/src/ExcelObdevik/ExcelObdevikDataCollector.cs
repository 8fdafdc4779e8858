/*
 * Copies the text of CAD Table entities into string-only DataTables and keeps them in a list, in
 * the order they were collected, for ExcelObdevikCreator to write out as worksheets.
 */
using System.Collections.Generic;
using System.Data;
using Gssoft.Gscad.DatabaseServices;

namespace ExcelObdevik
{
    public class ExcelObdevikDataCollector
    {
        private readonly List<DataTable> _dataTablesCollection;

        public ExcelObdevikDataCollector()
        {
            _dataTablesCollection = new List<DataTable>();
        }

        public void CollectDataFromTable(Table cadTable)
        {
            // A null or disposed table is skipped without error, so it produces no worksheet.
            if (cadTable == null || cadTable.IsDisposed)
            {
                return;
            }

            DataTable excelTable = new DataTable();

            int nbrOfColumns = cadTable.Columns.Count;
            int nbrOfRows = cadTable.Rows.Count;

            for (int columnIndex = 0; columnIndex < nbrOfColumns; columnIndex++)
            {
                // Columns are named only by their index; the names never reach Excel, because the
                // creator loads without headers.
                DataColumn dataColumn = new DataColumn(columnIndex.ToString(), typeof(string));
                excelTable.Columns.Add(dataColumn);
            }

            for (int rowIndex = 0; rowIndex < nbrOfRows; rowIndex++)
            {
                DataRow excelRow = excelTable.Rows.Add();

                for (int columnIndex = 0; columnIndex < nbrOfColumns; columnIndex++)
                {
                    // Each cell is stored as its displayed text, with null replaced by an empty
                    // string. The creator parses numbers back out later.
                    excelRow[columnIndex] = cadTable.Cells[rowIndex, columnIndex].TextString ?? string.Empty;
                }
            }

            _dataTablesCollection.Add(excelTable);
        }

        public List<DataTable> GetCollectedData()
        {
            // Returns the internal list itself, so tables collected later still appear to any
            // caller holding it.
            return _dataTablesCollection;
        }
    }
}
