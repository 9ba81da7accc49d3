// Stand-in for SQL Server's query engine. What SQLite can run is handed to it with its
// parameters (schemas dbo, person and sys are attached databases; database names are ignored);
// the engine does itself only what is SQL Server's own: IF and BEGIN ... END blocks, WAITFOR,
// queues and services, BEGIN DIALOG, stored procedures, SET @var and query notifications.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security;
using System.Text.RegularExpressions;
using System.Threading;
using Microsoft.Data.Sqlite;

public class Result
{
    public string[] Columns, Kinds;
    public List<object[]> Rows = new List<object[]>();
    public long Count = -1;
}

public class Vars : Dictionary<string, object>
{
    public Vars() : base(StringComparer.OrdinalIgnoreCase) { }
}

public class Subscription
{
    public string UserData, Service, Query, Snapshot;
    public Dictionary<string, object> Vars;
}

public static class Engine
{
    const RegexOptions Options = RegexOptions.IgnoreCase | RegexOptions.Singleline;
    const string NotificationType = "http://schemas.microsoft.com/SQL/Notifications/QueryNotification";
    static readonly SqliteConnection db = Open();
    static readonly Dictionary<string, Queue<object[]>> queues = new Dictionary<string, Queue<object[]>>(StringComparer.OrdinalIgnoreCase);
    static readonly Dictionary<string, (List<(string Name, string Default, bool Output)> Parameters, string Body)> procedures =
        new Dictionary<string, (List<(string, string, bool)>, string)>(StringComparer.OrdinalIgnoreCase);
    static readonly List<Subscription> subscriptions = new List<Subscription>();

    static SqliteConnection Open()
    {
        var c = new SqliteConnection("Data Source=:memory:");
        c.Open();
        // db_id takes no argument here and always gives 1, the only row in sys.databases; SQL
        // Server's DB_ID also accepts a database name.
        c.CreateFunction("db_id", () => 1);
        // The last rowid inserted on the one shared connection, by any caller, unlike SQL Server's
        // SCOPE_IDENTITY, which is kept per session and scope.
        c.CreateFunction("scope_identity", () => SQLitePCL.raw.sqlite3_last_insert_rowid(c.Handle));
        // The type argument is ignored, and the result is 1 for any known procedure or queue name
        // rather than the object's id that SQL Server's OBJECT_ID gives.
        c.CreateFunction("object_id", (string name, string type) => procedures.ContainsKey(Name(name)) ||
            new SqliteCommand("SELECT 1 FROM sys.service_queues WHERE name = $name", c) { Parameters = { new SqliteParameter("$name", Name(name)) } }.ExecuteScalar() != null ? 1 : (int?)null);
        foreach (var schema in new[] { "dbo", "person", "sys" })
            new SqliteCommand($"ATTACH ':memory:' AS {schema}", c).ExecuteNonQuery();
        new SqliteCommand(@"CREATE TABLE sys.databases (database_id int, name nvarchar, is_broker_enabled bit);
            INSERT INTO sys.databases VALUES (1, 'AdventureWorks', 1);
            CREATE TABLE sys.service_queues (name nvarchar);
            CREATE TABLE sys.services (name nvarchar, queue nvarchar);
            CREATE TABLE sys.database_principals (name nvarchar, type nvarchar);", c).ExecuteNonQuery();
        return c;
    }

    // Runs a script: batches separated by GO lines.
    public static void RunScript(string path)
    {
        foreach (var batch in Regex.Split(File.ReadAllText(path), @"^\s*GO\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
            Execute(batch, new Vars(), new List<Result>());
    }

    // Runs each statement of a batch, adding its results; a failing statement throws, leaving the
    // results before it in place.
    public static void Execute(string batch, Dictionary<string, object> vars, List<Result> results, Subscription request = null)
    {
        if (Regex.IsMatch(batch, @"^\s*CREATE\s+PROC", Options))
        {
            Run(batch.Trim(), vars, results, request);
            return;
        }
        int start = 0;
        // Statements end only at semicolons outside blocks and parentheses; T-SQL makes the
        // semicolon optional, so two statements with none between them run here as one.
        foreach (var t in Tokens(batch).Where(t => t.Token == ";" && t.Depth == 0).Append((At: batch.Length, Token: ";", Depth: 0)))
        {
            var statement = batch.Substring(start, t.At - start).Trim();
            start = t.At + 1;
            if (statement.Length > 0) Run(statement, vars, results, request);
        }
    }

    // Each semicolon and keyword outside quotes and comments, with the depth of blocks and
    // parentheses it stands in.
    static IEnumerable<(int At, string Token, int Depth)> Tokens(string sql)
    {
        int depth = 0;
        for (int i = 0; i < sql.Length; i++)
        {
            char ch = sql[i];
            if (ch == '\'' || ch == '"' || ch == '[')
                i = sql.IndexOf(ch == '[' ? ']' : ch, i + 1);
            else if (ch == '-' && i + 1 < sql.Length && sql[i + 1] == '-')
                i = sql.IndexOf('\n', i);
            else if (ch == '(') depth++;
            else if (ch == ')') depth--;
            else if (ch == ';') yield return (i, ";", depth);
            else if (char.IsLetter(ch) && (i == 0 || !char.IsLetterOrDigit(sql[i - 1]) && sql[i - 1] != '_' && sql[i - 1] != '@'))
            {
                var word = Regex.Match(sql.Substring(i), @"^\w+").Value.ToUpperInvariant();
                yield return (i, word, depth);
                if (word == "CASE" || word == "BEGIN" && !Regex.IsMatch(sql.Substring(i + 5), @"^\s+(DIALOG|TRAN|CONVERSATION)", Options)) depth++;
                else if (word == "END") depth--;
                i += word.Length - 1;
            }
            if (i < 0) yield break;
        }
    }

    static void Run(string s, Dictionary<string, object> vars, List<Result> results, Subscription request)
    {
        Match m;
        if (Regex.IsMatch(s, @"^(IF\b|BEGIN\s+(?!DIALOG|TRAN|CONVERSATION))", Options))
        {
            // IF works only with a BEGIN ... END block and has no ELSE; the condition is evaluated
            // by SQLite, and whatever follows END runs as further statements.
            var tokens = Tokens(s).ToList();
            var begin = tokens.First(t => t.Token == "BEGIN" && t.Depth == 0);
            var end = tokens.First(t => t.At > begin.At && t.Token == "END" && t.Depth == 1);
            var condition = begin.At == 0 ? "1" : s.Substring(2, begin.At - 2);
            if (Equals(Scalar($"SELECT CASE WHEN {condition} THEN 1 ELSE 0 END", vars), 1L))
                Execute(s.Substring(begin.At + 5, end.At - begin.At - 5), vars, results, request);
            Execute(s.Substring(end.At + 3), vars, results, request);
        }
        else if ((m = Regex.Match(s, @"^WAITFOR\s+DELAY\s+'([^']*)'", Options)).Success)
            Thread.Sleep(TimeSpan.Parse(m.Groups[1].Value));
        else if ((m = Regex.Match(s, @"^WAITFOR\s*\(\s*RECEIVE\s+(?:TOP\s*\(\s*\d+\s*\)\s*)?(.*?)\s+FROM\s+([^\s)]+)\s*\)(?:\s*,\s*TIMEOUT\s+(\S+))?", Options)).Success)
            results.Add(Receive(m.Groups[1].Value, Name(m.Groups[2].Value),
                m.Groups[3].Success ? Convert.ToInt32(vars.TryGetValue(m.Groups[3].Value, out var v) ? v : m.Groups[3].Value) : -1));
        else if ((m = Regex.Match(s, @"^CREATE\s+QUEUE\s+([^\s;]+)", Options)).Success)
            Query("INSERT INTO sys.service_queues SELECT @name WHERE NOT EXISTS (SELECT * FROM sys.service_queues WHERE name = @name)", new Vars { ["@name"] = Name(m.Groups[1].Value) });
        else if ((m = Regex.Match(s, @"^CREATE\s+SERVICE\s+(\S+)\s+ON\s+QUEUE\s+([^\s;(]+)", Options)).Success)
            Query("INSERT INTO sys.services SELECT @name, @queue WHERE NOT EXISTS (SELECT * FROM sys.services WHERE name = @name)",
                new Vars { ["@name"] = Name(m.Groups[1].Value), ["@queue"] = Name(m.Groups[2].Value) });
        else if ((m = Regex.Match(s, @"^CREATE\s+PROC(?:EDURE)?\s+(\S+)(.*?)\bAS\b(.*)$", Options)).Success)
            lock (procedures) procedures[Name(m.Groups[1].Value)] = (Regex.Matches(m.Groups[2].Value,
                    @"(@\w+)\s+\w+(?:\s*\([^)]*\))?(?:\s*=\s*('[^']*'|[^\s,)]+))?(\s+OUT(?:PUT)?\b)?", Options)
                .Select(p => (p.Groups[1].Value, p.Groups[2].Success ? p.Groups[2].Value : null, p.Groups[3].Success)).ToList(), m.Groups[3].Value);
        else if ((m = Regex.Match(s, @"^BEGIN\s+DIALOG\s+(?:CONVERSATION\s+)?(@\w+)", Options)).Success)
            vars[m.Groups[1].Value] = Guid.NewGuid();
        else if ((m = Regex.Match(s, @"^SET\s+(@\w+)\s*=\s*(.*)$", Options)).Success)
            vars[m.Groups[1].Value] = Scalar("SELECT " + m.Groups[2].Value, vars);
        else if (!Regex.IsMatch(s, @"^(SET|GRANT|BEGIN\s+CONVERSATION\s+TIMER)\b", Options))
        {
            // SET options, GRANT and BEGIN CONVERSATION TIMER are passed over with no effect, and
            // BEGIN DIALOG only stores a new GUID without opening a conversation.
            var result = Query(s, vars);
            results.Add(result);
            if (result.Columns != null && request != null)
                lock (subscriptions)
                    subscriptions.Add(new Subscription { UserData = request.UserData, Service = request.Service, Query = s, Vars = new Dictionary<string, object>(vars), Snapshot = Snapshot(result) });
            // Notification is checked only after INSERT, UPDATE or DELETE run here, and fires only
            // when the query now gives other rows, where SQL Server may also fire for changes that
            // leave them the same.
            if ((m = Regex.Match(s, @"^(INSERT|UPDATE|DELETE)\b", Options)).Success)
                Notify(m.Groups[1].Value.ToLowerInvariant());
        }
    }

    static string Name(string name) => name.Replace("[", "").Replace("]", "").Split('.').Last();

    static string Snapshot(Result result) => string.Join("\n", result.Rows.Select(r => string.Join("\t", r)));

    static object Scalar(string sql, Dictionary<string, object> vars) => Query(sql, vars).Rows.FirstOrDefault()?[0];

    static Result Query(string sql, Dictionary<string, object> vars)
    {
        // int identity(seed, step) becomes plain integer, so its seed and step are dropped, and
        // N'' literals lose their prefix.
        sql = Regex.Replace(sql, @"\bint\s+identity\s*\(\s*\d+\s*,\s*\d+\s*\)", "integer", RegexOptions.IgnoreCase);
        sql = Regex.Replace(sql, @"(?<![\w'])N'", "'");
        lock (db)
        {
            var command = new SqliteCommand(sql, db);
            foreach (var (name, value) in vars)
                command.Parameters.AddWithValue(name, value is Guid ? value.ToString() : value ?? DBNull.Value);
            using var reader = command.ExecuteReader();
            var result = new Result { Count = reader.RecordsAffected };
            if (reader.FieldCount == 0) return result;
            result.Columns = Enumerable.Range(0, reader.FieldCount).Select(reader.GetName).ToArray();
            while (reader.Read())
                result.Rows.Add(Enumerable.Range(0, reader.FieldCount).Select(i => reader.IsDBNull(i) ? null : reader.GetValue(i)).ToArray());
            result.Kinds = Enumerable.Range(0, reader.FieldCount).Select(i => Kind(reader.GetDataTypeName(i).ToLowerInvariant(),
                result.Rows.Select(r => r[i]).FirstOrDefault(x => x != null))).ToArray();
            result.Count = result.Rows.Count;
            return result;
        }
    }

    // The SQL Server type that a column goes out as.
    static string Kind(string declared, object value) =>
        declared == "bit" ? "bit" : declared == "int" ? "int" : value is long || declared.Contains("int") ? "bigint" :
        value is double ? "float" : value is byte[] ? "varbinary" : "nvarchar";

    // Stored procedures: arguments by name, defaults for those left out; OUTPUT values are put
    // back into the arguments, and their names returned.
    public static List<string> Call(string name, Dictionary<string, object> args, List<Result> results)
    {
        (List<(string Name, string Default, bool Output)> Parameters, string Body) procedure;
        lock (procedures)
            if (!procedures.TryGetValue(Name(name), out procedure))
                throw new Exception($"Could not find stored procedure '{name}'.");
        var vars = new Vars();
        foreach (var p in procedure.Parameters)
            vars[p.Name] = args.TryGetValue(p.Name, out var value) ? value : p.Default == null ? null : Scalar("SELECT " + p.Default, vars);
        Execute(procedure.Body, vars, results);
        var outputs = procedure.Parameters.Where(p => p.Output).Select(p => p.Name).ToList();
        foreach (var output in outputs)
            args[output] = vars[output];
        return outputs;
    }

    // After a change, each subscription whose query now gives other rows fires once.
    static void Notify(string info)
    {
        List<Subscription> fired;
        lock (subscriptions)
        {
            fired = subscriptions.Where(x => Snapshot(Query(x.Query, x.Vars)) != x.Snapshot).ToList();
            subscriptions.RemoveAll(fired.Contains);
        }
        foreach (var x in fired)
            Send(Scalar("SELECT queue FROM sys.services WHERE name = @name", new Vars { ["@name"] = x.Service }) as string, NotificationType,
                $"<qn:QueryNotification xmlns:qn=\"{NotificationType}\" id=\"{Math.Abs(x.GetHashCode())}\" type=\"change\" source=\"data\" info=\"{info}\" database_id=\"1\">" +
                $"<qn:Message>{SecurityElement.Escape(x.UserData)}</qn:Message></qn:QueryNotification>");
    }

    static void Send(string queue, string type, string body)
    {
        if (queue == null) return;
        lock (queues)
        {
            if (!queues.TryGetValue(queue, out var messages)) queues[queue] = messages = new Queue<object[]>();
            messages.Enqueue(new object[] { Guid.NewGuid(), type, body });
            Monitor.PulseAll(queues);
        }
    }

    // WAITFOR (RECEIVE ...): the columns asked for of the next message, or no rows at the timeout.
    static Result Receive(string columns, string queue, int timeout)
    {
        // Whatever TOP asks, a single message is taken per RECEIVE; SQL Server may return several
        // messages of one conversation group.
        var fields = new[] { "conversation_handle", "message_type_name", "message_body" };
        var asked = Regex.Split(columns, @",(?![^(]*\))").Select(c => c.Trim()).ToArray();
        var indexes = asked.Select(c => Array.FindIndex(fields, f => c.Contains(f, StringComparison.OrdinalIgnoreCase))).ToArray();
        var result = new Result
        {
            Columns = asked.Select(c => Regex.Match(c, @"(?:\bAS\s+|^)(\w+)$", Options).Groups[1].Value).ToArray(),
            Kinds = indexes.Select(i => i == 0 ? "uniqueidentifier" : "nvarchar").ToArray(),
            Count = 0
        };
        var deadline = DateTime.UtcNow.AddMilliseconds(timeout);
        lock (queues)
        {
            Queue<object[]> messages;
            while (!(queues.TryGetValue(queue, out messages) && messages.Count > 0))
            {
                var left = deadline - DateTime.UtcNow;
                if (timeout < 0) Monitor.Wait(queues);
                else if (left <= TimeSpan.Zero || !Monitor.Wait(queues, left)) return result;
            }
            var message = messages.Dequeue();
            result.Rows.Add(indexes.Select(i => i < 0 ? null : message[i]).ToArray());
        }
        result.Count = 1;
        return result;
    }
}
