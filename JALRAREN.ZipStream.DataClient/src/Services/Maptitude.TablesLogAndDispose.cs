/*
 * Builds DataTable column sets from arrays of field names, and closes the shared _conn connection
 * through the dispose pattern, where the _disposed flag turns repeat calls into no-ops.
 */
#region Usings
using System;
using System.Data;
#endregion

namespace JALRAREN.ZipStream.DataClient.Services
{
    public partial class Maptitude : System.IDisposable
    {
        #region Methods

        DataTable CreateDataTable(object[] fields)
        {
            DataTable table = new DataTable();

            try
            {
                // A non-string element or a repeated name throws, and the empty catch returns the
                // table holding only the columns added before it.
                foreach (string f in fields) { table.Columns.Add(f); }

            }
            catch (Exception ex) { }
            return table;
        }
        DataTable CreateDataTableOLD(object[] fields)
        {
            DataTable table = new DataTable();

            try
            {
                // Names come only from the first element; if that is not an object[], the loop
                // throws and an empty table comes back.
                foreach (string f in fields[0] as object[]) { table.Columns.Add(f); }

            }
            catch (Exception ex) { }
            return table;
        }
        private void LogEvent(string message)
        {
        }

        private void ClearLog()
        {
        }

        #endregion

        #region destructor

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        ~Maptitude()
        {
            Dispose(true);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                if (disposing)
                {
                    // free managed resources
                    try
                    {
                        // Close failures are ignored so _disposed still gets set.
                        _conn.Close();
                    }
                    catch
                    {
                    }
                }
                _disposed = true;
            }
        }

        #endregion

    }
}
