// Stand-in for the SQL Server PDF store: the table DocumentosPDF and its procedures, kept in
// memory while the stand-in runs. It runs the statements and procedures that PDF.cs sends, no
// more: SELECT (columns or count(*)), DELETE and INSERT on DocumentosPDF, with "col = value"
// conditions joined by AND, where a value is a @parameter or a number.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace SqlServerStandIn
{
    /// <summary>What a statement gives back: a result set (Columns not null) and a row count.</summary>
    public class Result
    {
        public string[] Columns;
        public Type[] Types;
        public List<object[]> Rows = new List<object[]>();
        public int Count;
    }

    public class SqlError : Exception
    {
        public SqlError(int number, string message) : base(message) { Number = number; }
        public int Number { get; }
    }

    public class PdfStore
    {
        private const string Table = "DocumentosPDF";

        /// <summary>A file table: folder rows (is_template = 1) and file rows under a folder named in template_name.</summary>
        private static readonly Dictionary<string, Type> Schema = new Dictionary<string, Type>(StringComparer.OrdinalIgnoreCase)
        {
            { "name", typeof(string) },
            { "is_template", typeof(bool) },
            { "template_name", typeof(string) },
            { "file_stream", typeof(byte[]) },
        };

        private static readonly RegexOptions Options = RegexOptions.IgnoreCase | RegexOptions.Singleline;
        private static readonly Regex Select = new Regex(@"^\s*SELECT\s+(?<cols>.+?)\s+FROM\s+(?<table>[\w.\[\]]+)(\s+WHERE\s+(?<where>.+?))?\s*;?\s*$", Options);
        private static readonly Regex Delete = new Regex(@"^\s*DELETE\s+(FROM\s+)?(?<table>[\w.\[\]]+)(\s+WHERE\s+(?<where>.+?))?\s*;?\s*$", Options);
        private static readonly Regex Insert = new Regex(@"^\s*INSERT\s+INTO\s+(?<table>[\w.\[\]]+)\s*\((?<cols>[^)]*)\)\s*VALUES\s*\((?<vals>[^)]*)\)\s*;?\s*$", Options);
        private static readonly Regex Condition = new Regex(@"^\s*(?<col>\w+)\s*=\s*(?<val>.+?)\s*$", Options);

        private readonly List<Dictionary<string, object>> rows = new List<Dictionary<string, object>>();

        /// <summary>Runs a procedure by name (an optional schema "dbo." aside).</summary>
        public Result Call(string procedure, Dictionary<string, object> parameters)
        {
            switch (Regex.Replace(procedure, @"^(\[?dbo\]?\.)?\[?|\]$", "").ToLowerInvariant())
            {
                case "getdocumentopdf":
                case "getplantillapdf":
                    return Execute("SELECT file_stream FROM DocumentosPDF WHERE name = @name AND is_template = 0", parameters);
                case "documentospdfadd":
                    lock (rows)
                    {
                        if (Where("name = @template_name AND is_template = 1", parameters).Count == 0)
                            throw new SqlError(50000, "No existe la carpeta de plantilla '" + parameters["@template_name"] + "'.");
                        return Execute("INSERT INTO DocumentosPDF(name, is_template, template_name, file_stream) VALUES (@name, 0, @template_name, @file_stream)", parameters);
                    }
                default:
                    throw new SqlError(2812, "Could not find stored procedure '" + procedure + "'.");
            }
        }

        public Result Execute(string sql, Dictionary<string, object> parameters)
        {
            lock (rows)
            {
                Match m;
                if ((m = Select.Match(sql)).Success)
                {
                    CheckTable(m);
                    List<Dictionary<string, object>> found = Where(m.Groups["where"].Value, parameters);
                    string cols = m.Groups["cols"].Value.Trim();
                    if (Regex.IsMatch(cols, @"^count\s*\(\s*\*\s*\)$", RegexOptions.IgnoreCase))
                        return new Result { Columns = new[] { "" }, Types = new[] { typeof(int) }, Rows = { new object[] { found.Count } }, Count = 1 };
                    string[] names = cols.Split(',').Select(c => Column(c.Trim())).ToArray();
                    return new Result
                    {
                        Columns = names,
                        Types = names.Select(n => Schema[n]).ToArray(),
                        Rows = found.Select(r => names.Select(n => r[n]).ToArray()).ToList(),
                        Count = found.Count
                    };
                }
                if ((m = Delete.Match(sql)).Success)
                {
                    CheckTable(m);
                    List<Dictionary<string, object>> found = Where(m.Groups["where"].Value, parameters);
                    rows.RemoveAll(found.Contains);
                    return new Result { Count = found.Count };
                }
                if ((m = Insert.Match(sql)).Success)
                {
                    CheckTable(m);
                    string[] cols = m.Groups["cols"].Value.Split(',').Select(c => Column(c.Trim())).ToArray();
                    string[] vals = m.Groups["vals"].Value.Split(',');
                    // Both mismatches raise error 109 here, while SQL Server raises 110 ("fewer
                    // columns … than values") when the VALUES list is the longer one.
                    if (cols.Length != vals.Length)
                        throw new SqlError(109, "There are more columns in the INSERT statement than values specified in the VALUES clause.");
                    var row = Schema.Keys.ToDictionary(k => k, k => (object)null, StringComparer.OrdinalIgnoreCase);
                    for (int i = 0; i < cols.Length; i++)
                        row[cols[i]] = Value(cols[i], vals[i].Trim(), parameters);
                    if (rows.Any(r => Same(r["name"], row["name"]) && Same(r["template_name"], row["template_name"])))
                        throw new SqlError(2627, "Violation of UNIQUE KEY constraint. Cannot insert duplicate key in object 'dbo.DocumentosPDF'. The duplicate key value is (" + row["name"] + ").");
                    rows.Add(row);
                    return new Result { Count = 1 };
                }
                throw new SqlError(102, "Incorrect syntax near '" + sql.Trim().Split(' ')[0] + "'.");
            }
        }

        private static void CheckTable(Match m)
        {
            string table = Regex.Replace(m.Groups["table"].Value, @"^(\[?dbo\]?\.)?\[?|\]$", "");
            if (!table.Equals(Table, StringComparison.OrdinalIgnoreCase))
                throw new SqlError(208, "Invalid object name '" + m.Groups["table"].Value + "'.");
        }

        private static string Column(string name)
        {
            name = name.Trim('[', ']');
            if (!Schema.ContainsKey(name))
                throw new SqlError(207, "Invalid column name '" + name + "'.");
            return Schema.Keys.First(k => k.Equals(name, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>The rows that meet every "col = value" condition; all rows when there is none.</summary>
        private List<Dictionary<string, object>> Where(string where, Dictionary<string, object> parameters)
        {
            IEnumerable<Dictionary<string, object>> found = rows;
            if (where.Trim() != "")
            {
                foreach (string part in Regex.Split(where, @"\s+AND\s+", RegexOptions.IgnoreCase))
                {
                    Match m = Condition.Match(part);
                    if (!m.Success)
                        throw new SqlError(102, "Incorrect syntax near '" + part.Trim() + "'.");
                    string col = Column(m.Groups["col"].Value);
                    object wanted = Value(col, m.Groups["val"].Value, parameters);
                    found = found.Where(r => r[col] != null && Same(r[col], wanted)).ToList();
                }
            }
            return found.ToList();
        }

        /// <summary>A @parameter or a number, as the column's type.</summary>
        private static object Value(string col, string text, Dictionary<string, object> parameters)
        {
            object value;
            // Text without a leading @ must parse as a whole number. A quoted string literal such
            // as 'a.pdf', or NULL, throws FormatException here rather than a SqlError. SQL Server
            // instead accepts a string literal as a value and treats NULL as the null value.
            if (!text.StartsWith("@"))
                value = long.Parse(text);
            else if (!parameters.TryGetValue(text, out value))
                throw new SqlError(137, "Must declare the scalar variable \"" + text + "\".");
            return value == null || Schema[col] == typeof(byte[]) ? value : Convert.ChangeType(value, Schema[col]);
        }

        /// <summary>Strings compare without case, as under SQL Server's default collation.</summary>
        private static bool Same(object a, object b)
        {
            if (a is string s && b is string t)
                return s.Equals(t, StringComparison.OrdinalIgnoreCase);
            return Equals(a, b);
        }
    }
}
