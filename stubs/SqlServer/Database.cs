// Plain stand-in for the SQL Server host: the rows written to it, kept in memory for the life of
// the process (tables made on first write, shared by every connection), and the plain statement
// shapes that EF Core's SQL Server provider sends for them:
//   SELECT [TOP(n)] <columns> FROM [T] AS [a] [INNER|LEFT JOIN [U] AS [b] ON …] [WHERE …] [ORDER BY …]
//   INSERT INTO [T] (…) [OUTPUT …] VALUES (…)[, (…)]
//   UPDATE [T] SET … [OUTPUT …] [WHERE …]
//   DELETE FROM [T] [OUTPUT …] [WHERE …]
// with conditions of comparisons, IS [NOT] NULL, AND, OR, NOT and parentheses. A statement of another
// shape, or on a table nobody wrote, gets an empty answer. At start it loads one data file.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.Json;
using Row = System.Collections.Generic.Dictionary<string, object>;
using Scope = System.Collections.Generic.Dictionary<string, System.Collections.Generic.Dictionary<string, object>>;

namespace SqlServer
{
    /// <summary>
    /// Rows live as case-insensitive dictionaries in per-table lists, and those tables sit in one
    /// map that every statement reads and writes under a lock. Execute tokenizes a batch, splits it
    /// on semicolons and hands each piece to a Statement. Statement is a recursive-descent reader
    /// that turns conditions and operands into closures over a scope, a map from alias to row, and
    /// then runs them against the stored rows. SELECT results and OUTPUT clauses leave through the
    /// TokenWriter as column metadata followed by rows. Every statement, a rejected one included,
    /// ends with a DONE token carrying its row count.
    /// </summary>
    internal sealed class Table
    {
        public readonly Dictionary<string, Type> Types = new Dictionary<string, Type>(StringComparer.OrdinalIgnoreCase);
        public readonly List<Row> Rows = new List<Row>();

        // A value into a row; a column takes the type of the first value (or parameter) written to it.
        public void Set(Row row, string column, object value, Type type)
        {
            row[column] = value;
            // Here a column's type is whatever the first value or parameter written to it had, and
            // later values are stored as given, unconverted; SQL Server instead converts each
            // value to the column's declared type or fails the statement.
            if (type != null && !Types.ContainsKey(column))
                Types[column] = type;
        }
    }

    internal sealed class Database
    {
        private const ushort DoneMore = 0x01, DoneCount = 0x10;
        private static readonly Type[] Kept = { typeof(string), typeof(bool), typeof(Guid), typeof(DateTime), typeof(DateTimeOffset), typeof(byte), typeof(short), typeof(int), typeof(long) };

        private readonly Dictionary<string, Table> _tables = new Dictionary<string, Table>(StringComparer.OrdinalIgnoreCase);

        // The data file: { "Table": [ { "Column": value, … }, … ], … }
        public static Database Load(string path)
        {
            var db = new Database();
            using (JsonDocument doc = JsonDocument.Parse(File.ReadAllText(path)))
                foreach (JsonProperty table in doc.RootElement.EnumerateObject())
                {
                    Table t = db.Write(table.Name);
                    foreach (JsonElement row in table.Value.EnumerateArray())
                    {
                        var r = NewRow();
                        foreach (JsonProperty cell in row.EnumerateObject())
                        {
                            JsonElement v = cell.Value;
                            object value = v.ValueKind == JsonValueKind.String ? v.GetString()
                                : v.ValueKind == JsonValueKind.Number ? (v.TryGetInt32(out int i) ? i : (object)v.GetInt64())
                                : v.ValueKind == JsonValueKind.True ? true : v.ValueKind == JsonValueKind.False ? false : (object)null;
                            t.Set(r, cell.Name, value, value?.GetType());
                        }
                        t.Rows.Add(r);
                    }
                }
            return db;
        }

        // Runs a batch, one statement after another; each ends with a DONE token (doneToken), the
        // last one final unless more follows (an RPC's DONEPROC).
        public void Execute(string sql, IEnumerable<RpcParameter> parameters, TokenWriter w, byte doneToken)
        {
            var values = new Dictionary<string, RpcParameter>(StringComparer.OrdinalIgnoreCase);
            foreach (RpcParameter p in parameters)
                values[p.Name] = p;
            List<List<string>> statements = Split(Tokenize(sql));
            if (statements.Count == 0)
                statements.Add(new List<string>());
            for (int i = 0; i < statements.Count; i++)
            {
                bool more = doneToken != 0xFD || i < statements.Count - 1;
                ushort command = 0;
                long count = 0;
                try
                {
                    lock (_tables)
                        new Statement(this, statements[i], values).Run(w, out command, out count);
                }
                catch (NotSupportedException) { }
                // A statement the reader rejects, or one that names a table nobody wrote, gets a
                // DONE with count zero here; SQL Server instead sends an error for bad syntax or
                // an unknown object.
                w.Done(doneToken, (ushort)(DoneCount | (more ? DoneMore : 0)), command, count);
            }
        }

        private Table Write(string name)
        {
            if (!_tables.TryGetValue(name, out Table t))
                _tables[name] = t = new Table();
            return t;
        }

        private static Row NewRow() => new Row(StringComparer.OrdinalIgnoreCase);

        // ---- text -------------------------------------------------------------------

        private static List<string> Tokenize(string sql)
        {
            var tokens = new List<string>();
            int i = 0;
            while (i < sql.Length)
            {
                char c = sql[i];
                int start = i;
                if (char.IsWhiteSpace(c)) { i++; continue; }
                if (c == '-' && i + 1 < sql.Length && sql[i + 1] == '-')
                {
                    while (i < sql.Length && sql[i] != '\n') i++;
                    continue;
                }
                if (c == '[')
                    i = Quoted(sql, i + 1, ']');
                else if (c == '\'' || ((c == 'N' || c == 'n') && i + 1 < sql.Length && sql[i + 1] == '\''))
                    i = Quoted(sql, sql.IndexOf('\'', i) + 1, '\'');
                else if (c == '@' || c == '_' || c == '#' || char.IsLetterOrDigit(c))
                {
                    for (i++; i < sql.Length && (char.IsLetterOrDigit(sql[i]) || sql[i] == '_' || sql[i] == '@' || sql[i] == '#' || sql[i] == '$' || (char.IsDigit(c) && sql[i] == '.')); i++) { }
                }
                else if (i + 1 < sql.Length && (c == '<' || c == '>' || c == '!') && (sql[i + 1] == '=' || sql[i + 1] == '>'))
                    i += 2;
                else
                    i++;
                tokens.Add(sql.Substring(start, i - start));
            }
            return tokens;
        }

        // the end of a quoted name or string, whose closing character is doubled inside it
        private static int Quoted(string sql, int i, char close)
        {
            while (i < sql.Length)
            {
                if (sql[i++] != close) continue;
                if (i < sql.Length && sql[i] == close) { i++; continue; }
                break;
            }
            return i;
        }

        private static List<List<string>> Split(List<string> tokens)
        {
            var statements = new List<List<string>>();
            var current = new List<string>();
            foreach (string t in tokens)
            {
                if (t != ";") { current.Add(t); continue; }
                if (current.Count > 0) statements.Add(current);
                current = new List<string>();
            }
            if (current.Count > 0) statements.Add(current);
            return statements;
        }

        // ---- values -----------------------------------------------------------------

        private static bool IsNumber(object v) => v is bool || v is byte || v is short || v is int || v is long || v is decimal;

        private static int? Compare(object a, object b)
        {
            if (a == null || b == null)
                return null;
            if (a is string sa && b is string sb)
                return string.Compare(sa, sb, StringComparison.OrdinalIgnoreCase); // a case-insensitive collation
            if (IsNumber(a) && IsNumber(b))
                return Convert.ToDecimal(a).CompareTo(Convert.ToDecimal(b));
            return ((IComparable)a).CompareTo(Coerce(b, a.GetType()));
        }

        private static object Coerce(object v, Type t)
        {
            if (v == null || v.GetType() == t)
                return v;
            if (t == typeof(string))
                return Convert.ToString(v, CultureInfo.InvariantCulture);
            if (t == typeof(Guid))
                return Guid.Parse(v.ToString());
            if (t == typeof(DateTimeOffset))
                return v is DateTime d ? new DateTimeOffset(d) : DateTimeOffset.Parse(v.ToString(), CultureInfo.InvariantCulture);
            if (v is DateTimeOffset o && t == typeof(DateTime))
                return o.DateTime;
            return Convert.ChangeType(v, t, CultureInfo.InvariantCulture);
        }

        // ---- one statement ------------------------------------------------------------

        private delegate object Eval(Scope scope);
        private delegate bool? Cond(Scope scope);

        private sealed class Statement
        {
            private readonly Database _db;
            private readonly List<string> _t;
            private readonly Dictionary<string, RpcParameter> _parameters;
            private readonly Dictionary<string, Table> _aliases = new Dictionary<string, Table>(StringComparer.OrdinalIgnoreCase);
            private string _default = "";
            private int _at;

            public Statement(Database db, List<string> tokens, Dictionary<string, RpcParameter> parameters)
            {
                _db = db;
                _t = tokens;
                _parameters = parameters;
            }

            public void Run(TokenWriter w, out ushort command, out long count)
            {
                string verb = Next().ToUpperInvariant();
                command = verb == "SELECT" ? (ushort)0xC1 : verb == "INSERT" ? (ushort)0xC3 : verb == "DELETE" ? (ushort)0xC4 : verb == "UPDATE" ? (ushort)0xC5 : throw new NotSupportedException();
                if (verb == "SELECT") count = Select(w);
                else if (verb == "INSERT") count = Insert(w);
                else if (verb == "UPDATE") count = Update(w);
                else count = Delete(w);
            }

            private long Select(TokenWriter w)
            {
                Eval top = null;
                if (Accept("TOP"))
                {
                    bool paren = Accept("(");
                    top = Operand(out _, out _);
                    if (paren) Expect(")");
                }
                // the columns name the aliases of FROM and JOIN, so those are read first
                int list = _at, depth = 0;
                while (depth > 0 || !Is("FROM"))
                    depth += Next() == "(" ? 1 : _t[_at - 1] == ")" ? -1 : 0;
                Next();
                Table table = From(out string alias);
                _default = alias;
                List<Scope> scopes = table.Rows.Select(r => new Scope(StringComparer.OrdinalIgnoreCase) { [alias] = r }).ToList();
                while (Is("INNER") || Is("LEFT"))
                {
                    bool left = Next().Equals("LEFT", StringComparison.OrdinalIgnoreCase);
                    Expect("JOIN");
                    Table joined = From(out string joinedAlias);
                    Expect("ON");
                    Cond on = Or();
                    var next = new List<Scope>();
                    foreach (Scope s in scopes)
                    {
                        bool matched = false;
                        foreach (Row r in joined.Rows)
                        {
                            var pair = new Scope(s, StringComparer.OrdinalIgnoreCase) { [joinedAlias] = r };
                            if (on(pair) == true) { next.Add(pair); matched = true; }
                        }
                        if (left && !matched)
                            next.Add(new Scope(s, StringComparer.OrdinalIgnoreCase) { [joinedAlias] = null });
                    }
                    scopes = next;
                }
                Cond where = Where();
                var order = new List<(Eval, bool)>();
                if (Accept("ORDER"))
                {
                    Expect("BY");
                    do
                    {
                        Eval key = Operand(out _, out _);
                        bool desc = Accept("DESC");
                        if (!desc) Accept("ASC");
                        order.Add((key, desc));
                    } while (Accept(","));
                }
                End();
                int end = _at;
                _at = list;
                var columns = Columns("FROM");
                _at = end;

                IEnumerable<Scope> rows = scopes.Where(s => where(s) == true);
                if (order.Count > 0)
                    rows = rows.OrderBy(s => s, Comparer<Scope>.Create((x, y) =>
                    {
                        foreach ((Eval key, bool desc) in order)
                        {
                            object a = key(x), b = key(y);
                            int c = a == null ? (b == null ? 0 : -1) : b == null ? 1 : Compare(a, b).Value;
                            if (c != 0) return desc ? -c : c;
                        }
                        return 0;
                    }));
                if (top != null)
                    rows = rows.Take(Convert.ToInt32(top(null)));
                return Result(w, columns, rows.ToList());
            }

            private long Insert(TokenWriter w)
            {
                Expect("INTO");
                string name = TableName(out _);
                // In this stub INSERT creates a missing table on its first write, whereas SQL
                // Server rejects an insert into a table that does not exist.
                Table table = _db.Write(name);
                var names = new List<string>();
                Expect("(");
                do names.Add(Name(Next())); while (Accept(","));
                Expect(")");
                var output = Output(table);
                Expect("VALUES");
                var tuples = new List<(Eval, Type)[]>();
                do
                {
                    Expect("(");
                    var tuple = new List<(Eval, Type)>();
                    do tuple.Add((Operand(out Type type, out _), type)); while (Accept(","));
                    Expect(")");
                    if (tuple.Count != names.Count) throw new NotSupportedException();
                    tuples.Add(tuple.ToArray());
                } while (Accept(","));
                End();
                var changed = new List<Scope>();
                foreach (var tuple in tuples)
                {
                    Row r = NewRow();
                    for (int i = 0; i < names.Count; i++)
                        table.Set(r, names[i], tuple[i].Item1(null), tuple[i].Item2);
                    table.Rows.Add(r);
                    changed.Add(new Scope(StringComparer.OrdinalIgnoreCase) { ["INSERTED"] = r });
                }
                return Changed(w, output, changed);
            }

            private long Update(TokenWriter w)
            {
                Table table = Target();
                Expect("SET");
                var sets = new List<(string, Eval, Type)>();
                do
                {
                    string column = Column(out _);
                    Expect("=");
                    sets.Add((column, Operand(out Type type, out _), type));
                } while (Accept(","));
                var output = Output(table);
                Cond where = Where();
                End();
                var changed = new List<Scope>();
                foreach (Row r in table.Rows.ToList())
                {
                    var scope = new Scope(StringComparer.OrdinalIgnoreCase) { [_default] = r };
                    if (where(scope) != true)
                        continue;
                    Row old = new Row(r, StringComparer.OrdinalIgnoreCase);
                    scope[_default] = old;
                    var values = sets.Select(s => s.Item2(scope)).ToList();
                    for (int i = 0; i < sets.Count; i++)
                        table.Set(r, sets[i].Item1, values[i], sets[i].Item3);
                    changed.Add(new Scope(StringComparer.OrdinalIgnoreCase) { ["INSERTED"] = r, ["DELETED"] = old });
                }
                return Changed(w, output, changed);
            }

            private long Delete(TokenWriter w)
            {
                Accept("FROM");
                Table table = Target();
                var output = Output(table);
                Cond where = Where();
                End();
                var changed = new List<Scope>();
                foreach (Row r in table.Rows.ToList())
                    if (where(new Scope(StringComparer.OrdinalIgnoreCase) { [_default] = r }) == true)
                    {
                        table.Rows.Remove(r);
                        changed.Add(new Scope(StringComparer.OrdinalIgnoreCase) { ["DELETED"] = r });
                    }
                return Changed(w, output, changed);
            }

            // the table of an UPDATE or DELETE; one nobody wrote gets the empty answer
            private Table Target()
            {
                Table table = From(out string alias);
                _default = alias;
                return table;
            }

            private Table From(out string alias)
            {
                string name = TableName(out alias);
                if (!_db._tables.TryGetValue(name, out Table table))
                    throw new NotSupportedException();
                _aliases[alias] = table;
                return table;
            }

            // [schema].[name] [AS] [alias]
            private string TableName(out string alias)
            {
                string name = Name(Next());
                if (Accept("."))
                    name = Name(Next());
                alias = name;
                if (Accept("AS") || (_at < _t.Count && _t[_at].StartsWith("[")))
                    alias = Name(Next());
                return name;
            }

            private List<(string, Eval, Type)> Output(Table table)
            {
                if (!Accept("OUTPUT"))
                    return null;
                _aliases["INSERTED"] = _aliases["DELETED"] = table;
                return Columns("VALUES", "WHERE");
            }

            private List<(string, Eval, Type)> Columns(params string[] until)
            {
                var columns = new List<(string, Eval, Type)>();
                do
                {
                    Eval e = Operand(out Type type, out string name);
                    if (Accept("AS"))
                        name = Name(Next());
                    columns.Add((name ?? "", e, type));
                } while (Accept(","));
                if (_at < _t.Count && !until.Any(Is))
                    throw new NotSupportedException();
                return columns;
            }

            private long Changed(TokenWriter w, List<(string, Eval, Type)> output, List<Scope> changed)
            {
                if (output != null)
                    Result(w, output, changed);
                return changed.Count;
            }

            // COLMETADATA typed from the column (or, where that has no type, from the values), then the rows
            private static long Result(TokenWriter w, List<(string, Eval, Type)> columns, List<Scope> scopes)
            {
                var rows = scopes.Select(s => columns.Select(c => c.Item2(s)).ToArray()).ToList();
                var types = new Type[columns.Count];
                for (int i = 0; i < types.Length; i++)
                {
                    Type t = columns[i].Item3 ?? rows.Select(r => r[i]).FirstOrDefault(v => v != null)?.GetType();
                    // In this stub, values of a type outside Kept, such as decimal, are sent as
                    // strings, whereas SQL Server sends them with the column's own type.
                    types[i] = Kept.Contains(t) ? t : typeof(string);
                }
                w.ColMetadata(columns.Select(c => c.Item1).ToArray(), types);
                foreach (object[] r in rows)
                    w.Row(types, r.Select((v, i) => Coerce(v, types[i])).ToArray());
                return rows.Count;
            }

            // ---- conditions and operands ------------------------------------------------

            private Cond Where() => Accept("WHERE") ? Or() : s => true;

            private Cond Or()
            {
                Cond left = And();
                while (Accept("OR"))
                {
                    Cond a = left, b = And();
                    left = s =>
                    {
                        bool? x = a(s), y = b(s);
                        return x == true || y == true ? true : x == false && y == false ? false : (bool?)null;
                    };
                }
                return left;
            }

            private Cond And()
            {
                Cond left = Not();
                while (Accept("AND"))
                {
                    Cond a = left, b = Not();
                    left = s =>
                    {
                        bool? x = a(s), y = b(s);
                        return x == false || y == false ? false : x == true && y == true ? true : (bool?)null;
                    };
                }
                return left;
            }

            private Cond Not()
            {
                if (Accept("NOT"))
                {
                    Cond c = Not();
                    return s => !c(s);
                }
                if (Accept("("))
                {
                    Cond c = Or();
                    Expect(")");
                    return c;
                }
                Eval left = Operand(out _, out _);
                if (Accept("IS"))
                {
                    bool not = Accept("NOT");
                    Expect("NULL");
                    return s => (left(s) == null) != not;
                }
                string op = Next();
                Eval right = Operand(out _, out _);
                Func<int, bool> test = op == "=" ? c => c == 0 : op == "<>" || op == "!=" ? c => c != 0 : op == "<" ? c => c < 0
                    : op == ">" ? c => c > 0 : op == "<=" ? c => c <= 0 : op == ">=" ? c => c >= 0 : throw new NotSupportedException();
                return s => Compare(left(s), right(s)) is int c ? test(c) : (bool?)null;
            }

            // a parameter, a literal, NULL or a column ([alias].[column] or [column])
            private Eval Operand(out Type type, out string name)
            {
                string t = Next();
                name = null;
                if (t.StartsWith("@"))
                {
                    if (!_parameters.TryGetValue(t, out RpcParameter p)) throw new NotSupportedException();
                    type = p.Type;
                    return s => p.Value;
                }
                if (t.StartsWith("'") || t.StartsWith("N'", StringComparison.OrdinalIgnoreCase))
                {
                    string text = t.Substring(t.IndexOf('\'') + 1, t.Length - t.IndexOf('\'') - 2).Replace("''", "'");
                    type = typeof(string);
                    return s => text;
                }
                if (char.IsDigit(t[0]))
                {
                    object number = int.TryParse(t, out int i) ? i : long.TryParse(t, out long l) ? l : (object)decimal.Parse(t, CultureInfo.InvariantCulture);
                    type = number.GetType();
                    return s => number;
                }
                if (t.Equals("NULL", StringComparison.OrdinalIgnoreCase))
                {
                    type = null;
                    return s => null;
                }
                _at--;
                string column = Column(out string alias);
                type = _aliases.TryGetValue(alias, out Table table) && table.Types.TryGetValue(column, out Type ct) ? ct : null;
                name = column;
                // A column that the row lacks evaluates to null here, whereas SQL Server fails the
                // statement with an invalid column name error.
                return s => s != null && s.TryGetValue(alias, out Row r) && r != null && r.TryGetValue(column, out object v) ? v : null;
            }

            private string Column(out string alias)
            {
                string first = Name(Next());
                if (!Accept("."))
                {
                    alias = _default;
                    return first;
                }
                alias = first;
                return Name(Next());
            }

            // ---- tokens -------------------------------------------------------------------

            private static readonly HashSet<string> Keywords = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
            {
                "SELECT", "TOP", "FROM", "AS", "INNER", "LEFT", "JOIN", "ON", "WHERE", "ORDER", "BY", "ASC", "DESC", "INSERT", "INTO",
                "OUTPUT", "VALUES", "UPDATE", "SET", "DELETE", "AND", "OR", "NOT", "IS", "NULL", "CASE", "EXISTS", "DISTINCT", "OFFSET"
            };

            // [name] or a plain word that is no keyword
            private static string Name(string t)
            {
                if (t.StartsWith("[") && t.EndsWith("]"))
                    return t.Substring(1, t.Length - 2).Replace("]]", "]");
                if (!(char.IsLetter(t[0]) || t[0] == '_') || Keywords.Contains(t))
                    throw new NotSupportedException();
                return t;
            }

            private string Next() => _at < _t.Count ? _t[_at++] : throw new NotSupportedException();

            private bool Is(string word) => _at < _t.Count && _t[_at].Equals(word, StringComparison.OrdinalIgnoreCase);

            private bool Accept(string word)
            {
                if (!Is(word)) return false;
                _at++;
                return true;
            }

            private void Expect(string word)
            {
                if (!Accept(word)) throw new NotSupportedException();
            }

            private void End()
            {
                if (_at != _t.Count) throw new NotSupportedException();
            }
        }
    }
}
