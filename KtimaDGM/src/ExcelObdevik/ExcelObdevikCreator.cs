/*
 * Writes the tables gathered by ExcelObdevikDataCollector into an Excel workbook through EPPlus,
 * one worksheet per table in collection order, then saves it to the path given at construction.
 * Each sheet is loaded without headers, so the table's first row becomes a merged, centred title
 * and its second row is centred like column headers. Decimal text is turned into numbers with an
 * optional fixed-decimal format. Rows holding either of two Greek section keywords are merged
 * across the full width, and the used range gets thin borders and auto-fitted columns. The
 * collector must be filled before Create is called.
 */
using OfficeOpenXml;
using OfficeOpenXml.Style;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using Gssoft.Gscad.DatabaseServices;

namespace ExcelObdevik
{
    public class ExcelObdevikCreator
    {
        readonly FileInfo _excelSaveFile;

        private readonly ExcelObdevikDataCollector _collector;
        /// <summary>
        /// Excel number format applied to converted decimal cells; an empty string means those
        /// cells keep Excel's default format.
        /// </summary>
        private readonly string _numberFormat;
        public ExcelObdevikCreator(string saveFile, ExcelObdevikDataCollector collector, int nbrOfDecimals = 0)
        {
            // An empty path is rejected with ArgumentNullException, the same as a null one.
            if(string.IsNullOrEmpty(saveFile))
            {
                throw new ArgumentNullException(nameof(saveFile));
            }
            else if(collector == null)
            {
                throw new ArgumentNullException(nameof(collector));
            }
            
            _excelSaveFile = new FileInfo(saveFile);
            _collector = collector;
            _numberFormat = CreateNumberFormat(nbrOfDecimals);
        }

        public void Create()
        {
            using (ExcelPackage excelPackage = new ExcelPackage())
            {
                List<DataTable> collection = _collector.GetCollectedData();
                for (int i = 0; i < collection.Count; i++)
                {
                    // Sheets are numbered from 1 in the order the tables were collected, so the
                    // third table lands on Sheet_3.
                    string worksheetName = "Sheet_" + (i + 1);
                    ExcelWorksheet worksheet = excelPackage.Workbook.Worksheets.Add(worksheetName);
                    ProcessWorkSheet(collection[i], worksheet);
                }
                excelPackage.SaveAs(_excelSaveFile);
            }
        }

        private void ProcessWorkSheet(DataTable table, ExcelWorksheet worksheet)
        {
            // With headers off, the DataTable's index-based column names are not written and the
            // CAD table's first row lands in A1. The returned range covers exactly the loaded
            // cells and bounds every later step.
            ExcelRangeBase excelAddressBase = worksheet.Cells["A1"].LoadFromDataTable(table, false);

            ExcelRange titleRange = worksheet.Cells[1, 1, 1, excelAddressBase.Columns];
            titleRange.Style.HorizontalAlignment = ExcelHorizontalAlignment.Center;
            titleRange.Merge = true;

            ExcelRange headersRange = worksheet.Cells[2, 1, 2, excelAddressBase.Columns];
            headersRange.Style.HorizontalAlignment = ExcelHorizontalAlignment.Center;

            for (int row = 1; row <= excelAddressBase.Rows; row++)
            {
                for (int col = 1; col <= excelAddressBase.Columns; col++)
                {
                    string cellValue = worksheet.Cells[row, col].Value as string;
                    if (!string.IsNullOrEmpty(cellValue))
                    {
                        ExcelRange cell = worksheet.Cells[row, col];

                        // Only text that is not a whole number becomes a double. "12.5" becomes
                        // 12.5, and with three decimals it shows as 12.500, while "42" stays text
                        // and gets no number format.
                        if (long.TryParse(cellValue, out long value) == false && double.TryParse(cellValue, out double value2))
                        {
                            cell.Value = value2;
                            if(!string.IsNullOrEmpty(_numberFormat))
                            {
                                cell.Style.Numberformat.Format = _numberFormat;
                            }
                        }

                        // The keyword test uses the original string read before any conversion, so
                        // it still applies to cells that were just turned into numbers.
                        string upper = cellValue.ToUpper();
                        if (upper.Contains("ΕΣΩΤΕΡΙΚΌ") || upper.Contains("ΕΞΩΤΕΡΙΚΌ"))
                        {
                            cell.Style.HorizontalAlignment = ExcelHorizontalAlignment.Center;

                            ExcelRange thisRow = worksheet.Cells[row, 1, row, excelAddressBase.Columns];
                            // Merging from column 1 turns the row into a full-width section line,
                            // whichever column held the keyword.
                            thisRow.Merge = true;
                        }
                    }
                }
            }

            excelAddressBase.Style.Border.Top.Style = ExcelBorderStyle.Thin;
            excelAddressBase.Style.Border.Bottom.Style = ExcelBorderStyle.Thin;
            excelAddressBase.Style.Border.Left.Style = ExcelBorderStyle.Thin;
            excelAddressBase.Style.Border.Right.Style = ExcelBorderStyle.Thin;

            excelAddressBase.AutoFitColumns();

            // For tables whose title starts with this Greek phrase, the last loaded row is also
            // merged across all columns and centred.
            if (worksheet.Cells[1, 1].Value is string text && text.StartsWith("ΠΙΝΑΚΑΣ ΣΥΝΤΕΤΑΓΜΕΝΩΝ"))
            {
                ExcelRange bottomRange = worksheet.Cells[excelAddressBase.Rows, 1, excelAddressBase.Rows, excelAddressBase.Columns];
                bottomRange.Merge = true;
                bottomRange.Style.HorizontalAlignment = ExcelHorizontalAlignment.Center;
            }
        }
        /// <summary>
        /// Builds "0." followed by one zero per decimal, so 2 gives "0.00". Zero or a negative
        /// count gives an empty string, and no format is applied.
        /// </summary>
        private string CreateNumberFormat(int nbrOfDecimals)
        {
            if(nbrOfDecimals <= 0)
            {
                return string.Empty;
            }
            
            string format = "0.";

            for (int i = 0; i < nbrOfDecimals; i++)
            {
                format += "0";
            }

            return format;
        }
    }
}
