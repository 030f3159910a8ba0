/*
 * Tests that run the command-line client's Program.Main against its own SQLite file,
 * SELDAVIKSensorDatabase.vdb5. Each test gets a fresh temporary folder, made the current
 * directory, with the file built from SensorDatabase.sql and five seeded translation rows. A test
 * passes Main either an SQL batch or a workbook path with a sheet name, then reads the
 * translations back as one '|'-joined string. RunMain's timer closes and counts forms while Main
 * runs, so a test can check how many appeared. Dispose restores the directory and clears the
 * SQLite pools before deleting the folder, so no pooled connection still holds the file.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Mono.Data.Sqlite;
using Seldavik.Api.SensorDB.CommandLineClient;
using Xunit;

namespace CommandLineClient.Tests
{
    /// <summary>
    /// Runs Program.Main in a folder holding a fresh SELDAVIKSensorDatabase.vdb5; the success
    /// message box is closed by a timer.
    /// </summary>
    public class CommandLineClientTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so every test gets its own folder and
        /// database.
        /// </summary>
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "cl-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Workbook copied next to the test assembly; the tests use its sheets en, Luecke and Sql,
        /// and the name fr, which it lacks.
        /// </summary>
        private readonly string _workbook = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Translations.xlsx");
        /// <summary>
        /// Read by the field initializer, before the constructor changes the current directory.
        /// </summary>
        private readonly string _oldFolder = Directory.GetCurrentDirectory();
        /// <summary>
        /// Number of forms the timer has closed during RunMain.
        /// </summary>
        private int _messages;

        public CommandLineClientTests()
        {
            Directory.CreateDirectory(_folder);
            // The current directory is process-wide, so Dispose must set it back.
            Directory.SetCurrentDirectory(_folder);
            Execute(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SensorDatabase.sql")));
            // Three English and two German rows; Translations sorts by IsoCode first, so the seed
            // reads "x|y|eins|zwei|drei" with the German rows in front.
            Execute("INSERT INTO translation VALUES (1,'en','eins'),(2,'en','zwei'),(3,'en','drei'),(1,'de','x'),(2,'de','y')");
        }

        public void Dispose()
        {
            Directory.SetCurrentDirectory(_oldFolder);
            // Closes the pooled connections so the .vdb5 file can be deleted with the folder.
            SqliteConnection.ClearAllPools();
            Directory.Delete(_folder, true);
        }

        private SqliteConnection Open()
        {
            var connection = new SqliteConnection("Data Source=" + Path.Combine(_folder, "SELDAVIKSensorDatabase.vdb5"));
            connection.Open();
            return connection;
        }

        private void Execute(string sql)
        {
            using (var connection = Open())
            using (var command = new SqliteCommand(sql, connection))
            {
                command.ExecuteNonQuery();
            }
        }

        private string Translations()
        {
            using (var connection = Open())
            using (var command = new SqliteCommand("SELECT group_concat(description, '|') FROM (SELECT description FROM translation WHERE TranslationID < 1000 ORDER BY IsoCode, TranslationID)", connection))
            {
                return (string)command.ExecuteScalar();
            }
        }

        private void RunMain(params string[] args)
        {
            // A Windows Forms timer ticks only while the thread pumps messages, so it fires while
            // Main shows a form.
            var timer = new Timer { Interval = 300 };
            timer.Tick += (s, e) =>
            {
                // ToList copies the open forms first, because closing a form removes it from
                // Application.OpenForms during the loop; ProgressImportForm is left open.
                foreach (var form in Application.OpenForms.Cast<Form>().Where(f => !(f is ProgressImportForm)).ToList())
                {
                    _messages++;
                    form.Close();
                }
            };
            timer.Start();
            try
            {
                Program.Main(args);
            }
            finally
            {
                // Runs even when Main throws, as in the failing-batch test, so no timer outlives
                // the call.
                timer.Dispose();
            }
        }

        [Fact]
        public void SqlBatchFromTheCommandLineIsApplied()
        {
            // Both English updates apply: "one" and "two" replace eins and zwei, the German x and
            // y stay in front, and exactly one form is shown.
            RunMain("UPDATE translation SET description = 'one' WHERE TranslationID = 1 AND IsoCode = 'en'; UPDATE translation SET description = 'two' WHERE TranslationID = 2 AND IsoCode = 'en';");
            Assert.Equal("x|y|one|two|drei", Translations());
            Assert.Equal(1, _messages);
        }

        [Fact]
        public void FailingStatementRollsTheWholeBatchBack()
        {
            // The first update has no IsoCode filter and would change both ID 1 rows; the
            // unchanged seed proves it was rolled back, and no form appears.
            var error = Assert.Throws<DataException>(() => RunMain("UPDATE translation SET description = 'one' WHERE TranslationID = 1; UPDATE nosuchtable SET a = 1;"));
            Assert.Contains("nosuchtable", error.Message);
            Assert.Equal("x|y|eins|zwei|drei", Translations());
            Assert.Equal(0, _messages);
        }

        [Fact]
        public void TranslationSheetUpdatesOnlyTheCompleteNumericRows()
        {
            // The en sheet yields the two updates checked in the next test, for IDs 1 and 2; ID 3
            // keeps drei.
            RunMain(_workbook, "en");
            Assert.Equal("x|y|Hello|It's|drei", Translations());
        }

        [Fact]
        public void TranslationRowsBecomeUpdatesWithQuotesDoubled()
        {
            // The apostrophe in It's is doubled to It''s; splitting on NewLine and dropping empty
            // entries leaves exactly two statements.
            var sql = FileHelper.GetLanguageFromExcelFile(_workbook, "en");
            Assert.Equal(new[]
            {
                "UPDATE translation SET description ='Hello' WHERE TranslationID = 1 AND IsoCode = 'en'",
                "UPDATE translation SET description ='It''s' WHERE TranslationID = 2 AND IsoCode = 'en'",
            }, sql.Split(new[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries));
        }

        [Fact]
        public void SqlCommandsOfTheFifthColumnAreApplied()
        {
            // Sheet "Luecke": a command, a row with no command, a command
            Assert.Throws<NullReferenceException>(() => RunMain(_workbook, "Luecke", "sql"));
            // The command before the empty row was not kept either.
            Assert.Equal("x|y|eins|zwei|drei", Translations());
            // The Sql sheet's commands set the German rows 1 and 2 to Erster and Zweiter.
            RunMain(_workbook, "Sql", "sql");
            Assert.Equal("Erster|Zweiter|eins|zwei|drei", Translations());
        }

        [Fact]
        public void UnknownSheetChangesNothing()
        {
            // An unknown sheet gives an empty string rather than an exception, and Main then shows
            // no form.
            Assert.Equal("", FileHelper.GetSqlCommandsFromExcelFile(_workbook, "fr"));
            RunMain(_workbook, "fr");
            Assert.Equal("x|y|eins|zwei|drei", Translations());
            Assert.Equal(0, _messages);
        }
    }
}
