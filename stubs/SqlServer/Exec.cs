// Stands in for SQL Server (tests and development of this project): one connection's session and
// the interpreter of T-SQL statements (DML, variables, IF/WHILE, cursors, procedures, transactions).
using Microsoft.Data.Sqlite;
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServer;

public interface IOut
{
    void Result(Result r);
    void Done(ushort cmd, long count);
    /// <summary>An error that ends only its statement; the batch goes on.</summary>
    void Error(SqlErr e, ushort cmd);
    /// <summary>Transaction change: 8 begin, 9 commit, 10 rollback.</summary>
    void Tran(byte type, long oldId, long newId);
}

public sealed class Result { public string[] Names; public ST[] Types; public List<object[]> Rows; }
public sealed class Var { public ST T; public object V; }
public sealed class Cursor { public SelectStatement Select; public Result Rows; public int Pos; }

public sealed class Session : IDisposable
{
    public readonly SqliteConnection Db = Catalog.Open();
    public IOut Out;
    public string TranName; public long TranId; public int TranCount; bool Started;
    static long nextTran;
    public readonly Dictionary<string, Cursor> Cursors = new(StringComparer.OrdinalIgnoreCase);
    public long FetchStatus = -1, RowCount, Identity, LastError;
    public int TryDepth;
    public readonly Dictionary<string, List<object[]>> Cache = new(StringComparer.OrdinalIgnoreCase);
    public bool Typing; public int Depth;

    public void Dispose() { try { if (Started) Sql("ROLLBACK"); } catch { } Db.Dispose(); }

    public void Sql(string sql) { using var c = Db.CreateCommand(); c.CommandText = sql; Wrap(() => c.ExecuteNonQuery()); }

    // Like SQL Server, BEGIN TRAN locks nothing: the SQLite transaction starts with the first
    // statement run inside it (Open), so other connections may write until then.
    public void Begin(string name)
    {
        if (TranCount == 0) { TranId = Interlocked.Increment(ref nextTran); TranName = name ?? ""; Cache.Clear(); Out?.Tran(8, 0, TranId); }
        TranCount++;
    }
    public void Commit()
    {
        if (TranCount == 0) throw new SqlErr(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.");
        if (--TranCount == 0) { if (Started) Sql("COMMIT"); Started = false; Out?.Tran(9, TranId, 0); }
    }
    public void Open() { if (TranCount > 0 && !Started) { Sql("BEGIN IMMEDIATE"); Started = true; } }
    public void Rollback(string name)
    {
        if (TranCount == 0) throw new SqlErr(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.");
        if (!string.IsNullOrEmpty(name) && TranName != "" && name != TranName)
            throw new SqlErr(6401, $"Cannot roll back {name}. No transaction or savepoint of that name was found.");
        if (Started) Sql("ROLLBACK"); Started = false; TranCount = 0; Cache.Clear(); Out?.Tran(10, TranId, 0);
    }
    /// <summary>sp_reset_connection: a pooled connection starts clean.</summary>
    public void Reset()
    {
        if (TranCount > 0) { try { if (Started) Sql("ROLLBACK"); } catch { } TranCount = 0; Started = false; }
        Cursors.Clear(); Cache.Clear(); FetchStatus = -1;
    }

    /// <summary>Runs one statement's writes all or nothing.</summary>
    public void Atomic(Action a)
    {
        bool own = TranCount == 0;
        Sql(own ? "BEGIN IMMEDIATE" : "SAVEPOINT stmt");
        try { a(); Sql(own ? "COMMIT" : "RELEASE stmt"); }
        catch
        {
            Cache.Clear();
            try { if (own) Sql("ROLLBACK"); else { Sql("ROLLBACK TO stmt"); Sql("RELEASE stmt"); } } catch { }
            throw;
        }
    }

    public static void Wrap(Action a)
    {
        try { a(); }
        catch (SqliteException e)
        {
            string m = e.Message;
            if (m.Contains("UNIQUE constraint failed"))
            {
                var t = System.Text.RegularExpressions.Regex.Match(m, @"failed: (\w+)\.").Groups[1].Value;
                throw new SqlErr(2627, $"Violation of PRIMARY KEY constraint 'PK_{t}'. Cannot insert duplicate key in object 'dbo.{t}'.", 14);
            }
            if (m.Contains("NOT NULL constraint failed"))
            {
                var g = System.Text.RegularExpressions.Regex.Match(m, @"failed: (\w+)\.(\w+)").Groups;
                throw new SqlErr(515, $"Cannot insert the value NULL into column '{g[2].Value}', table 'ERP.dbo.{g[1].Value}'; column does not allow nulls. INSERT fails.");
            }
            if (e.SqliteErrorCode == 5 || e.SqliteErrorCode == 6) throw new SqlErr(1222, "Lock request time out period exceeded.");
            throw new SqlErr(50000, "SQLite: " + m);
        }
    }

    public List<object[]> Scan(Table t)
    {
        if (Cache.TryGetValue(t.Name, out var l)) return l;
        l = new List<object[]>();
        using var c = Db.CreateCommand();
        c.CommandText = $"SELECT rowid, {string.Join(",", t.Cols.Select(x => "[" + x.Name + "]"))} FROM {t.Q}";
        Wrap(() =>
        {
            using var r = c.ExecuteReader();
            int n = t.Cols.Count;
            while (r.Read())
            {
                var a = new object[n + 1];
                for (int i = 0; i < n; i++) a[i] = Catalog.FromDb(r.GetValue(i + 1), t.Cols[i].T);
                a[n] = r.GetInt64(0);
                l.Add(a);
            }
        });
        Cache[t.Name] = l;
        return l;
    }

    public void Insert(Table t, object[] vals)
    {
        using var c = Db.CreateCommand();
        c.CommandText = $"INSERT INTO {t.Q} ({string.Join(",", t.Cols.Select(x => "[" + x.Name + "]"))}) VALUES ({string.Join(",", t.Cols.Select((x, i) => "$p" + i))})";
        for (int i = 0; i < vals.Length; i++) c.Parameters.AddWithValue("$p" + i, Catalog.ToDb(vals[i], t.Cols[i].T));
        Wrap(() => c.ExecuteNonQuery());
        Cache.Remove(t.Name);
    }
    public void Update(Table t, long rowid, List<(int col, object v)> sets)
    {
        if (sets.Count == 0) return;
        using var c = Db.CreateCommand();
        c.CommandText = $"UPDATE {t.Q} SET {string.Join(",", sets.Select((s, i) => $"[{t.Cols[s.col].Name}]=$p{i}"))} WHERE rowid=$rid";
        for (int i = 0; i < sets.Count; i++) c.Parameters.AddWithValue("$p" + i, Catalog.ToDb(sets[i].v, t.Cols[sets[i].col].T));
        c.Parameters.AddWithValue("$rid", rowid);
        Wrap(() => c.ExecuteNonQuery());
        Cache.Remove(t.Name);
    }
    public void Delete(Table t, long rowid)
    {
        using var c = Db.CreateCommand();
        c.CommandText = $"DELETE FROM {t.Q} WHERE rowid=$rid";
        c.Parameters.AddWithValue("$rid", rowid);
        Wrap(() => c.ExecuteNonQuery());
        Cache.Remove(t.Name);
    }

    /// <summary>Runs a batch; client parameters become variables of the batch.</summary>
    public void RunBatch(string sql, Dictionary<string, Var> vars)
    {
        var ex = new Exec(this, vars) { Text = sql };
        ex.Run(Parser.Parse(sql));
    }
}

public sealed partial class Exec
{
    readonly Session S;
    readonly Dictionary<string, Var> Vars;
    public string Text;
    public V? Ret; public bool Returned;
    bool brk, cont;
    SqlErr lastErr;

    public Exec(Session s, Dictionary<string, Var> vars) { S = s; Vars = vars ?? new(StringComparer.OrdinalIgnoreCase); }

    public void Run(IList<TSqlStatement> sts)
    {
        foreach (var st in sts) { if (Returned || brk || cont) return; Stmt(st); }
    }

    // Errors that end only the statement on SQL Server; the others (conversion, missing object...) end the batch.
    static readonly HashSet<int> StatementErrors = new() { 2627, 2601, 515, 8152, 8134, 512, 547, 220, 8115 };

    void Stmt(TSqlStatement st)
    {
        if (S.Depth == 0) S.Cache.Clear();
        S.Open();
        try { Stmt1(st); if (st is not (IfStatement or WhileStatement or BeginEndBlockStatement or TryCatchStatement)) S.LastError = 0; }
        catch (SqlErr e) when (S.Depth == 0 && S.TryDepth == 0 && StatementErrors.Contains(e.Number) && e.Data["reported"] == null)
        {
            e.Data["reported"] = true; S.LastError = e.Number;
            S.Out.Error(e, st switch { InsertStatement => 0xC3, UpdateStatement => 0xC5, DeleteStatement => 0xC4, _ => 0xC1 });
        }
    }

    void Stmt1(TSqlStatement st)
    {
        switch (st)
        {
            case SelectStatement sel:
                if (sel.QueryExpression is QuerySpecification qs && qs.SelectElements.Any(e => e is SelectSetVariable))
                    S.Out.Done(0xC1, S.RowCount = Assign(qs));
                else { var r = RunQuery(sel.QueryExpression, null); S.Out.Result(r); S.Out.Done(0xC1, S.RowCount = r.Rows.Count); }
                break;
            case InsertStatement ins: { long n = 0; S.Atomic(() => n = Insert(ins.InsertSpecification)); S.Out.Done(0xC3, S.RowCount = n); break; }
            case UpdateStatement up: { long n = 0; S.Atomic(() => n = Update(up.UpdateSpecification)); S.Out.Done(0xC5, S.RowCount = n); break; }
            case DeleteStatement del: { long n = 0; S.Atomic(() => n = Delete(del.DeleteSpecification)); S.Out.Done(0xC4, S.RowCount = n); break; }
            case DeclareVariableStatement dv:
                foreach (var d in dv.Declarations)
                {
                    Vars[d.VariableName.Value] = new Var { T = Types.Of(d.DataType, 1) };
                    if (d.Value != null) SetVar(d.VariableName.Value, Eval(d.Value, null), AssignmentKind.Equals);
                }
                break;
            case SetVariableStatement sv:
                if (sv.Expression == null) throw new SqlErr(40000, "SET of this form is not supported by the SQL Server stand-in.");
                SetVar(sv.Variable.Name, Eval(sv.Expression, null), sv.AssignmentKind);
                break;
            case IfStatement i:
                if (Pred(i.Predicate, null) == true) Stmt(i.ThenStatement);
                else if (i.ElseStatement != null) Stmt(i.ElseStatement);
                break;
            case WhileStatement w:
                while (!Returned && Pred(w.Predicate, null) == true)
                {
                    Stmt(w.Statement);
                    cont = false;
                    if (brk) { brk = false; break; }
                }
                break;
            case BeginEndBlockStatement b: Run(b.StatementList.Statements); break;
            case BreakStatement: brk = true; break;
            case ContinueStatement: cont = true; break;
            case ReturnStatement r: Ret = r.Expression == null ? null : Eval(r.Expression, null); Returned = true; break;
            case DeclareCursorStatement dc: S.Cursors[dc.Name.Value] = new Cursor { Select = dc.CursorDefinition.Select }; break;
            case OpenCursorStatement o:
                {
                    var c = Cur(o.Cursor);
                    if (c.Rows != null) throw new SqlErr(16905, "The cursor is already open.");
                    c.Rows = RunQuery(c.Select.QueryExpression, null); c.Pos = 0;
                    break;
                }
            case FetchCursorStatement f:
                {
                    var c = Cur(f.Cursor);
                    if (c.Rows == null) throw new SqlErr(16917, "Cursor is not open.");
                    if (c.Pos < c.Rows.Rows.Count)
                    {
                        var row = c.Rows.Rows[c.Pos++];
                        if (f.IntoVariables.Count != row.Length) throw new SqlErr(16924, "Cursorfetch: The number of variables declared in the INTO list must match that of selected columns.");
                        for (int i = 0; i < row.Length; i++) SetVar(f.IntoVariables[i].Name, new V(row[i], c.Rows.Types[i]), AssignmentKind.Equals);
                        S.FetchStatus = 0;
                    }
                    else { c.Pos = c.Rows.Rows.Count + 1; S.FetchStatus = -1; }
                    break;
                }
            case CloseCursorStatement cc: Cur(cc.Cursor).Rows = null; break;
            case DeallocateCursorStatement da: Cur(da.Cursor); S.Cursors.Remove(da.Cursor.Name.Value); break;
            case CreateTableStatement or FunctionStatementBody or ProcedureStatementBody:
                Catalog.Define(st, Text.Substring(st.StartOffset, st.FragmentLength), S.Db, true);
                break;
            case ExecuteStatement ex:
                {
                    if (ex.ExecuteSpecification.ExecutableEntity is not ExecutableProcedureReference pr || pr.ProcedureReference?.ProcedureReference == null)
                        throw new SqlErr(40000, "Only EXEC of a procedure by name is supported by the SQL Server stand-in.");
                    var args = pr.Parameters.Select(p => (p.Variable?.Name, Eval(p.ParameterValue, null))).ToList();
                    long rc = CallProc(pr.ProcedureReference.ProcedureReference.Name.BaseIdentifier.Value, args);
                    if (ex.ExecuteSpecification.Variable != null) SetVar(ex.ExecuteSpecification.Variable.Name, new V(rc, ST.Int), AssignmentKind.Equals);
                    break;
                }
            case BeginTransactionStatement bt: S.Begin(bt.Name?.Identifier?.Value); break;
            case CommitTransactionStatement: S.Commit(); break;
            case RollbackTransactionStatement rt: S.Rollback(S.TranCount > 0 && rt.Name != null ? S.TranName : null); break;
            case TryCatchStatement tc:
                S.TryDepth++;
                try { Run(tc.TryStatements.Statements); }
                catch (SqlErr e) { S.TryDepth--; lastErr = e; Run(tc.CatchStatements.Statements); S.TryDepth++; }
                finally { S.TryDepth--; }
                break;
            case RaiseErrorStatement re: throw new SqlErr(50000, Eval(re.FirstParameter, null).ToString(), (byte)Math.Clamp(Convert.ToInt32(Eval(re.SecondParameter, null).O), 0, 16));
            case ThrowStatement th:
                if (th.ErrorNumber == null) throw lastErr ?? new SqlErr(10704, "To rethrow an error, a THROW statement must be used inside a CATCH block.");
                throw new SqlErr(Convert.ToInt32(Eval(th.ErrorNumber, null).O), Eval(th.Message, null).ToString());
            case PrintStatement or PredicateSetStatement or SetTransactionIsolationLevelStatement or CreateIndexStatement
                or AlterTableStatement or UseStatement or SaveTransactionStatement or SetOnOffStatement or SetCommandStatement or AlterDatabaseSetStatement:
                break;
            default: throw new SqlErr(40000, $"Statement {st.GetType().Name} is not supported by the SQL Server stand-in.");
        }
    }

    Cursor Cur(CursorId id) => S.Cursors.TryGetValue(id.Name.Value, out var c) ? c : throw new SqlErr(16916, $"A cursor with the name '{id.Name.Value}' does not exist.");

    void SetVar(string name, V v, AssignmentKind kind)
    {
        if (!Vars.TryGetValue(name, out var x)) throw new SqlErr(137, $"Must declare the scalar variable \"{name}\".", 15);
        if (kind != AssignmentKind.Equals) v = Arith(kind switch
        {
            AssignmentKind.AddEquals => BinaryExpressionType.Add, AssignmentKind.SubtractEquals => BinaryExpressionType.Subtract,
            AssignmentKind.MultiplyEquals => BinaryExpressionType.Multiply, AssignmentKind.DivideEquals => BinaryExpressionType.Divide,
            _ => BinaryExpressionType.Modulo
        }, new V(x.V, x.T), v);
        x.V = v.Null ? null : Conv.To(v, x.T);
    }

    /// <summary>Calls a stored procedure; args are (name or null, value); gives the return status.</summary>
    public long CallProc(string name, List<(string name, V v)> args)
    {
        Routine r;
        lock (Catalog.Lock) Catalog.Procs.TryGetValue(name, out r);
        if (r == null) throw new SqlErr(2812, $"Could not find stored procedure '{name}'.");
        var ex = new Exec(S, Bind(r, args)) { Text = Text };
        ex.Run(r.Body);
        return ex.Ret is V v && !v.Null ? (long)Conv.To(v, ST.Int) : 0;
    }

    Dictionary<string, Var> Bind(Routine r, List<(string name, V v)> args)
    {
        var vars = new Dictionary<string, Var>(StringComparer.OrdinalIgnoreCase);
        foreach (var a in args)
            if (a.name != null && !r.Params.Any(p => p.VariableName.Value.Equals(a.name, StringComparison.OrdinalIgnoreCase)))
                throw new SqlErr(8145, $"{a.name} is not a parameter for procedure {r.Name}.");
        for (int i = 0; i < r.Params.Count; i++)
        {
            var p = r.Params[i]; var t = Types.Of(p.DataType, 1); var x = new Var { T = t };
            int ai = args.FindIndex(a => a.name != null && a.name.Equals(p.VariableName.Value, StringComparison.OrdinalIgnoreCase));
            if (ai < 0 && i < args.Count && args[i].name == null) ai = i;
            if (ai >= 0) { if (!args[ai].v.Null) x.V = Conv.To(args[ai].v, t); }
            else if (p.Value != null) { var d = Eval(p.Value, null); x.V = d.Null ? null : Conv.To(d, t); }
            else throw new SqlErr(201, $"Procedure or function '{r.Name}' expects parameter '{p.VariableName.Value}', which was not supplied.");
            vars[p.VariableName.Value] = x;
        }
        return vars;
    }

    V CallFunc(Routine r, List<V> args)
    {
        if (S.Typing) return new V(null, r.Returns);
        if (args.Count != r.Params.Count) throw new SqlErr(313, $"An insufficient number of arguments were supplied for the procedure or function {r.Name}.");
        var ex = new Exec(S, Bind(r, args.Select(a => ((string)null, a)).ToList())) { Text = Text };
        S.Depth++;
        try { ex.Run(r.Body); } finally { S.Depth--; }
        return ex.Ret is V v ? Conv.Cast(v, r.Returns) : new V(null, r.Returns);
    }

    // ---- DML ----------------------------------------------------------------------------------
    static object ToCol(V v, Col c)
    {
        if (v.Null) return null;
        return Conv.To(v, c.T, false, true);
    }

    long Insert(InsertSpecification spec)
    {
        if (spec.Target is not NamedTableReference nt) throw new SqlErr(40000, "INSERT target not supported.");
        var t = Catalog.Get(nt.SchemaObject);
        int[] cols = spec.Columns.Count > 0
            ? spec.Columns.Select(c => ColIndex(t, c.MultiPartIdentifier.Identifiers[^1].Value)).ToArray()
            : Enumerable.Range(0, t.Cols.Count).Where(i => !t.Cols[i].Identity).ToArray();
        foreach (int ci in cols)
            if (t.Cols[ci].Identity) throw new SqlErr(544, $"Cannot insert explicit value for identity column in table '{t.Name}' when IDENTITY_INSERT is set to OFF.");
        var rows = new List<V?[]>();
        if (spec.InsertSource is ValuesInsertSource vs)
            foreach (var rv in vs.RowValues) rows.Add(rv.ColumnValues.Select(e => e is DefaultLiteral ? (V?)null : Eval(e, null)).ToArray());
        else if (spec.InsertSource is SelectInsertSource ss)
        {
            var r = RunQuery(ss.Select, null);
            foreach (var row in r.Rows) rows.Add(row.Select((o, i) => (V?)new V(o, r.Types[i])).ToArray());
            if (r.Types.Length != cols.Length) throw new SqlErr(213, "Column name or number of supplied values does not match table definition.");
        }
        else throw new SqlErr(40000, "INSERT source not supported.");
        foreach (var row in rows)
        {
            if (row.Length != cols.Length)
                throw new SqlErr(row.Length > cols.Length ? 110 : 109, row.Length > cols.Length
                    ? "There are fewer columns in the INSERT statement than values specified in the VALUES clause. The number of values in the VALUES clause must match the number of columns specified in the INSERT statement."
                    : "There are more columns in the INSERT statement than values specified in the VALUES clause. The number of values in the VALUES clause must match the number of columns specified in the INSERT statement.");
            var vals = new object[t.Cols.Count]; var set = new bool[t.Cols.Count];
            for (int i = 0; i < cols.Length; i++)
                if (row[i] is V v) { vals[cols[i]] = ToCol(v, t.Cols[cols[i]]); set[cols[i]] = true; }
            for (int i = 0; i < t.Cols.Count; i++)
            {
                var c = t.Cols[i];
                if (!set[i] && c.Identity)
                {
                    long next = (long)S.Scan(t).Where(a => a[i] != null).Select(a => Convert.ToDecimal(a[i])).DefaultIfEmpty(c.Seed - c.Incr).Max() + c.Incr;
                    vals[i] = ToCol(new V(next, ST.BigInt), c); S.Identity = next;
                }
                else if (!set[i] && c.Default != null) vals[i] = ToCol(Eval(c.Default, null), c);
                if (vals[i] == null && !c.Nullable)
                    throw new SqlErr(515, $"Cannot insert the value NULL into column '{c.Name}', table 'ERP.dbo.{t.Name}'; column does not allow nulls. INSERT fails.");
            }
            S.Insert(t, vals);
        }
        return rows.Count;
    }

    static int ColIndex(Table t, string name) => t.Idx.TryGetValue(name, out int i) ? i : throw new SqlErr(207, $"Invalid column name '{name}'.");

    /// <summary>The FROM list of an UPDATE/DELETE with the target's place in it.</summary>
    (IList<TableReference> refs, TableReference target) TargetRefs(TableReference target, FromClause from)
    {
        if (from == null) return (new[] { target }, target);
        string n = ((NamedTableReference)target).SchemaObject.BaseIdentifier.Value;
        var leaves = new List<NamedTableReference>();
        foreach (var r in from.TableReferences) Leaves(r, leaves);
        var hit = leaves.FirstOrDefault(l => l.Alias?.Value.Equals(n, StringComparison.OrdinalIgnoreCase) == true)
               ?? leaves.FirstOrDefault(l => l.SchemaObject.BaseIdentifier.Value.Equals(n, StringComparison.OrdinalIgnoreCase));
        if (hit != null) return (from.TableReferences, hit);
        return (new[] { target }.Concat(from.TableReferences).ToList(), target);
    }
    static void Leaves(TableReference r, List<NamedTableReference> l)
    {
        switch (r)
        {
            case NamedTableReference n: l.Add(n); break;
            case JoinTableReference j: Leaves(j.FirstTableReference, l); Leaves(j.SecondTableReference, l); break;
            case JoinParenthesisTableReference p: Leaves(p.Join, l); break;
        }
    }

    long Update(UpdateSpecification u)
    {
        var (refs, target) = TargetRefs(u.Target, u.FromClause);
        var f = From(refs, u.WhereClause?.SearchCondition, null);
        int k = f.Map[target]; var t = f.Srcs[k].Tab;
        var seen = new HashSet<long>(); var changes = new List<(long, List<(int, object)>)>();
        foreach (var row in f.Rows)
        {
            long rid = (long)row[k][^1];
            if (!seen.Add(rid)) continue;
            var sc = new Scope { Srcs = f.Srcs, Row = row };
            var sets = new List<(int, object)>();
            foreach (var clause in u.SetClauses)
            {
                if (clause is not AssignmentSetClause a) throw new SqlErr(40000, "SET clause not supported.");
                V nv = Eval(a.NewValue, sc);
                if (a.Column != null)
                {
                    int ci = ColIndex(t, a.Column.MultiPartIdentifier.Identifiers[^1].Value); var c = t.Cols[ci];
                    if (a.AssignmentKind != AssignmentKind.Equals) nv = Arith(a.AssignmentKind == AssignmentKind.AddEquals ? BinaryExpressionType.Add : BinaryExpressionType.Subtract, new V(row[k][ci], c.T), nv);
                    object o = ToCol(nv, c);
                    if (o == null && !c.Nullable) throw new SqlErr(515, $"Cannot insert the value NULL into column '{c.Name}', table 'ERP.dbo.{t.Name}'; column does not allow nulls. UPDATE fails.");
                    sets.Add((ci, o));
                }
                if (a.Variable != null) SetVar(a.Variable.Name, nv, AssignmentKind.Equals);
            }
            changes.Add((rid, sets));
        }
        foreach (var (rid, sets) in changes) S.Update(t, rid, sets);
        return changes.Count;
    }

    long Delete(DeleteSpecification d)
    {
        var (refs, target) = TargetRefs(d.Target, d.FromClause);
        var f = From(refs, d.WhereClause?.SearchCondition, null);
        int k = f.Map[target]; var t = f.Srcs[k].Tab;
        var ids = f.Rows.Select(r => (long)r[k][^1]).Distinct().ToList();
        foreach (var id in ids) S.Delete(t, id);
        return ids.Count;
    }
}
