// Stands in for SQL Server (tests and development of this project): the catalog of tables with
// their declared SQL Server types, functions and procedures, and the rows kept in SQLite.
using System.Globalization;
using Microsoft.Data.Sqlite;
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServer;

public sealed class Col
{
    public string Name; public ST T; public bool Nullable = true; public ScalarExpression Default; public bool Identity; public long Seed = 1, Incr = 1;
}

public sealed class Table
{
    public string Name; public List<Col> Cols = new();
    public Dictionary<string, int> Idx = new(StringComparer.OrdinalIgnoreCase);
    public string Q => "[" + Name + "]";
}

public sealed class Routine
{
    public string Name; public IList<ProcedureParameter> Params; public IList<TSqlStatement> Body; public ST Returns;
}

public static class Catalog
{
    public static readonly Dictionary<string, Table> Tables = new(StringComparer.OrdinalIgnoreCase);
    public static readonly Dictionary<string, Routine> Funcs = new(StringComparer.OrdinalIgnoreCase), Procs = new(StringComparer.OrdinalIgnoreCase);
    public static string DbPath;
    public static readonly object Lock = new();

    public static Table Get(SchemaObjectName n)
    {
        lock (Lock) if (Tables.TryGetValue(n.BaseIdentifier.Value, out var t)) return t;
        throw new SqlErr(208, $"Invalid object name '{n.BaseIdentifier.Value}'.");
    }

    public static SqliteConnection Open()
    {
        var c = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = DbPath, DefaultTimeout = 60, Pooling = false }.ToString());
        c.Open();
        c.CreateCollation("TSQL", (a, b) => Conv.CmpStr(a, b));
        using var cmd = c.CreateCommand();
        cmd.CommandText = "PRAGMA busy_timeout=60000; PRAGMA synchronous=OFF;";
        cmd.ExecuteNonQuery();
        return c;
    }

    /// <summary>Records a CREATE TABLE/FUNCTION/PROCEDURE in memory; when persist, also creates it in SQLite.</summary>
    public static void Define(TSqlStatement st, string text, SqliteConnection db, bool persist)
    {
        switch (st)
        {
            case CreateTableStatement ct:
                {
                    var t = new Table { Name = ct.SchemaObjectName.BaseIdentifier.Value };
                    var pk = new List<string>();
                    foreach (var cd in ct.Definition.ColumnDefinitions)
                    {
                        var c = new Col { Name = cd.ColumnIdentifier.Value, T = Types.Of(cd.DataType, 1) };
                        if (cd.IdentityOptions != null)
                        {
                            c.Identity = true; c.Nullable = false;
                            if (cd.IdentityOptions.IdentitySeed != null) c.Seed = long.Parse(((Literal)Unparen(cd.IdentityOptions.IdentitySeed)).Value);
                            if (cd.IdentityOptions.IdentityIncrement != null) c.Incr = long.Parse(((Literal)Unparen(cd.IdentityOptions.IdentityIncrement)).Value);
                        }
                        if (cd.DefaultConstraint != null) c.Default = cd.DefaultConstraint.Expression;
                        foreach (var k in cd.Constraints)
                        {
                            if (k is NullableConstraintDefinition nc) c.Nullable = nc.Nullable;
                            if (k is UniqueConstraintDefinition u && u.IsPrimaryKey) { pk.Add(c.Name); c.Nullable = false; }
                            if (k is DefaultConstraintDefinition dc) c.Default = dc.Expression;
                        }
                        t.Idx[c.Name] = t.Cols.Count; t.Cols.Add(c);
                    }
                    foreach (var k in ct.Definition.TableConstraints)
                        if (k is UniqueConstraintDefinition u && u.IsPrimaryKey)
                            foreach (var c in u.Columns) { var n = c.Column.MultiPartIdentifier.Identifiers[^1].Value; pk.Add(n); if (t.Idx.TryGetValue(n, out int i)) t.Cols[i].Nullable = false; }
                    if (persist)
                    {
                        var cols = t.Cols.Select(c => $"[{c.Name}]{(c.T.IsStr ? " COLLATE TSQL" : "")}{(c.Nullable ? "" : " NOT NULL")}").ToList();
                        if (pk.Count > 0) cols.Add($"CONSTRAINT [PK_{t.Name}] PRIMARY KEY ({string.Join(",", pk.Select(p => "[" + p + "]"))})");
                        Exec(db, $"CREATE TABLE {t.Q} ({string.Join(", ", cols)})");
                    }
                    lock (Lock) Tables[t.Name] = t;
                    break;
                }
            case FunctionStatementBody f:
                {
                    var r = new Routine { Name = f.Name.BaseIdentifier.Value, Params = f.Parameters, Body = f.StatementList?.Statements ?? new List<TSqlStatement>(), Returns = f.ReturnType is ScalarFunctionReturnType sr ? Types.Of(sr.DataType, 1) : throw new SqlErr(102, "Only scalar functions are supported.") };
                    lock (Lock) Funcs[r.Name] = r;
                    break;
                }
            case ProcedureStatementBody p:
                {
                    var r = new Routine { Name = p.ProcedureReference.Name.BaseIdentifier.Value, Params = p.Parameters, Body = p.StatementList?.Statements ?? new List<TSqlStatement>() };
                    lock (Lock) Procs[r.Name] = r;
                    break;
                }
            default: return;
        }
        if (persist) { using var cmd = db.CreateCommand(); cmd.CommandText = "INSERT INTO __ddl(sql) VALUES ($s)"; cmd.Parameters.AddWithValue("$s", text); cmd.ExecuteNonQuery(); }
    }

    static ScalarExpression Unparen(ScalarExpression e) => e is ParenthesisExpression p ? Unparen(p.Expression) : e is UnaryExpression u && u.UnaryExpressionType == UnaryExpressionType.Negative ? u : e;

    public static void Exec(SqliteConnection db, string sql)
    {
        using var cmd = db.CreateCommand(); cmd.CommandText = sql; cmd.ExecuteNonQuery();
    }

    /// <summary>Loads the definitions kept in an existing database file.</summary>
    public static void Load(SqliteConnection db)
    {
        var texts = new List<string>();
        using (var cmd = db.CreateCommand())
        {
            cmd.CommandText = "SELECT sql FROM __ddl ORDER BY rowid";
            using var r = cmd.ExecuteReader();
            while (r.Read()) texts.Add(r.GetString(0));
        }
        foreach (var t in texts) foreach (var st in Parser.Parse(t)) Define(st, null, db, false);
    }

    // ---- values as stored in SQLite ---------------------------------------------------------
    public static object ToDb(object v, ST t) => v switch
    {
        null => DBNull.Value, decimal d => Conv.Rescale(d, t.K == K.Money ? 4 : t.S).ToString(CultureInfo.InvariantCulture),
        DateTime dt => dt.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture), _ => v
    };
    public static object FromDb(object v, ST t)
    {
        if (v is DBNull || v == null) return null;
        switch (t.K)
        {
            case K.Decimal: case K.Money: return v is string s ? decimal.Parse(s, NumberStyles.Float, CultureInfo.InvariantCulture) : Convert.ToDecimal(v, CultureInfo.InvariantCulture);
            case K.DateTime: return v is string ds ? DateTime.Parse(ds, CultureInfo.InvariantCulture) : v;
            case K.Float: return Convert.ToDouble(v, CultureInfo.InvariantCulture);
            default:
                if (t.IsInt) return Convert.ToInt64(v, CultureInfo.InvariantCulture);
                if (t.IsStr) return v is byte[] b ? Conv.Ansi.GetString(b) : Convert.ToString(v, CultureInfo.InvariantCulture);
                return v is string bs ? Conv.Ansi.GetBytes(bs) : v;
        }
    }
}

public static class Types
{
    /// <summary>The type a declaration names; defLen is the length of CHAR/VARCHAR without one (1 in DECLARE, 30 in CAST).</summary>
    public static ST Of(DataTypeReference d, int defLen)
    {
        string name = (d is SqlDataTypeReference sd ? sd.SqlDataTypeOption.ToString() : d.Name.BaseIdentifier.Value).ToUpperInvariant();
        var ps = (d as ParameterizedDataTypeReference)?.Parameters ?? new List<Literal>();
        int P(int i, int def) => ps.Count > i ? (ps[i] is MaxLiteral ? -1 : int.Parse(ps[i].Value)) : def;
        return name switch
        {
            "INT" or "INTEGER" => ST.Int, "BIGINT" => ST.BigInt, "SMALLINT" => ST.SmallInt, "TINYINT" => ST.TinyInt, "BIT" => ST.Bit,
            "NUMERIC" or "DECIMAL" or "DEC" => ST.Dec(P(0, 18), P(1, 0)),
            "MONEY" or "SMALLMONEY" => ST.Money, "FLOAT" or "REAL" => ST.Float,
            "DATETIME" or "SMALLDATETIME" or "DATE" or "DATETIME2" or "TIME" => ST.DateTime,
            "CHAR" or "CHARACTER" => new ST(K.Char, P(0, defLen)), "VARCHAR" => new ST(K.VarChar, P(0, defLen)),
            "NCHAR" => new ST(K.NChar, P(0, defLen)), "NVARCHAR" or "SYSNAME" => new ST(K.NVarChar, name == "SYSNAME" ? 128 : P(0, defLen)),
            "TEXT" => new ST(K.Text, -1), "NTEXT" => new ST(K.NText, -1), "IMAGE" => ST.Image,
            "VARBINARY" => new ST(K.VarBinary, P(0, defLen)), "BINARY" => new ST(K.Binary, P(0, defLen)),
            "UNIQUEIDENTIFIER" => new ST(K.NVarChar, 36),
            _ => throw new SqlErr(2715, $"Column, parameter, or variable: cannot find data type {name}.")
        };
    }
}

public static class Parser
{
    static readonly Dictionary<string, IList<TSqlStatement>> Cache = new();
    /// <summary>Parses one batch (no GO inside) into its statements; raises SQL Server's syntax error.</summary>
    public static IList<TSqlStatement> Parse(string sql)
    {
        lock (Cache) if (Cache.TryGetValue(sql, out var c)) return c;
        var p = new TSql160Parser(true);
        var frag = p.Parse(new StringReader(sql), out IList<ParseError> errs);
        if (errs.Count > 0) throw new SqlErr(102, errs[0].Message, 15);
        var list = ((TSqlScript)frag).Batches.SelectMany(b => b.Statements).ToList();
        lock (Cache) { if (Cache.Count > 2000) Cache.Clear(); Cache[sql] = list; }
        return list;
    }
}
