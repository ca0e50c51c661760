using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SQLite;
using System.IO;
using System.Text;
using JALRAREN.Data.Entities.ZipStream;

namespace JALRAREN.ZipStream.DataClient
{
    ///<summary>
    ///	This client class handles communication to the Zip Stream data service.
    /// You must be a Zip Stream subscriber, in good standing, to use this class.
    /// The only supported object types are sent and received are the objects defined
    /// in the JALRAREN.Data.Entities.ZipStream entities namespace.
    /// <example> 
    /// This sample shows how to get the 78704 zip code from the data service.
    /// <code>
    /// using System;
    /// using System.Collections.Generic;
    /// using System.Linq;
    /// using System.Text;
    /// using JALRAREN.Data.Entities.ZipStream;
    /// 
    /// using (FeedManager service = new FeedManager())
    /// {
    ///     IList<DataFeed> feeds = service.GetDataFeeds();
    ///     IList<DatabaseSetting> settings = service.GetDatabaseSettings();
    ///     DataFeed feed = feeds[0];
    ///     foreach(DataFeed df in feeds)
    ///     {
    ///         if (df.Name == "JALRARENZipCode")
    ///         {
    ///             feed = df;
    ///             break;
    ///         }
    ///     }
    ///     DataParameter dp = new DataParameter(DataParameter.ParameterType.AND);
    ///     dp.Add("ZipCode", "=", "78704", DataParameter.FieldType.StringType);
    ///     IList<AbstractEntity> entityList = service.GetEntities(dp, feed);
    ///     foreach (AbstractEntity ae in entityList)
    ///     {
    ///         ZipCode zc = (ZipCode)ae;
    ///         Console.WriteLine("Zip Code: " + zc.ZipCode);
    ///     }
    /// }
    /// </code>
    /// </example>
    ///</summary>
    public class FeedManager : IDisposable
    {
        private const string _databaseName = "ZalvaRa";
        private const string _databaseExtension = ".db";
        private SQLiteConnection _sqliteConn;
        private string DataFolder { get; set; }

        private string Key
        {
            get 
            {
                string password = "YOUR_DATABASE_PASSWORD";
                return password; 
            }
        }
        //------------------------------------------------------------
        //The methods in this class MUST not be fed sensitive data!!!
        //------------------------------------------------------------

        private bool _disposed = false;
        private IList<DataFeed> _cachedDataFeeds = null;

        //-----------------------------------------------
        //CONSTRUCTOR
        public FeedManager()
        {
            // DataFolder always ends in a backslash, so file names are appended directly, for
            // example ...\JALRARENTechnologies\ZalvaRa\ZalvaRa.db.
            DataFolder = String.Format(@"{0}\{1}\", Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), @"JALRARENTechnologies\ZalvaRa");
            // Pooling is off, so closing a connection releases the file rather than returning it
            // to a pool.
            _sqliteConn = new SQLiteConnection(String.Format(@"Data Source={0}{1};Pooling=false;", DataFolder, _databaseName + _databaseExtension), true);
            // The password is set before Open. The same Key is used for the master file, update
            // files and any file read by GetDatabaseSettingsFromFile.
            _sqliteConn.SetPassword(Key);
            _sqliteConn.Open();
            // Every new instance deletes the shared log file, so the log only holds events written
            // since the most recent construction.
            ClearLog();
            // Runs after Open because it reads the schema, and after ClearLog so the cache-fill
            // entry starts the new log. The list stays cached until GetDataFeeds(true) is called,
            // even when Backup, Restore or UpdateDatabase add or drop tables.
            _cachedDataFeeds = GetDataFeeds();      //cache list of DataFeeds to help with performance
        }

        //METHODS

        ///<summary> For Canada Version - Called by the service to backup US database before converting to Canada version.</summary>
        public void BackupUSDatabase()
        {
            // Each step has its own try, so a failure in one, for example a missing table, skips
            // only that step. The steps do not run in a transaction, and any exception is
            // swallowed.
            try
            {
                //if ZipCode tables exist, back it up...
                using (SQLiteCommand sqlCmd = _sqliteConn.CreateCommand())
                {
                    sqlCmd.CommandText = @"ALTER TABLE JALRARENZipCodePremium RENAME TO JALRARENZipCodePremium_bak;";
                    sqlCmd.ExecuteNonQuery();
                }
            }
            catch (Exception)
            {
                //*** do nothing - tables may not exist... ***
            }
            try
            {
                using (SQLiteCommand sqlCmd = _sqliteConn.CreateCommand())
                {
                    sqlCmd.CommandText = @"ALTER TABLE JALRARENZipCode RENAME TO JALRARENZipCode_bak;";
                    sqlCmd.ExecuteNonQuery();
                }
            }
            catch (Exception)
            {
                //*** do nothing - tables may not exist... ***
            }
            //backup settings table
            try
            {
                using (SQLiteCommand sqlCmd = _sqliteConn.CreateCommand())
                {
                    sqlCmd.CommandText = @"ALTER TABLE Settings RENAME TO Settings_bak;";
                    sqlCmd.ExecuteNonQuery();
                }
            }
            catch (Exception)
            {
                //*** do nothing - tables may not exist... ***
            }
            //create new Settings table
            try
            {
                using (SQLiteCommand sqlCmd = _sqliteConn.CreateCommand())
                {
                    // The new Settings table starts empty with all five columns, so
                    // GetDatabaseSettings reads it through its five-column branch. IsInternational
                    // defaults to 0.
                    sqlCmd.CommandText = @"CREATE TABLE Settings ('DatabaseName' TEXT COLLATE NOCASE, 'VersionNumber' TEXT COLLATE NOCASE, 'PublishedDate' TEXT COLLATE NOCASE, 'IsInternational' INTEGER DEFAULT 0, 'PostalCodeFormat' TEXT COLLATE NOCASE)";
                    sqlCmd.ExecuteNonQuery();
                }
            }
            catch (Exception)
            {
                //*** do nothing - tables may not exist... ***
            }
        }

        ///<summary> For Canada Version - Called by the service to restore US database after canceling conversion to Canada version.</summary>
        public void RestoreUSDatabase()
        {
            //try to drop new Canada database tables
            try
            {
                // All drops run before any rename, because renaming a _bak table onto a name that
                // is still in use would fail and be ignored.
                using (SQLiteCommand sqlCmd = _sqliteConn.CreateCommand())
                {
                    sqlCmd.CommandText = @"DROP TABLE JALRARENZipCode;";
                    sqlCmd.ExecuteNonQuery();
                }
            }
            catch (Exception)
            {
                //*** do nothing - tables may not exist... ***
            }
            try
            {
                using (SQLiteCommand sqlCmd = _sqliteConn.CreateCommand())
                {
                    sqlCmd.CommandText = @"DROP TABLE JALRARENZipCodePremium;";
                    sqlCmd.ExecuteNonQuery();
                }
            }
            catch (Exception)
            {
                //*** do nothing - tables may not exist... ***
            }
            try
            {
                using (SQLiteCommand sqlCmd = _sqliteConn.CreateCommand())
                {
                    sqlCmd.CommandText = @"DROP TABLE Settings;";
                    sqlCmd.ExecuteNonQuery();
                }
            }
            catch (Exception)
            {
                //*** do nothing - tables may not exist... ***
            }
            //rename the backed up US database tables...
            try
            {
                // Without an earlier BackupUSDatabase there are no _bak tables. Each rename then
                // fails and is ignored, leaving the tables dropped above absent.
                using (SQLiteCommand sqlCmd = _sqliteConn.CreateCommand())
                {
                    sqlCmd.CommandText = @"ALTER TABLE JALRARENZipCodePremium_bak RENAME TO JALRARENZipCodePremium;";
                    sqlCmd.ExecuteNonQuery();
                }
            }
            catch (Exception)
            {
                //*** do nothing - tables may not exist... ***
            }
            try
            {
                using (SQLiteCommand sqlCmd = _sqliteConn.CreateCommand())
                {
                    sqlCmd.CommandText = @"ALTER TABLE JALRARENZipCode_bak RENAME TO JALRARENZipCode;";
                    sqlCmd.ExecuteNonQuery();
                }
            }
            catch (Exception)
            {
                //*** do nothing - tables may not exist... ***
            }
            //restore settings so it has to be state/provences
            try
            {
                using (SQLiteCommand sqlCmd = _sqliteConn.CreateCommand())
                {
                    sqlCmd.CommandText = @"ALTER TABLE Settings_bak RENAME TO Settings;";
                    sqlCmd.ExecuteNonQuery();
                }
            }
            catch (Exception)
            {
                //*** do nothing - tables may not exist... ***
            }
        }

        ///<summary>
        /// Called by the service to retrieve all defined data feeds.
        /// <para>  </para>
        /// <example>
        /// <code>
        /// using (FeedManager service = new FeedManager())
        /// {
        ///     IList<DataFeed> feeds = service.GetDataFeeds();
        /// }
        /// </code>
        /// </example>
        /// </summary>
        /// <returns>A generic IList collection with all defined DataFeed entities.</returns>
        public IList<DataFeed> GetDataFeeds(bool refreshCache = false)
        {
            // A cache hit returns the same list instance, so every caller shares it.
            if (!refreshCache && _cachedDataFeeds != null)
            {
                LogEvent("GetDataFeeds: cache results returned");
                return _cachedDataFeeds;
            }
            IList<DataFeed> listDataFeeds = new List<DataFeed>();
            try
            {
                //get all tables in the database:
                DataTable dtTables = _sqliteConn.GetSchema("Tables");
                //look at each table and populate DataFeed entities...
                foreach (DataRow dr in dtTables.Rows)
                {
                    string tableName = dr["TABLE_NAME"].ToString();    //this is the table name

                    // Only a table named exactly Settings, ignoring case, is excluded. Tables such
                    // as Settings_bak or JALRARENZipCode_bak left by BackupUSDatabase are listed
                    // as feeds.
                    if (tableName.ToUpper() != "SETTINGS")  //old settings table...
                    {
                        List<DataField> feedFields = new List<DataField>();
                        using (SQLiteCommand cmd = _sqliteConn.CreateCommand())
                        {
                            cmd.CommandText = String.Format(@"PRAGMA table_info({0});", QuoteIdentifier(tableName));
                            cmd.CommandType = CommandType.Text;
                            DataTable dtFields = new DataTable();
                            using (var reader = cmd.ExecuteReader())
                            {
                                dtFields.Load(reader);
                            }
                            // Fields follow the table's column order as reported by table_info.
                            foreach (DataRow row in dtFields.Rows)
                                feedFields.Add(new DataField(row["name"].ToString()));
                        }
                        listDataFeeds.Add(new DataFeed(tableName, feedFields));
                    }
                }
            }
            catch (Exception ex)
            {
                // On error, the feeds built so far are still cached and returned.
                LogEvent(String.Format("GetDataFeeds Error: {0}", ex.Message));
            }
            LogEvent("GetDataFeeds: non-cache results returned");
            // An empty or partial result is cached too, and later calls return it until
            // refreshCache is true.
            _cachedDataFeeds = listDataFeeds;   //cache these result for future calls
            return listDataFeeds;
        }

        ///<summary>
        /// Called by the service to retrieve all defined database settings.
        /// These settings specify the database name, version number & published date of zip code geo-code data.
        /// <para>  </para>
        /// <example>
        /// <code>
        /// using (FeedManager service = new FeedManager())
        /// {
        ///     IList<DatabaseSetting> databaseSettings = service.GetDatabaseSettings();
        /// }
        /// </code>
        /// </example>
        /// </summary>
        /// <returns>A generic IList collection with the defined database setting(s).</returns>
        public IList<DatabaseSetting> GetDatabaseSettings()
        {
            IList<DatabaseSetting> listDatabaseSettings = new List<DatabaseSetting>();
            try
            {
                using (SQLiteCommand cmd = _sqliteConn.CreateCommand())
                {
                    cmd.CommandText = "SELECT * FROM Settings";
                    cmd.CommandType = CommandType.Text;
                    DataTable dtSettings = new DataTable();
                    using (var reader = cmd.ExecuteReader())
                    {
                        dtSettings.Load(reader);
                    }
                    // The column count tells the Settings schema apart. Three columns lack
                    // IsInternational and PostalCodeFormat, four lack PostalCodeFormat, and
                    // missing values become false and "". Five or more are read by position, so
                    // the first five columns must stay in this order.
                    foreach (DataRow row in dtSettings.Rows)
                        if (dtSettings.Columns.Count == 3)
                            listDatabaseSettings.Add(new DatabaseSetting(row[0].ToString(), row[1].ToString(), row[2].ToString(), false, ""));
                        else if (dtSettings.Columns.Count == 4)
                            listDatabaseSettings.Add(new DatabaseSetting(row[0].ToString(), row[1].ToString(), row[2].ToString(), Convert.ToBoolean(row[3]), ""));
                        else
                            listDatabaseSettings.Add(new DatabaseSetting(row[0].ToString(), row[1].ToString(), row[2].ToString(), Convert.ToBoolean(row[3]), row[4].ToString()));
                }
            }
            catch (Exception ex)
            {
                // Errors are only logged. The caller gets whatever rows were read before the
                // failure, possibly none.
                LogEvent(String.Format("GetDatabaseSettings Error: {0}", ex.Message));
            }
            LogEvent("GetDatabaseSettings: settings returned");
            return listDatabaseSettings;
        }

        ///<summary>
        /// Called by the service to retrieve the database settings from a specified file.
        /// <para>  </para>
        /// <example>
        /// <code>
        /// using (FeedManager service = new FeedManager())
        /// {
        ///     IList<DatabaseSetting> databaseSettings = service.GetDatabaseSettingsFromFile("filePath");
        /// }
        /// </code>
        /// </example>
        /// </summary>
        /// <returns>A generic IList collection with the defined database setting(s).</returns>
        public IList<DatabaseSetting> GetDatabaseSettingsFromFile(string filePath)
        {
            // Applies the same column-count rules as GetDatabaseSettings to another file opened
            // with Key. A wrong path, wrong key or missing Settings table all give an empty list,
            // and nothing is logged.
            IList<DatabaseSetting> listDatabaseSettings = new List<DatabaseSetting>();
            try
            {
                using (SQLiteConnection sqliteConn = new SQLiteConnection(String.Format(@"Data Source={0};Pooling=false;", filePath), true))
                {
                    sqliteConn.SetPassword(Key);
                    sqliteConn.Open();
                    using (SQLiteCommand cmd = sqliteConn.CreateCommand())
                    {
                        cmd.CommandText = "SELECT * FROM Settings";
                        cmd.CommandType = CommandType.Text;
                        DataTable dtSettings = new DataTable();
                        using (var reader = cmd.ExecuteReader())
                        {
                            dtSettings.Load(reader);
                        }
                        foreach (DataRow row in dtSettings.Rows)
                            if (dtSettings.Columns.Count == 3)
                                listDatabaseSettings.Add(new DatabaseSetting(row[0].ToString(), row[1].ToString(), row[2].ToString(), false, ""));
                            else if (dtSettings.Columns.Count == 4)
                                listDatabaseSettings.Add(new DatabaseSetting(row[0].ToString(), row[1].ToString(), row[2].ToString(), Convert.ToBoolean(row[3]), ""));
                            else
                                listDatabaseSettings.Add(new DatabaseSetting(row[0].ToString(), row[1].ToString(), row[2].ToString(), Convert.ToBoolean(row[3]), row[4].ToString()));
                    }
                }
            }
            catch (Exception) { }
            return listDatabaseSettings;
        }

        ///<summary>Returns a DataTable object of the requested data.</summary>
        public DataTable ExecuteSql(string sql)
        {
            // The SQL text runs exactly as passed on the master connection. On error the empty
            // DataTable is returned, so a failure and an empty result look the same except in the
            // log.
            DataTable data = new DataTable();
            try
            {
                // Each request is logged before it runs, so a failing statement still appears in
                // the log.
                LogEvent(String.Format("Data Request: {0}", sql));
                using (SQLiteCommand cmd = _sqliteConn.CreateCommand())
                {
                    cmd.CommandText = sql;
                    cmd.CommandType = CommandType.Text;
                    using (var reader = cmd.ExecuteReader())
                    {
                        data.Load(reader);
                    }
                    if (data != null)
                        data.TableName = "ResponseData";
                }
            }
            catch (Exception ex)
            {
                LogEvent(String.Format("ExecuteSql Error: {0}", ex.Message));
            }
            return data;
        }

        ///<summary>Method called by the service to update the local database with update from a download file.</summary>
        public void UpdateDatabase(Action<int, string> progress, DatabaseUpdate databaseUpdate)
        {
            //NOTE: the resulting 'package' has it's own data folder (it's own database) and needs to relocate that folder into the ZipStreamData folder.
            //      The onscreen package update then calls the ZipStreamService to update the database.

            //compare table schema and update structure in the ZipStream_Data database... update database structure if necessary...
            //1: Query the schema of the SQLite database update passed...
            DataTable dtStructure;
            string primaryKey;
            StringBuilder sb;
            string[] restrictions = { null, null, null, "TABLE" };
            // The update file must sit in DataFolder. It is opened with the same Key as the master
            // file.
            SQLiteConnection sqliteConn = new SQLiteConnection(String.Format(@"Data Source={0}{1};Pooling=false;", DataFolder, databaseUpdate.FileName), true);
            sqliteConn.SetPassword(Key);
            sqliteConn.Open();
            //separate connection to the master database file
            SQLiteConnection masterConn = new SQLiteConnection(String.Format(@"Data Source={0}{1};Pooling=false;", DataFolder, _databaseName + _databaseExtension), true);
            // A second connection to the master file is used instead of _sqliteConn.
            // _cachedDataFeeds is not refreshed by this method, so call GetDataFeeds(true)
            // afterwards to see the replaced tables.
            masterConn.SetPassword(Key);
            masterConn.Open();
            DataTable dtTables = sqliteConn.GetSchema("Tables", restrictions);
            foreach (DataRow dr in dtTables.Rows)
            {
                string tableName = dr["TABLE_NAME"].ToString();    //this is the table name

                // Settings is not replaced like the data tables; it is merged row by row after
                // this loop.
                if (tableName.ToUpper() != "SETTINGS")  //Settings table is handled seperately...
                {
                    progress(0, String.Format("Preparing {0} update.  Please wait......", tableName));
                    //delete the table in the master database if present...
                    try
                    {
                        using (SQLiteCommand cmd = masterConn.CreateCommand())
                        {
                            // Each table in the update replaces its master counterpart outright. A
                            // failed drop, for instance because the table is not there yet, is
                            // ignored.
                            cmd.CommandText = String.Format(@"DROP TABLE {0};", QuoteIdentifier(tableName));
                            cmd.ExecuteNonQuery();
                        }
                    }
                    catch { }
                    //get the original table schema from the update
                    dtStructure = new DataTable();
                    primaryKey = "";
                    progress(25, String.Format("{0} database update processing.  Please wait......", tableName));
                    sb = new StringBuilder();
                    sb.Append(String.Format("CREATE TABLE {0} (", QuoteIdentifier(tableName)));
                    using (SQLiteCommand cmd = sqliteConn.CreateCommand())
                    {
                        // WHERE 1 = 0 returns no rows, only the column metadata needed to build
                        // the CREATE statement.
                        cmd.CommandText = String.Format("SELECT * FROM {0} WHERE 1 = 0", QuoteIdentifier(tableName));
                        cmd.CommandType = CommandType.Text;
                        using (var reader = cmd.ExecuteReader())
                        {
                            using (DataTable schemaTable = reader.GetSchemaTable())
                            {
                                int columnCount = 1;
                                foreach (DataRow schemaRow in schemaTable.Rows)
                                {
                                    // The first column of the update table becomes the indexed
                                    // column. Every column is recreated as TEXT COLLATE NOCASE
                                    // whatever its type in the update, so comparisons ignore case.
                                    // For example, columns ZipCode, City give CREATE TABLE "T"
                                    // ("ZipCode" TEXT COLLATE NOCASE, "City" TEXT COLLATE NOCASE)
                                    // and index "T_idx" on ZipCode.
                                    if (columnCount == 1)
                                    {
                                        primaryKey = schemaRow["ColumnName"].ToString();
                                        columnCount++;
                                    }
                                    sb.Append(QuoteIdentifier(schemaRow["ColumnName"].ToString()) + " " + "TEXT COLLATE NOCASE, ");
                                }
                            }
                        }
                    }
                    // Removes the trailing ", " left after the last column definition.
                    sb.Remove(sb.Length - 2, 2);
                    sb.Append(")");
                    //add the table to the master database...
                    progress(50, String.Format("{0} database update processing.  Please wait......", tableName));
                    try
                    {
                        using (SQLiteCommand cmd = masterConn.CreateCommand())
                        {

                            cmd.CommandText = sb.ToString();
                            cmd.ExecuteNonQuery();
                            // The index name is the table name plus "_idx". It is not a unique
                            // index, so duplicate values in the first column are allowed.
                            cmd.CommandText = String.Format(@"CREATE INDEX {0} ON {1} ({2})", QuoteIdentifier(tableName + "_idx"), QuoteIdentifier(tableName), QuoteIdentifier(primaryKey));
                            cmd.ExecuteNonQuery();
                        }
                    }
                    catch (Exception) { }//table is already created so do nothing....
                    //insert the table data into the master database...
                    progress(75, String.Format("{0} database update processing.  Please wait......", tableName));
                    try
                    {
                        using (SQLiteCommand cmd = masterConn.CreateCommand())
                        {
                            cmd.CommandText = "ATTACH DATABASE @fileName as UPDATE1;";
                            cmd.Parameters.AddWithValue("@fileName", Path.GetFullPath(DataFolder + databaseUpdate.FileName));
                            cmd.ExecuteNonQuery();
                        }
                        using (SQLiteCommand cmd = masterConn.CreateCommand())
                        {
                            // INSERT ... SELECT * copies by column position, not by name. It
                            // relies on the table created above having the update's columns in the
                            // same order.
                            cmd.CommandText = String.Format("INSERT INTO {0} SELECT * FROM UPDATE1.{0};", QuoteIdentifier(tableName));
                            cmd.ExecuteNonQuery();
                        }
                        using (SQLiteCommand cmd = masterConn.CreateCommand())
                        {
                            cmd.CommandText = "DETACH DATABASE UPDATE1;";
                            cmd.ExecuteNonQuery();
                        }
                        // Progress reaches 100 only when the attach, copy and detach all succeed.
                        // On failure that table's progress stops at 75 without any report.
                        progress(100, String.Format("{0} database update complete.", tableName));
                    }
                    catch (Exception)
                    {
                        try
                        {
                            using (SQLiteCommand cmd = masterConn.CreateCommand())
                            {
                                cmd.CommandText = "DETACH DATABASE UPDATE1;";
                                cmd.ExecuteNonQuery();
                            }
                        }
                        catch { }
                    }
                }
            }
            //insert the database update settings...
            progress(0, "Setting database version details.  Please wait.....");
            DatabaseSetting databaseSetting = null;
            using (SQLiteCommand cmd = masterConn.CreateCommand())
            {
                cmd.CommandText = "SELECT * FROM Settings LIMIT 1";
                cmd.CommandType = CommandType.Text;
                DataTable dtSetting = new DataTable();
                using (var reader = cmd.ExecuteReader())
                {
                    dtSetting.Load(reader);
                }
                // The master Settings table is widened to five columns before the new row goes in,
                // because the INSERT below always supplies five values.
                if (dtSetting.Columns.Count == 3) //no IsInternational or PostalCodeFormat...
                {
                    cmd.CommandText = "ALTER TABLE Settings ADD IsInternational INTEGER DEFAULT 0;";
                    cmd.CommandType = CommandType.Text;
                    cmd.ExecuteNonQuery();
                    cmd.CommandText = "ALTER TABLE Settings ADD PostalCodeFormat TEXT COLLATE NOCASE;";
                    cmd.CommandType = CommandType.Text;
                    cmd.ExecuteNonQuery();
                }
                // This is a separate if rather than an else. dtSetting is not reloaded after the
                // first ALTER, so a three-column table still reports three columns here and does
                // not get PostalCodeFormat added twice.
                if (dtSetting.Columns.Count == 4) //no PostalCodeFormat...
                {
                    cmd.CommandText = "ALTER TABLE Settings ADD PostalCodeFormat TEXT COLLATE NOCASE;";
                    cmd.CommandType = CommandType.Text;
                    cmd.ExecuteNonQuery();
                }
                dtSetting.Dispose();
            }
            // The description is compared case-insensitively.
            if (databaseUpdate.FileDescription.ToUpper() == "APPLICATION DATABASE")
            {
                try
                {
                    //In this case remove the IsInternational records.
                    using (SQLiteCommand cmd = masterConn.CreateCommand())
                    {
                        cmd.CommandText = "DELETE FROM Settings WHERE IsInternational = 1";
                        cmd.ExecuteNonQuery();
                    }
                }
                catch { }
            }
            // The new setting comes from the first row of the update file's Settings table, read
            // with the same column-count rules as GetDatabaseSettings. An empty Settings table
            // makes Rows[0] throw here, after the data tables have already been merged.
            using (SQLiteCommand cmd = sqliteConn.CreateCommand())
            {
                cmd.CommandText = "SELECT * FROM Settings LIMIT 1";
                cmd.CommandType = CommandType.Text;
                DataTable dtSetting = new DataTable();
                using (var reader = cmd.ExecuteReader())
                {
                    dtSetting.Load(reader);
                }
                if (dtSetting.Columns.Count == 3)
                    databaseSetting = new DatabaseSetting(dtSetting.Rows[0][0].ToString(), dtSetting.Rows[0][1].ToString(), dtSetting.Rows[0][2].ToString(), false, "");
                else if (dtSetting.Columns.Count == 4)
                    databaseSetting = new DatabaseSetting(dtSetting.Rows[0][0].ToString(), dtSetting.Rows[0][1].ToString(), dtSetting.Rows[0][2].ToString(), Convert.ToBoolean(dtSetting.Rows[0][3]), "");
                else
                    databaseSetting = new DatabaseSetting(dtSetting.Rows[0][0].ToString(), dtSetting.Rows[0][1].ToString(), dtSetting.Rows[0][2].ToString(), Convert.ToBoolean(dtSetting.Rows[0][3]), dtSetting.Rows[0][4].ToString());
                dtSetting.Dispose();
            }
            //update this machine
            using (SQLiteCommand cmd = masterConn.CreateCommand())
            {
                try
                {
                    // International rows are cleared on every update before the new row is added.
                    // Basic and premium also remove the demo, basic and premium rows, so the
                    // master keeps one US tier row. Any other name replaces only the row with that
                    // same name.
                    cmd.CommandText = "DELETE FROM Settings WHERE IsInternational = 1";
                    cmd.ExecuteNonQuery();
                    if (databaseSetting.DatabaseName.ToUpper().Equals("BASIC") || databaseSetting.DatabaseName.ToUpper().Equals("PREMIUM"))
                    {
                        cmd.CommandText = "DELETE FROM Settings WHERE DatabaseName = 'demo'";
                        cmd.ExecuteNonQuery();
                        cmd.CommandText = "DELETE FROM Settings WHERE DatabaseName = 'basic'";
                        cmd.ExecuteNonQuery();
                        cmd.CommandText = "DELETE FROM Settings WHERE DatabaseName = 'premium'";
                        cmd.ExecuteNonQuery();
                    }
                    else
                    {
                        cmd.CommandText = "DELETE FROM Settings WHERE DatabaseName = @databaseName";
                        cmd.Parameters.AddWithValue("@databaseName", databaseSetting.DatabaseName);
                        cmd.ExecuteNonQuery();
                    }
                }
                catch { }
                // @databaseName may already be bound by the delete above, so the parameters are
                // cleared before binding the five INSERT values.
                cmd.Parameters.Clear();
                cmd.CommandText = "INSERT INTO Settings VALUES (@databaseName, @versionNumber, @publishedDate, @isInternational, @postalCodeFormat)";
                cmd.Parameters.AddWithValue("@databaseName", databaseSetting.DatabaseName);
                cmd.Parameters.AddWithValue("@versionNumber", databaseSetting.VersionNumber);
                cmd.Parameters.AddWithValue("@publishedDate", databaseSetting.PublishedDate);
                // IsInternational is stored as the integer 0 or 1.
                cmd.Parameters.AddWithValue("@isInternational", Convert.ToInt32(databaseSetting.IsInternational));
                cmd.Parameters.AddWithValue("@postalCodeFormat", databaseSetting.PostalCodeFormat);
                cmd.ExecuteNonQuery();
            }
            //done!
            sqliteConn.Close();
            sqliteConn.Dispose();
            masterConn.Close();
            masterConn.Dispose();
            GC.Collect();
        }

        ///<summary>For Canada Version - Called by the service to remove a Canada demo.</summary>
        public void RemoveCanadianDemo()
        {
            //try to delete the Canadian Settings entry in the settings table
            try
            {
                // Each step has its own try, so a missing Settings row or a missing JALRARENCanada
                // table does not stop the other step.
                using (SQLiteCommand cmd = _sqliteConn.CreateCommand())
                {
                    cmd.CommandText = @"DELETE FROM Settings WHERE DatabaseName = 'Canadian';";
                    cmd.CommandType = CommandType.Text;
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception)
            {
                //*** do nothing - tables may not exist... ***
            }
            //try to drop Canadian Demo database tables
            try
            {
                using (SQLiteCommand cmd = _sqliteConn.CreateCommand())
                {
                    cmd.CommandText = @"DROP TABLE JALRARENCanada;";
                    cmd.CommandType = CommandType.Text;
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception)
            {
                //*** do nothing - tables may not exist... ***
            }
        }

        /// <summary>
        /// Wraps the name in double quotes and doubles any embedded quote, for example my"tab
        /// becomes "my""tab".
        /// </summary>
        private static string QuoteIdentifier(string name)
        {
            return "\"" + name.Replace("\"", "\"\"") + "\"";
        }

        //Private logging method
        //THIS METHOD IS NOT TO BE USED BY ANY OTHER ASSEMBLY, IT IS FOR PRIVATE USE BY THE CLASS ONLY.
        private void LogEvent(string message)
        {
            // Opens, appends one line and closes the file on every call, so entries are flushed
            // right away.
            using (StreamWriter sw = new StreamWriter(String.Format(@"{0}\{1}", DataFolder, "ZalvaRaService.log"), true))
            {
                sw.WriteLine(message);
            }
        }
        private void ClearLog()
        {
            try
            {
                // File.Delete does not throw when the file is absent; any other failure, such as a
                // locked file, is ignored.
                System.IO.File.Delete(String.Format(@"{0}\{1}", DataFolder, "ZalvaRaService.log"));
            }
            catch { }
        }

        //-----------DISPOSE---------------
        /// <summary>
        /// Public implementation of Dispose pattern callable by consumers.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        /// <summary>
        /// Protects destructor against being called twice.
        /// </summary>
        ~FeedManager()
        {
            Dispose(true);
        }
        /// <summary>
        /// Protected implementation of Dispose pattern.
        /// </summary>
        /// <param name="disposing">call <see cref="Dispose"/> only once.</param>
        protected virtual void Dispose(bool disposing)
        {
            // _disposed keeps the connection from being closed and disposed a second time.
            if (!_disposed)
            {
                if (disposing)
                {
                    try
                    {
                        _sqliteConn.Close();
                        _sqliteConn.Dispose();
                        // Clearing the cache means a disposed instance never hands out the old
                        // feed list.
                        _cachedDataFeeds = null;
                    }
                    catch { }
                }
                _disposed = true;
            }
        }
    }
}
