/*
 * Runs SQL text passed as the first command-line argument against the VistaDB file
 * SELDAVIKSensorDatabase.vdb5 in the current directory. Update checks the argument, and
 * UpdateLanguages opens a connection through CreateDbConnection and runs the whole text as one
 * command inside a transaction. On success it commits and shows a message box. On any failure it
 * rolls back and throws a DataException.
 */
using System;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Windows.Forms;
using VistaDB.Provider;

namespace Seldavik.Api.SensorDB.CommandLineClient
{
    public class UpdateLanguageTranslations
    {

        #region Helpers

        /// <summary>
        /// Static class for DAL Constants.
        /// </summary>
        internal static class DalConstants
        {
            /// <summary>
            /// Vista DB 5 provider invariant name
            /// </summary>
            internal const string VistadbProviderInvariantName = "System.Data.VistaDB5";

            /// <summary>
            /// Constant to add for non translated words in database.
            /// </summary>
            internal const string NotTranslated = "[NOT TRANSLATED]";
        }

        /// <summary>
        /// Create database connection
        /// </summary>
        /// <param name="connectionString">Connection string</param>
        /// <param name="providerInvariantName">provider invariant</param>
        /// <returns></returns>
        private static DbConnection CreateDbConnection(string connectionString, string providerInvariantName)
        {
            DbConnection conn;
            try
            {
                // The name is compared without regard to case, so the VistaDB factory instance is
                // used directly and needs no registration. Any other name goes through
                // DbProviderFactories, which throws for an unregistered provider; that error is
                // wrapped below.
                DbProviderFactory factory = providerInvariantName.ToLower().Equals(DalConstants.VistadbProviderInvariantName.ToLower()) ? VistaDBProviderFactory.Instance : DbProviderFactories.GetFactory(providerInvariantName);
                conn = factory.CreateConnection();
                // If the factory returns null, null is returned, and the Open call in
                // UpdateLanguages then fails into its catch block.
                if (conn != null)
                {
                    conn.ConnectionString = connectionString;
                }
            }
            catch (Exception exception)
            {
                throw new DataException(string.Format("Cannot create db connection for provider {0}", providerInvariantName), exception);
            }
            return conn;
        }

        /// <summary>
        /// Update languages
        /// </summary>
        /// <param name="sqlCommand"></param>
        /// <returns></returns>
        private static void UpdateLanguages(string sqlCommand)
        {
            DbConnection connection = null;
            DbTransaction transaction = null;
            try
            {
                // The database file is looked up in the process's current directory, not the
                // executable's folder, and is opened in non-exclusive read-write mode.
                connection = CreateDbConnection(@"Data Source=" + Path.Combine(Directory.GetCurrentDirectory(), "SELDAVIKSensorDatabase.vdb5") + ";Pooling=true;Open Mode=NonExclusiveReadWrite;", DalConstants.VistadbProviderInvariantName);
                connection.Open();
                // The whole command text runs in one transaction, so either all of its statements
                // commit or none do.
                transaction = connection.BeginTransaction();

                using (DbCommand procCommand = connection.CreateCommand())
                {
                    // The command is enlisted in the transaction so Commit and Rollback cover its
                    // changes.
                    procCommand.Transaction = transaction;
                    procCommand.CommandText = sqlCommand;
                    // ExecuteNonQuery runs the entire argument as one command, even when it spans
                    // several lines.
                    procCommand.ExecuteNonQuery();
                }
                transaction.Commit();
                MessageBox.Show("Database updated successfully!", @"Database update", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            catch (Exception exception)
            {
                if (transaction != null)
                {
                    // transaction is null when the failure came before BeginTransaction, such as a
                    // failed Open, so there is nothing to roll back.
                    transaction.Rollback();
                }
                // The message embeds the full text of the caught exception, stack trace included,
                // and no inner exception is set.
                throw new DataException(string.Format("Error updating language {0}", exception));
            }
            finally
            {
                // Cleanup runs after the commit or rollback, on success and failure alike, and
                // each object is checked for null because any earlier step may have thrown.
                if (transaction != null)
                {
                    transaction.Dispose();
                }
                if (connection != null)
                {
                    connection.Close();
                }
                if (connection != null)
                {
                    connection.Dispose();
                }
            }
        }

        #endregion

        public static void Update(string[] args)
        {
            // A null, empty or whitespace-only first argument does nothing; any arguments after
            // the first are ignored.
            if (args != null && args.Length > 0 && !string.IsNullOrWhiteSpace(args[0]))
            {
                // update database with the given SQL
                UpdateLanguages(args[0]);
            }
        }
    }
}
