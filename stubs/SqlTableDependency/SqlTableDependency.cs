// Stand-in for the SqlTableDependency package (not served): the members 012's BoardTaskObserver and
// TaskBoardRepository call. There is no SQL Server Service Broker here; Start polls the table on the
// database that the connection string names (MariaDB, through MySql.Data) and raises OnChanged for
// each inserted, updated or deleted row, found by the key (the first mapping). MariaDB holds no schemas
// inside a database, so the table is read from the connection's own database.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Reflection;
using System.Threading;
using MySql.Data.MySqlClient;
using TableDependency.SqlClient.Base.Enums;
using TableDependency.SqlClient.Base.EventArgs;
using TableDependency.SqlClient.Exceptions;
using TableDependency.SqlClient.SqlMapping;

namespace TableDependency.SqlClient.Base.Enums
{
    public enum ChangeType { None, Delete, Insert, Update }
}

namespace TableDependency.SqlClient.Base.EventArgs
{
    public class RecordChangedEventArgs<T> : System.EventArgs
    {
        public RecordChangedEventArgs(ChangeType changeType, T entity) { ChangeType = changeType; Entity = entity; }
        public ChangeType ChangeType { get; }
        public T Entity { get; }
    }

    public class ErrorEventArgs : System.EventArgs
    {
        public ErrorEventArgs(Exception error) { Error = error; }
        public Exception Error { get; }
        public string Message => Error.Message;
    }
}

namespace TableDependency.SqlClient.Exceptions
{
    /// <summary>Thrown when the database can't deliver change notifications.</summary>
    public class ServiceBrokerNotEnabledException : Exception
    {
        public ServiceBrokerNotEnabledException(string message, Exception inner) : base(message, inner) { }
    }
}

namespace TableDependency.SqlClient.SqlMapping
{
    /// <summary>Maps model properties to column names; a property without a mapping reads the column of its own name.</summary>
    public class ModelToTableMapper<T>
    {
        internal readonly List<KeyValuePair<PropertyInfo, string>> Mappings = new List<KeyValuePair<PropertyInfo, string>>();

        public ModelToTableMapper<T> AddMapping(Expression<Func<T, object>> property, string columnName)
        {
            var body = property.Body is UnaryExpression u ? u.Operand : property.Body;
            Mappings.Add(new KeyValuePair<PropertyInfo, string>((PropertyInfo)((MemberExpression)body).Member, columnName));
            return this;
        }
    }
}

namespace TableDependency.SqlClient
{
    public class SqlTableDependency<T> : IDisposable where T : class
    {
        private readonly string _connectionString;
        private readonly string _tableName;
        private readonly List<KeyValuePair<PropertyInfo, string>> _columns;
        private Dictionary<string, string[]> _snapshot;
        private Timer _timer;
        private int _polling;

        public event EventHandler<RecordChangedEventArgs<T>> OnChanged;
        public event EventHandler<ErrorEventArgs> OnError;

        /// <summary>
        /// schemaName is ignored here, while the real package reads the table from that schema.
        /// </summary>
        public SqlTableDependency(string connectionString, string tableName, string schemaName, ModelToTableMapper<T> mapper)
        {
            _connectionString = connectionString;
            _tableName = tableName;
            _columns = mapper.Mappings.ToList();
            foreach (var p in typeof(T).GetProperties().Where(p => p.CanWrite && _columns.All(c => c.Key.Name != p.Name)))
                _columns.Add(new KeyValuePair<PropertyInfo, string>(p, p.Name));
        }

        /// <summary>Takes the table's present rows as the starting point and polls every second after that.</summary>
        public void Start(int timeOut = 120, int watchDogTimeOut = 180)
        {
            // timeOut and watchDogTimeOut are ignored here, and the exception comes from a failed
            // first read of the table, not from a check of Service Broker as in the real package.
            try { _snapshot = ReadRows(); }
            catch (MySqlException e) { throw new ServiceBrokerNotEnabledException($"Table {_tableName} can't be watched: {e.Message}", e); }
            _timer = new Timer(_ => Poll(), null, 1000, 1000);
        }

        /// <summary>
        /// Only the timer is dropped here; the real package's Stop also removes the objects it
        /// created in the database.
        /// </summary>
        public void Stop() { _timer?.Dispose(); _timer = null; }

        public void Dispose() => Stop();

        private void Poll()
        {
            if (Interlocked.Exchange(ref _polling, 1) == 1) return;
            try
            {
                var rows = ReadRows();
                foreach (var row in rows)
                {
                    if (!_snapshot.TryGetValue(row.Key, out var old)) Raise(ChangeType.Insert, row.Value);
                    else if (!old.SequenceEqual(row.Value)) Raise(ChangeType.Update, row.Value);
                }
                foreach (var row in _snapshot.Where(r => !rows.ContainsKey(r.Key))) Raise(ChangeType.Delete, row.Value);
                _snapshot = rows;
            }
            catch (Exception e) { OnError?.Invoke(this, new ErrorEventArgs(e)); }
            finally { _polling = 0; }
        }

        private void Raise(ChangeType type, string[] values) => OnChanged?.Invoke(this, new RecordChangedEventArgs<T>(type, ToEntity(values)));

        /// <summary>Reads each row's mapped columns as text, keyed by the first mapped column.</summary>
        private Dictionary<string, string[]> ReadRows()
        {
            var rows = new Dictionary<string, string[]>();
            using (var connection = new MySqlConnection(_connectionString))
            using (var command = new MySqlCommand($"SELECT * FROM `{_tableName}`", connection))
            {
                connection.Open();
                using (var reader = command.ExecuteReader())
                {
                    var names = Enumerable.Range(0, reader.FieldCount).Select(reader.GetName).ToList();
                    var ordinals = _columns.Select(c => names.FindIndex(n => string.Equals(n, c.Value, StringComparison.OrdinalIgnoreCase))).ToArray();
                    while (reader.Read())
                    {
                        var values = ordinals.Select(i => i < 0 || reader.IsDBNull(i) ? null : Convert.ToString(reader.GetValue(i), System.Globalization.CultureInfo.InvariantCulture)).ToArray();
                        // Rows are matched by the first column's value, so rows sharing it count
                        // as one and a changed key shows as a Delete plus an Insert; the real
                        // package reports each change as its triggers see it.
                        rows[values[0] ?? ""] = values;
                    }
                }
            }
            return rows;
        }

        private T ToEntity(string[] values)
        {
            var entity = (T)Activator.CreateInstance(typeof(T), true);
            for (var i = 0; i < _columns.Count; i++)
            {
                if (values[i] == null) continue;
                var type = Nullable.GetUnderlyingType(_columns[i].Key.PropertyType) ?? _columns[i].Key.PropertyType;
                object value = type == typeof(Guid) ? Guid.Parse(values[i])
                    : type.IsEnum ? Enum.ToObject(type, long.Parse(values[i]))
                    : type == typeof(bool) ? (object)(values[i] == "1" || values[i] == "True")
                    : Convert.ChangeType(values[i], type, System.Globalization.CultureInfo.InvariantCulture);
                _columns[i].Key.SetValue(entity, value);
            }
            return entity;
        }
    }
}
