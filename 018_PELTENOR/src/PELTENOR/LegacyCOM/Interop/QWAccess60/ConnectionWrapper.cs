/*
 * Wraps a COM data-file connection and exposes opening and closing files, reading record metadata,
 * filters, views and field values, and saving an edited record with recalculation and a
 * transaction entry. The properties and most methods call EnsureNotDisposed first, and COM objects
 * taken from collections are released right after they are mapped into wrapper types. A typical
 * edit opens the file, moves to a record with SetRecordPointer, and captures the old values with
 * GetValues. It then changes fields with SetValue and calls SaveChanges with those captured
 * values, so the transaction file gets the old values. Dispose closes the file and releases the
 * connection, after which guarded members throw ObjectDisposedException.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using QWaccess60;
using PELTENOR.LegacyCOM.Interop.QWRep60;

namespace PELTENOR.LegacyCOM.Interop.QWAccess60
{
    public class ConnectionWrapper : IDisposable
    {
        /// <summary>
        /// The wrapped COM connection, which Dispose sets to null; all members read it directly, so
        /// it is only usable while _disposed is false.
        /// </summary>
        private QWaccess60.Connection _connection;
        private bool _disposed;

        public ConnectionWrapper()
        {
            _connection = new Connection();
        }

        /// <summary>
        /// The passed connection is adopted as is, and Dispose will close its file and release it
        /// just like one created by the parameterless constructor.
        /// </summary>
        public ConnectionWrapper(Connection connection)
        {
            _connection = connection;
        }

        #region Properties

        public bool CalculateStatistics
        {
            get
            {
                EnsureNotDisposed();
                return _connection.CalcStatistics;
            }
            set
            {
                EnsureNotDisposed();
                _connection.CalcStatistics = value;
            }
        }

        public string Title
        {
            get
            {
                EnsureNotDisposed();
                return Convert.ToString(_connection.Title);
            }
        }

        public int DefaultView
        {
            get
            {
                EnsureNotDisposed();
                return Convert.ToInt32(_connection.DefaultView);
            }
        }

        public int BeginingRecordPosition
        {
            get
            {
                EnsureNotDisposed();
                return Convert.ToInt32(_connection.BegDateRecord);
            }
        }

        public int EndRecordPosition
        {
            get
            {
                EnsureNotDisposed();
                return Convert.ToInt32(_connection.EndDateRecord);
            }
        }

        public bool CurrentRecordIsDeleted
        {
            get
            {
                EnsureNotDisposed();
                return _connection.Deleted;
            }
        }

        private void EnsureNotDisposed()
        {
            if (_disposed)
            {
                throw new ObjectDisposedException("ConnectionWrapper is already disposed");
            }
        }
        #endregion


        #region FILTERS

        public QWFilterEntryWrapper[] CurrentFilters
        {
            get
            {
                EnsureNotDisposed();
                // Each FilterData is mapped and then released inside the loop, and the Filter
                // collection is released after the loop, so no COM reference outlives the call.
                var list = new List<QWFilterEntryWrapper>();
                var filter = _connection.Filter;
                foreach (FilterData filterData in filter)
                {
                    list.Add(QWMapper.ToQWFilterEntryWrapper(filterData));
                    LegacyCOMUtils.SafeReleaseComObject(filterData, nameof(FilterData));
                }

                LegacyCOMUtils.SafeReleaseComObject(filter, nameof(Filter));
                return list.ToArray();
            }
        }

        #endregion


        #region READ DATA RECORD
        /// <summary>
        /// Returns the declared fields of the data file.
        /// </summary>
        /// <returns>An empty array if no fields are declared, otherwise an array of field wrappers.</returns>
        public PELTENOR.LegacyCOM.Interop.QWRep60.QWDataFieldWrapper[] GetVariables()
        {
            EnsureNotDisposed();
            var fields = _connection.Fields;
            // A null or empty Fields collection yields an empty array rather than null, so callers
            // can always iterate the result.
            if (fields == null || fields.Count < 1)
            {
                LegacyCOMUtils.SafeReleaseComObject(fields, nameof(Fields));
                return Array.Empty<QWDataFieldWrapper>();
            }

            var list = new List<QWDataFieldWrapper>();
            foreach (Field field in fields)
            {
                list.Add(QWMapper.ToQWDataFieldWrapper(field));
                LegacyCOMUtils.SafeReleaseComObject(field, nameof(Field));
            }

            LegacyCOMUtils.SafeReleaseComObject(fields, nameof(Fields));
            return list.ToArray();
        }
        #endregion

        #region Open CLOSE FILE
        public void OpenFileReadOnly(string filePath)
        {
            EnsureNotDisposed();
            // The mode is assigned before OpenFile is called; the three open methods differ only
            // in which OpenModes value they set here.
            _connection.OpenMode = OpenModes.FileReadOnly;
            _connection.OpenFile(filePath);
        }
        public void OpenFileForUpdate(string filePath)
        {
            EnsureNotDisposed();
            _connection.OpenMode = OpenModes.FileUpdate;
            _connection.OpenFile(filePath);
        }
        public void CreateNewFile(string filePath)
        {
            EnsureNotDisposed();
            _connection.OpenMode = OpenModes.FileCreate;
            _connection.OpenFile(filePath);
        }

        #endregion

        #region Close FILE
        /// <summary>
        /// Any exception from the COM close is swallowed, but calling this after Dispose still
        /// throws from the disposed check.
        /// </summary>
        public void CloseFile()
        {
            EnsureNotDisposed();
            try
            {
                _connection.CloseFile();
            }
            catch (Exception)
            {
                // Errors while closing are ignored
            }
        }
        #endregion


        #region VIEWS

        /// <summary>
        /// Checks whether a view with the specified name exists in the loaded view directory.
        /// </summary>
        /// <param name="viewName">View name to find. Comparison is case-insensitive.</param>
        /// <returns>True if the view exists; otherwise, false.</returns>
        public bool ViewExists(string viewName)
        {
            EnsureNotDisposed();

            if (string.IsNullOrEmpty(viewName))
            {
                return false;
            }

            // Each call goes through GetApplicationViewNames and GetApplicationViews, so the views
            // directory is reloaded from the file every time.
            return GetApplicationViewNames().Any(v => string.Equals(v, viewName, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Loads and returns the application views defined in the data file.
        /// </summary>
        /// <returns>An empty array if no views are defined, otherwise an array of application views.</returns>
        public QWViewInfoWrapper[] GetApplicationViews()
        {
            EnsureNotDisposed();

            var applicationViewsList = new List<QWViewInfoWrapper>();
            // The directory is loaded before Views is read, so the collection reflects the file as
            // it is now.
            _connection.LoadViewsDirectory();

            var views = _connection.Views;
            if (views.Count < 1)
            {
                LegacyCOMUtils.SafeReleaseComObject(views, nameof(Views));
                return applicationViewsList.ToArray();
            }

            foreach (View view in views)
            {
                applicationViewsList.Add(QWMapper.ToQWViewInfoWrapper(view));
                LegacyCOMUtils.SafeReleaseComObject(view, nameof(View));
            }

            LegacyCOMUtils.SafeReleaseComObject(views, nameof(Views));
            return applicationViewsList.ToArray();
        }

        /// <summary>
        /// Loads and returns the names of the application views defined in the data file.
        /// </summary>
        /// <returns>An empty array if no views are defined, otherwise an array of view names.</returns>
        public string[] GetApplicationViewNames()
        {
            EnsureNotDisposed();

            // Null entries and blank names are dropped, so this array can be shorter than the one
            // GetApplicationViews returns.
            return GetApplicationViews()
                .Where(v => !string.IsNullOrWhiteSpace(v?.Name))
                .Select(v => v.Name)
                .ToArray();
        }

        #endregion



        public bool SetRecordPointer(int recordPointer)
        {
            EnsureNotDisposed();
            // Record positions are 1-based: with RecordCount 10, pointers 0 and 11 return false
            // without reading, and 1 to 10 return LastReadOperationGood after the read.
            if (recordPointer < 1 || recordPointer > _connection.RecordCount)
            {
                return false;
            }

            _connection.GetRecord(recordPointer);
            return _connection.LastReadOperationGood;
        }

        #region Access to FIELDS
        public string GetValue(int variableNo)
        {
            EnsureNotDisposed();
            var fields = _connection.Fields;
            try
            {
                // An out-of-range number returns an empty string here, whereas SetValue throws for
                // the same input.
                if (variableNo < 1 || variableNo > fields.Count)
                {
                    return string.Empty;
                }

                dynamic value = _connection[variableNo];
                return ConvertToLegacyString(value);
            }
            finally
            {
                LegacyCOMUtils.SafeReleaseComObject(fields, nameof(Fields));
            }
        }

        public IReadOnlyDictionary<int, string> GetValues()
        {
            EnsureNotDisposed();
            var fields = _connection.Fields;
            try
            {
                var values = new Dictionary<int, string>();

                // Keys run contiguously from 1 to Fields.Count, which is the shape
                // WriteEditToTransactionFile requires, so this result taken before editing can be
                // passed to SaveChanges as originalValues.
                for (var i = 1; i <= fields.Count; i++)
                {
                    dynamic currentValue = _connection[i];
                    string converted = ConvertToLegacyString(currentValue);
                    values.Add(i, converted);
                }

                return values;
            }
            finally
            {
                LegacyCOMUtils.SafeReleaseComObject(fields, nameof(Fields));
            }
        }


        private static string ConvertToLegacyString(object value)
        {
            // Null and DBNull both become empty; other values use the current culture and are
            // trimmed, so a stored "  12 " comes back as "12".
            if (value == null || value == DBNull.Value)
            {
                return string.Empty;
            }

            var converted = Convert.ToString(value, System.Globalization.CultureInfo.CurrentCulture);
            return converted?.Trim() ?? string.Empty;
        }

        public void SetValue(int variableNo, string value)
        {
            EnsureNotDisposed();
            var fields = _connection.Fields;
            try
            {
                if (variableNo < 1 || variableNo > fields.Count)
                {
                    throw new ArgumentOutOfRangeException(nameof(variableNo), variableNo,
                        $"Variable number must be between 1 and {fields.Count}.");
                }

                // A null value is written as an empty string.
                _connection[variableNo] = value ?? string.Empty;
            }
            finally
            {
                LegacyCOMUtils.SafeReleaseComObject(fields, nameof(Fields));
            }
        }

        #endregion

        /// <summary>
        /// Writes the current record back, recalculates, and returns how many non-deleted records
        /// were written.
        /// </summary>
        public int SaveChanges(QWTransactionInformation transactionInfo, IReadOnlyDictionary<int, string> originalValues)
        {
            EnsureNotDisposed();
            int recordsUpdated = 0;
            // The current position is captured first because the recalculation loop moves the
            // record pointer and it must be restored afterwards.
            var oldPosition = _connection.RecordNo;

            _connection.FlushBuffers = false;
            // Clearing Deleted before the write means the saved record is stored as not deleted.
            _connection.Deleted = false;

            // Date checking is turned on only for this first write of the edited record and
            // switched off before any recalculated writes.
            _connection.CheckDatesBeforeWrite = true;
            _connection.PutRecord(oldPosition);
            _connection.CheckDatesBeforeWrite = false;

            _connection.SetupReCalc(oldPosition);

            // Check whether the recalculations can be confined to the updated record 2 records back - see Access Basic Help about SetupReCalc
            if (_connection.ReCalcMaxBack < 2) // NOTE: ReCalcMaxBack returns 0, 1 or 2 to indicate how recalcuations can be optimised - see Access Basic Help about SetupReCalc
            {
                // In this branch only the edited record is recalculated and written again, and the
                // method returns 1.
                _connection.FlushBuffers = true;
                _connection.ReCalcRecordSlow(oldPosition);
                _connection.PutRecord(oldPosition);

                WriteEditToTransactionFile(transactionInfo, originalValues);

                recordsUpdated += 1;
            }
            else
            {
                // Update the current row, and also subsequent rows that can be affected by the recalc
                int start = oldPosition;
                // With oldPosition 5, RecordCount 8 and record 7 deleted, records 5, 6 and 8 are
                // written and 3 is returned; deleted records are neither written nor counted.
                int end = _connection.RecordCount;

                for (var recordPointer = start; recordPointer <= end; recordPointer++)
                {
                    _connection.GetRecord(recordPointer);
                    if (!_connection.Deleted)
                    {
                        if (recordPointer == start) // Recalc (slow mode) the updated record, and then save it
                        {
                            _connection.ReCalcRecordSlow(recordPointer);
                            _connection.PutRecord(recordPointer);

                            // Only the edited record gets a transaction entry; later records
                            // rewritten by the recalculation do not.
                            WriteEditToTransactionFile(transactionInfo, originalValues);
                        }
                        else
                        {
                            _connection.ReCalcRecord(recordPointer); // Recalc the record, but do not save it.
                            _connection.PutRecord(recordPointer); // This extra Put command to get the modified record data into the file, seems to be required.
                        }

                        recordsUpdated += 1;
                    }
                }

                _connection.FlushBuffers = true;
                // Re-reading the saved position leaves the edited record current after the loop
                // ends on the last record.
                _connection.GetRecord(oldPosition);
            }

            return recordsUpdated;
        }

        private void WriteEditToTransactionFile(QWTransactionInformation transactionInfo, IReadOnlyDictionary<int, string> originalValues)
        {
            EnsureNotDisposed();
            if (originalValues == null)
            {
                throw new ArgumentException("Original values cannot be null.", nameof(originalValues));
            }

            // Max throws on an empty dictionary, so at least one original value is required.
            var maxPosition = originalValues.Keys.Max();
            // The array is 1-based with length maxPosition, so keys 1 to 3 fill indices 1 to 3;
            // keys {1, 3} throw below because 2 is missing.
            var oldValuesArray = Array.CreateInstance(typeof(string), new[] { maxPosition }, new[] { 1 });

            for (var position = 1; position <= maxPosition; position++)
            {
                if (!originalValues.TryGetValue(position, out var originalValue))
                {
                    throw new ArgumentException($"Original value for variable {position} is missing.", nameof(originalValues));
                }

                oldValuesArray.SetValue(originalValue ?? string.Empty, position);
            }

            // The entry is always recorded as an update, with the old values and the transaction
            // information string.
            var actionCode = QWMapper.ToActionCode(QWActionTypes.Update);
            var additionalString = QWMapper.ToTransactionInformationString(transactionInfo);
            _connection.WriteTransactionFile(actionCode, oldValuesArray, additionalString);
        }

        #region IDisposable
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (_disposed)
            {
                return;
            }

            // When disposing is false only the flag is set, and the COM object is left as is.
            if (disposing && _connection != null)
            {
                // Close file to release open-handle
                _connection.CloseFile();

                // Release underlying COM object
                LegacyCOMUtils.SafeReleaseComObject(_connection, nameof(Connection));
                _connection = null;
            }

            _disposed = true;
        }
        #endregion
    }
}
