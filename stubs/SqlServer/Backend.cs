// Part of the SQL Server stand-in (Program.cs): runs the translated steps of a batch or of an
// sp_executesql call on MariaDB and turns what comes back into TDS tokens.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using MySqlConnector;

namespace SqlServerStandIn
{
    internal sealed class Backend : IDisposable
    {
        /// <summary>SQL Server's numbers for the MariaDB errors that have one.</summary>
        private static readonly Dictionary<int, int> ErrorNumbers = new Dictionary<int, int>
        {
            [1064] = 102, [1146] = 208, [1054] = 207, [1062] = 2627, [1451] = 547, [1452] = 547, [1049] = 911,
        };

        private readonly Settings _settings;
        private readonly MySqlConnection _db;

        private sealed class Outcome
        {
            public ResultSet Result;
            public long Rows = -1;
        }

        public Backend(Settings settings, string database)
        {
            _settings = settings;
            _db = Open(settings, database);
        }

        private static MySqlConnection Open(Settings settings, string database)
        {
            var db = new MySqlConnection(new MySqlConnectionStringBuilder
            {
                Server = "127.0.0.1",
                Port = uint.Parse(settings.MariaDbPort),
                UserID = settings.MariaDbUser,
                Password = settings.MariaDbPassword,
                Database = database,
                SslMode = MySqlSslMode.None,
                AllowUserVariables = true,
                ConvertZeroDateTime = true,
            }.ConnectionString);
            db.Open();
            // T-SQL strings know no backslash escapes.
            Execute(db, "SET SESSION sql_mode = CONCAT(@@sql_mode, ',NO_BACKSLASH_ESCAPES')");
            return db;
        }

        private static void Execute(MySqlConnection db, string sql, params MySqlParameter[] parameters)
        {
            using (var command = new MySqlCommand(sql, db))
            {
                command.Parameters.AddRange(parameters);
                command.ExecuteNonQuery();
            }
        }

        /// <summary>The stand-in's own table behind sys.databases, with the broker flag of each database.</summary>
        public static void PrepareOwnTables(Settings settings)
        {
            using (var db = Open(settings, ""))
            {
                Execute(db, $"CREATE DATABASE IF NOT EXISTS {Translator.OwnDatabase}");
                Execute(db, $"CREATE TABLE IF NOT EXISTS {Translator.OwnDatabase}.databases (name VARCHAR(128) PRIMARY KEY, is_broker_enabled BOOLEAN NOT NULL DEFAULT FALSE)");
            }
        }

        public void Dispose() => _db.Dispose();

        public byte[] RunBatch(string sql) => Run(sql, new List<KeyValuePair<string, object>>(), false);

        public byte[] RunRpc(byte[] payload)
        {
            List<KeyValuePair<string, object>> parameters;
            string procedure;
            try
            {
                parameters = Tds.ReadRpc(payload, out procedure);
            }
            catch (NotSupportedException ex)
            {
                return new TdsWriter().Error(40000, 16, ex.Message).Done(0x0002, 0, 0, 0xFE).ToArray();
            }
            // Any procedure but sp_executesql gets error 2812 in this stub, while SQL Server runs
            // any stored procedure that the login may execute.
            if (!procedure.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
                return new TdsWriter().Error(2812, 16, $"Could not find stored procedure '{procedure}'.").Done(0x0002, 0, 0, 0xFE).ToArray();
            // The second sp_executesql parameter, the declaration list, is skipped and never read
            // here, so values keep the types they were sent with. SQL Server checks the values
            // against those declarations and converts them.
            return Run((string)parameters[0].Value, parameters.Skip(2).ToList(), true);
        }

        private byte[] Run(string sql, List<KeyValuePair<string, object>> parameters, bool rpc)
        {
            var outcomes = new List<Outcome>();
            var writer = new TdsWriter();
            var failed = false;
            try
            {
                foreach (var step in Translator.Translate(sql)) outcomes.AddRange(Execute(step, parameters));
            }
            catch (MySqlException ex)
            {
                // A MariaDB error with no entry in ErrorNumbers keeps its MariaDB number here, so
                // a client may see a number that SQL Server does not use for that error.
                failed = Fail(writer, outcomes, rpc, ErrorNumbers.TryGetValue(ex.Number, out var number) ? number : ex.Number, ex.Message);
            }
            catch (StandInError ex)
            {
                failed = Fail(writer, outcomes, rpc, ex.Number, ex.Message);
            }
            catch (NotSupportedException ex)
            {
                failed = Fail(writer, outcomes, rpc, 102, ex.Message);
            }
            if (failed) return writer.Done(0x0002, 0, 0, rpc ? (byte)0xFE : (byte)0xFD).ToArray();
            WriteOutcomes(writer, outcomes, rpc, true);
            if (rpc) writer.ReturnStatus(0).Done(0, 0, 0, 0xFE);
            else if (outcomes.Count == 0) writer.Done(0, 0, 0);
            return writer.ToArray();
        }

        private static bool Fail(TdsWriter writer, List<Outcome> outcomes, bool rpc, int number, string message)
        {
            WriteOutcomes(writer, outcomes, rpc, false);
            writer.Error(number, 16, message);
            return true;
        }

        /// <summary>A DONE token per statement (DONEINPROC inside a procedure); the last ends the batch.</summary>
        private static void WriteOutcomes(TdsWriter writer, List<Outcome> outcomes, bool rpc, bool endsBatch)
        {
            var token = rpc ? (byte)0xFF : (byte)0xFD;
            for (var i = 0; i < outcomes.Count; i++)
            {
                var outcome = outcomes[i];
                var status = (ushort)(rpc || !endsBatch || i < outcomes.Count - 1 ? 0x0001 : 0);
                if (outcome.Result != null) writer.Results(outcome.Result).Done((ushort)(status | 0x0010), 0xC1, outcome.Result.Rows.Count, token);
                else if (outcome.Rows >= 0) writer.Done((ushort)(status | 0x0010), 0xC5, outcome.Rows, token);
                else writer.Done(status, 0, 0, token);
            }
        }

        private IEnumerable<Outcome> Execute(Step step, List<KeyValuePair<string, object>> parameters)
        {
            switch (step.Kind)
            {
                case StepKind.Broker:
                    {
                        var name = Resolve(step.Database, parameters);
                        RequireDatabase(name, 5011, $"User does not have permission to alter database '{name}', the database does not exist, or the database is not in a state that allows access checks.");
                        // Only the flag shown through sys.databases changes in this stub, and no
                        // message broker runs behind it, unlike SQL Server's Service Broker.
                        Execute(_db, $"INSERT INTO {Translator.OwnDatabase}.databases (name, is_broker_enabled) VALUES (@name, @enabled) ON DUPLICATE KEY UPDATE is_broker_enabled = @enabled",
                            new MySqlParameter("@name", name), new MySqlParameter("@enabled", step.Enable));
                        return new[] { new Outcome() };
                    }
                case StepKind.Backup:
                    {
                        var name = Resolve(step.Database, parameters);
                        RequireDatabase(name, 911, $"Database '{name}' does not exist. Make sure that the name is entered correctly.");
                        Backup(name, Resolve(step.File, parameters));
                        return new[] { new Outcome() };
                    }
                default:
                    // Synced before a read of sys.databases and after CREATE/DROP DATABASE, so a
                    // dropped database takes its broker flag with it.
                    if (step.UsesSysDatabases) SyncDatabases();
                    var outcomes = Query(step.Sql, parameters);
                    if (step.UsesSysDatabases) SyncDatabases();
                    return outcomes;
            }
        }

        private void SyncDatabases()
        {
            Execute(_db, $"INSERT IGNORE INTO {Translator.OwnDatabase}.databases (name) SELECT SCHEMA_NAME FROM information_schema.SCHEMATA");
            Execute(_db, $"DELETE FROM {Translator.OwnDatabase}.databases WHERE name NOT IN (SELECT SCHEMA_NAME FROM information_schema.SCHEMATA)");
        }

        private List<Outcome> Query(string sql, List<KeyValuePair<string, object>> parameters)
        {
            var outcomes = new List<Outcome>();
            using (var command = new MySqlCommand(sql, _db))
            {
                foreach (var parameter in parameters)
                    command.Parameters.AddWithValue(parameter.Key.StartsWith("@") ? parameter.Key : "@" + parameter.Key, parameter.Value);
                using (var reader = command.ExecuteReader())
                {
                    do
                    {
                        if (reader.FieldCount == 0) continue;
                        var result = new ResultSet
                        {
                            Names = Enumerable.Range(0, reader.FieldCount).Select(reader.GetName).ToArray(),
                            Types = Enumerable.Range(0, reader.FieldCount).Select(reader.GetFieldType).ToArray(),
                        };
                        while (reader.Read())
                        {
                            var row = new object[reader.FieldCount];
                            reader.GetValues(row);
                            result.Rows.Add(row);
                        }
                        outcomes.Add(new Outcome { Result = result });
                    } while (reader.NextResult());
                    if (outcomes.Count == 0) outcomes.Add(new Outcome { Rows = reader.RecordsAffected });
                }
            }
            return outcomes;
        }

        /// <summary>The value of a name, a string or a parameter in a statement the stand-in carries out itself.</summary>
        private static string Resolve(Token token, List<KeyValuePair<string, object>> parameters)
        {
            switch (token.Kind)
            {
                case TokenKind.Variable:
                    var found = parameters.FirstOrDefault(p => string.Equals(p.Key, token.Text, StringComparison.OrdinalIgnoreCase));
                    if (found.Key == null) throw new StandInError(137, $"Must declare the scalar variable \"{token.Text}\".");
                    return Convert.ToString(found.Value);
                case TokenKind.Text:
                    var text = token.Text.TrimStart('N', 'n');
                    return text.Substring(1, text.Length - 2).Replace("''", "'");
                default:
                    return token.Text;
            }
        }

        private void RequireDatabase(string name, int number, string message)
        {
            using (var command = new MySqlCommand("SELECT COUNT(*) FROM information_schema.SCHEMATA WHERE SCHEMA_NAME = @name", _db))
            {
                command.Parameters.AddWithValue("@name", name);
                if (Convert.ToInt64(command.ExecuteScalar()) == 0) throw new StandInError(number, message);
            }
        }

        /// <summary>BACKUP DATABASE writes a dump of the database (mariadb-dump) to the file, overwriting it.</summary>
        private void Backup(string database, string file)
        {
            var folder = Path.GetDirectoryName(Path.GetFullPath(file));
            if (!Directory.Exists(folder))
                throw new StandInError(3201, $"Cannot open backup device '{file}'. Operating system error 3(The system cannot find the path specified.).");
            // The file gets a mariadb-dump SQL script, not a SQL Server backup set. SQL Server's
            // BACKUP adds to an existing file unless WITH INIT is given, but this stub always
            // replaces it.
            var start = new ProcessStartInfo("mariadb-dump",
                $"--host=127.0.0.1 --port={_settings.MariaDbPort} --user={_settings.MariaDbUser} --single-transaction --routines \"--result-file={file}\" \"{database}\"")
            {
                UseShellExecute = false,
                RedirectStandardError = true,
            };
            start.EnvironmentVariables["MYSQL_PWD"] = _settings.MariaDbPassword;
            using (var dump = Process.Start(start))
            {
                var error = dump.StandardError.ReadToEnd();
                dump.WaitForExit();
                if (dump.ExitCode != 0) throw new StandInError(3201, $"Cannot open backup device '{file}'. {error.Trim()}");
            }
        }
    }

    internal sealed class StandInError : Exception
    {
        public readonly int Number;
        public StandInError(int number, string message) : base(message) { Number = number; }
    }
}
