/*
 * Reads one worksheet of an Excel workbook and turns its rows into SQL text, one line per row,
 * while a progress form tracks the rows read. GetSqlCommandsFromExcelFile copies column 5 of each
 * row as a ready-made command. GetLanguageFromExcelFile builds an UPDATE statement from columns 1,
 * 2 and 4 of each row. Both methods start their own Excel instance, choose the sheet whose name
 * equals the language argument, skip the header row and close the workbook and quit Excel in a
 * finally block. Neither method shares state with the other.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using Microsoft.Office.Interop.Excel;
using DataTable = System.Data.DataTable;

namespace Seldavik.Api.SensorDB.CommandLineClient
{
    public class FileHelper
    {

        #region Get SQL commands from Excel files

        /// <summary>
        /// Get SQL commands from Excel file
        /// </summary>
        /// <param name="filename">File name</param>
        /// <param name="language">Language</param>
        /// <returns></returns>
        public static string GetSqlCommandsFromExcelFile(string filename, string language)
        {
            var sqlString = new StringBuilder();
            // A null or empty language returns before Excel is started, so no COM objects exist to
            // release.
            if (string.IsNullOrEmpty(language))
            {
                return sqlString.ToString();
            }

            //Create COM Objects
            Application excelApp = new Application();
            // These start as null outside the try so the finally block can tell whether Open and
            // UsedRange were reached before closing or releasing them.
            Workbook excelWorkbook = null;
            Range rangeData = null;
            // The form is created before the try so the finally block disposes it on every path,
            // including the early return when no sheet matches.
            var progressForm = new ProgressImportForm();
            try
            {
                Worksheet worksheet = null;
                // Type.Missing fills each optional COM parameter of Open, so Excel's defaults
                // apply. A missing or unreadable file throws here, and the finally block still
                // quits Excel.
                excelWorkbook = excelApp.Workbooks.Open(filename, Type.Missing, Type.Missing,
                                                        Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                                                        Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                                                        Type.Missing, Type.Missing, Type.Missing, Type.Missing);
                // Excel collections are 1-based, so the loop runs from 1 to Count inclusive. The
                // == test is exact and case-sensitive, so language "en" does not match a sheet
                // named "EN".
                for (int i = 1; i <= excelWorkbook.Worksheets.Count; i++)
                {

                    if (((Worksheet)excelWorkbook.Worksheets[i]).Name == language)
                    {
                        worksheet = (Worksheet)excelWorkbook.Worksheets[i];
                        break;
                    }
                }
                if (worksheet == null)
                {
                    // This return still runs the finally block, which closes the workbook and
                    // quits Excel; rangeData is still null, so nothing is released for it.
                    return sqlString.ToString();
                }
                // Cell indexes below are relative to the top-left cell of UsedRange, so column 5
                // is column E only when the used range starts in column A.
                rangeData = worksheet.UsedRange;
                // The row count includes the header. A header plus three commands gives totalRow
                // 4, and rows 2 to 4 are read.
                int totalRow = rangeData.Rows.Count;
                // The maximum equals totalRow, which is also the loop's largest index, so
                // SetCurrentValue stays within the bar's range.
                progressForm.SetMaximum(totalRow);
                progressForm.Show();
                //Read the rows after the header row
                for (int i = 2; i <= totalRow; i++)
                {
                    //Get command
                    var sqlCommand = ((Range)rangeData.Cells[i, 5]).Value2.ToString();
                    // Commands are appended in sheet order, one per line, as they stand in the
                    // cell, with no escaping.
                    sqlString.AppendLine(sqlCommand);
                    progressForm.SetCurrentValue(i);
                }
                // Close runs only when every row was read. On an exception the form is still
                // disposed in the finally block.
                progressForm.Close();
            }
            catch (Exception)
            {
                // An empty cell in column 5 makes ToString throw. Any failure reaches the caller,
                // so no part of the commands is applied.
                throw;
            }
            finally
            {
                progressForm.Dispose();
                //Close the Workbook
                if (excelWorkbook != null)
                {
                    excelWorkbook.Close(Type.Missing, Type.Missing, Type.Missing);
                }
                //release rangeData
                if (rangeData != null)
                {
                    // ReleaseComObject drops the runtime wrapper's reference to the COM object so
                    // the Excel process can exit once Quit has run.
                    Marshal.ReleaseComObject(rangeData);
                }
                //Quit Excel Application
                // ReSharper disable RedundantAssignment
                excelApp.Quit();
                // ReSharper restore RedundantAssignment

                //need to release all COM objects
                Marshal.ReleaseComObject(excelApp);
            }
            return sqlString.ToString();
        }

        #endregion

        #region Get new translations from Excel file

        /// <summary>
        /// Get Languages from Excel file
        /// </summary>
        /// <param name="filename">File name</param>
        /// <param name="language">Language</param>
        /// <returns></returns>
        /// 
        public static string GetLanguageFromExcelFile(string filename, string language)
        {
            // The using block disposes the form on every exit, including the early returns below.
            using (var progressForm = new ProgressImportForm())
            {
                var sqlString = new StringBuilder();
                // Here a whitespace-only language also gives an empty result before Excel starts.
                if (string.IsNullOrWhiteSpace(language))
                {
                    return sqlString.ToString();
                }

                //Create COM Objects
                Application excelApp = new Application();
                Workbook excelWorkbook = null;
                Range rangeData = null;
                try
                {
                    Worksheet worksheet = null;
                    excelWorkbook = excelApp.Workbooks.Open(filename, Type.Missing, Type.Missing,
                                                            Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                                                            Type.Missing, Type.Missing, Type.Missing, Type.Missing,
                                                            Type.Missing, Type.Missing, Type.Missing, Type.Missing);
                    for (int i = 1; i <= excelWorkbook.Worksheets.Count; i++)
                    {

                        if (((Worksheet)excelWorkbook.Worksheets[i]).Name == language)
                        {
                            worksheet = (Worksheet)excelWorkbook.Worksheets[i];
                            break;
                        }
                    }
                    if (worksheet == null)
                    {
                        return sqlString.ToString();
                    }
                    rangeData = worksheet.UsedRange;
                    int totalRow = rangeData.Rows.Count;
                    progressForm.SetMaximum(totalRow);
                    progressForm.Show();
                    //Read the rows after the header row
                    for (int i = 2; i <= totalRow; i++)
                    {
                        //Get data
                        var translationId = ((Range)worksheet.Cells[i, 1]).Value2?.ToString().Replace("'", "''") ?? "";
                        // Unlike the column-5 reader, these indexes go through worksheet.Cells and
                        // so count from cell A1: column 1 is the id, column 2 the ISO code and
                        // column 4 the description. An empty cell becomes "" through ?? instead of
                        // throwing, and single quotes are doubled so a value stays inside its SQL
                        // literal, turning it's into it''s.
                        var isoCode = ((Range)worksheet.Cells[i, 2]).Value2?.ToString().Replace("'", "''") ?? "";
                        var description = ((Range)worksheet.Cells[i, 4]).Value2?.ToString().Replace("'", "''") ?? "";

                        // A row missing any of the three values is skipped, and because
                        // SetCurrentValue comes later, the progress bar stays where it was.
                        if (string.IsNullOrWhiteSpace(translationId) || string.IsNullOrWhiteSpace(isoCode) || string.IsNullOrWhiteSpace(description))
                        {
                            //Ignore null values                          
                            continue;
                        }
                        long numericTranslationId;
                        // The id goes into the SQL without quotes, so it must parse as a long: 42
                        // passes, while 4a2 or 4.2 makes the row skipped.
                        if (!long.TryParse(translationId, out numericTranslationId))
                        {
                            //Ignore non numeric ids
                            continue;
                        }
                        //Create command
                        var sqlCommand = String.Format("UPDATE translation SET description ='{0}' WHERE TranslationID = {1} AND IsoCode = '{2}'", description, numericTranslationId, isoCode);
                        // For id 42, code de and description it's, the line is UPDATE translation
                        // SET description ='it''s' WHERE TranslationID = 42 AND IsoCode = 'de'.
                        sqlString.AppendLine(sqlCommand);
                        progressForm.SetCurrentValue(i);
                    }
                    progressForm.Close();
                }
                catch (Exception)
                {
                    // Any failure reaches the caller, so no part of the statements is applied.
                    throw;
                }
                finally
                {
                    //Close the Workbook
                    if (excelWorkbook != null)
                    {
                        excelWorkbook.Close(Type.Missing, Type.Missing, Type.Missing);
                    }
                    //release rangeData
                    if (rangeData != null)
                    {
                        Marshal.ReleaseComObject(rangeData);
                    }
                    //Quit Excel Application
                    excelApp.Quit();

                    //need to release all COM objects
                    Marshal.ReleaseComObject(excelApp);
                }
                return sqlString.ToString();
            }
        }

        #endregion


    }
}
