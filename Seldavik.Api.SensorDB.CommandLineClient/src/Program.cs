using System;

namespace Seldavik.Api.SensorDB.CommandLineClient
{
    /// <summary>
    /// Usage: "SQL batch" | Workbook.xlsx Language | Workbook.xlsx Sheet sql
    /// </summary>
    public static class Program
    {
        [STAThread]
        public static void Main(string[] args)
        {
            // Workbook and sheet: the translations, or with "sql" the commands of column 5
            if (args.Length >= 2)
            {
                args = new[] { args.Length > 2 && args[2] == "sql" ? FileHelper.GetSqlCommandsFromExcelFile(args[0], args[1]) : FileHelper.GetLanguageFromExcelFile(args[0], args[1]) };
            }
            UpdateLanguageTranslations.Update(args);
        }
    }
}
