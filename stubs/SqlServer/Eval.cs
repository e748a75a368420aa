// Stands in for SQL Server (tests and development of this project): SELECT (joins, subqueries,
// GROUP BY, ORDER BY, UNION) and expressions with SQL Server's types, NULL rules and functions.
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServer;

public sealed class Src
{
    public string Alias, Name; public Table Tab; public string[] Cols; public ST[] Types;
    public Dictionary<string, int> Idx;
    public bool Is(string q) => string.Equals(Alias ?? Name, q, StringComparison.OrdinalIgnoreCase);
}

public sealed class Scope { public Src[] Srcs; public object[][] Row; public Scope Outer; public List<object[][]> Group; }

public sealed class FromResult
{
    public Src[] Srcs; public List<object[][]> Rows; public Dictionary<TableReference, int> Map = new(ReferenceEqualityComparer.Instance);
    public List<object[]>[] Data;
    public List<BooleanExpression> Conj = new(); public long[] Need; public bool[] Done; public long Bound; public Scope Outer;
}

public sealed partial class Exec
{
    static readonly ConditionalWeakTable<TSqlFragment, List<ColumnReferenceExpression>> ColRefCache = new();
    static readonly ConditionalWeakTable<QuerySpecification, object> AggCache = new();
    static readonly Src[] NoSrcs = Array.Empty<Src>();

    sealed class ColRefs : TSqlFragmentVisitor
    {
        public readonly List<ColumnReferenceExpression> L = new();
        public override void Visit(ColumnReferenceExpression n) => L.Add(n);
    }
    sealed class AggFinder : TSqlFragmentVisitor
    {
        public bool Found;
        public override void ExplicitVisit(ScalarSubquery n) { }
        public override void ExplicitVisit(QueryDerivedTable n) { }
        public override void Visit(FunctionCall n) { if (n.CallTarget == null && IsAgg(n.FunctionName.Value)) Found = true; }
    }
    static bool IsAgg(string n) => n.ToUpperInvariant() is "COUNT" or "SUM" or "MAX" or "MIN" or "AVG" or "COUNT_BIG";

    bool HasAgg(QuerySpecification q) => (bool)AggCache.GetValue(q, x =>
    {
        var f = new AggFinder();
        foreach (var e in x.SelectElements) e.Accept(f);
        x.HavingClause?.Accept(f); x.OrderByClause?.Accept(f);
        return f.Found;
    });

    // ---- FROM -----------------------------------------------------------------------------------
    public FromResult From(IList<TableReference> refs, BooleanExpression where, Scope outer)
    {
        var f = new FromResult { Outer = outer };
        var srcs = new List<Src>(); var data = new List<List<object[]>>();
        foreach (var r in refs) Collect(r, f, srcs, data, outer);
        f.Srcs = srcs.ToArray(); f.Data = data.ToArray();
        Split(where, f.Conj);
        f.Need = f.Conj.Select(c => Need(c, f.Srcs)).ToArray(); f.Done = new bool[f.Conj.Count];
        var rows = new List<object[][]> { new object[f.Srcs.Length][] };
        foreach (var r in refs) rows = Extend(r, rows, f, outer, null, true);
        f.Bound = -1;
        f.Rows = Ready(rows, f);
        return f;
    }

    /// <summary>Applies the WHERE conditions whose tables are all bound (early filtering of joins).</summary>
    List<object[][]> Ready(List<object[][]> rows, FromResult f)
    {
        for (int i = 0; i < f.Conj.Count; i++)
            if (!f.Done[i] && (f.Need[i] & ~f.Bound) == 0)
            {
                f.Done[i] = true; var c = f.Conj[i];
                rows = rows.Where(row => Pred(c, new Scope { Srcs = f.Srcs, Row = row, Outer = f.Outer }) == true).ToList();
            }
        return rows;
    }

    void Collect(TableReference r, FromResult f, List<Src> srcs, List<List<object[]>> data, Scope outer)
    {
        switch (r)
        {
            case NamedTableReference n:
                {
                    var t = Catalog.Get(n.SchemaObject);
                    f.Map[r] = srcs.Count;
                    srcs.Add(new Src { Alias = n.Alias?.Value, Name = t.Name, Tab = t, Cols = t.Cols.Select(c => c.Name).ToArray(), Types = t.Cols.Select(c => c.T).ToArray(), Idx = t.Idx });
                    data.Add(S.Scan(t));
                    break;
                }
            case QueryDerivedTable d:
                {
                    var res = RunQuery(d.QueryExpression, outer);
                    var idx = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
                    for (int i = 0; i < res.Names.Length; i++) idx.TryAdd(res.Names[i], i);
                    f.Map[r] = srcs.Count;
                    srcs.Add(new Src { Alias = d.Alias?.Value, Name = d.Alias?.Value, Cols = res.Names, Types = res.Types, Idx = idx });
                    data.Add(res.Rows.Select(x => x.Append(null).ToArray()).ToList());
                    break;
                }
            case JoinTableReference j: Collect(j.FirstTableReference, f, srcs, data, outer); Collect(j.SecondTableReference, f, srcs, data, outer); break;
            case JoinParenthesisTableReference p: Collect(p.Join, f, srcs, data, outer); break;
            default: throw new SqlErr(40000, $"Table reference {r.GetType().Name} is not supported by the SQL Server stand-in.");
        }
    }

    static long Mask(TableReference r, FromResult f) => r switch
    {
        JoinTableReference j => Mask(j.FirstTableReference, f) | Mask(j.SecondTableReference, f),
        JoinParenthesisTableReference p => Mask(p.Join, f),
        _ => 1L << f.Map[r]
    };

    static void Split(BooleanExpression b, List<BooleanExpression> l)
    {
        if (b == null) return;
        if (b is BooleanBinaryExpression bb && bb.BinaryExpressionType == BooleanBinaryExpressionType.And) { Split(bb.FirstExpression, l); Split(bb.SecondExpression, l); }
        else if (b is BooleanParenthesisExpression p) Split(p.Expression, l);
        else l.Add(b);
    }

    /// <summary>The sources a condition reads (conservatively, subqueries included).</summary>
    static long Need(BooleanExpression c, Src[] srcs)
    {
        var refs = ColRefCache.GetValue(c, x => { var v = new ColRefs(); x.Accept(v); return v.L; });
        long m = 0;
        foreach (var cr in refs)
        {
            var ids = cr.MultiPartIdentifier?.Identifiers; if (ids == null) continue;
            for (int i = 0; i < srcs.Length; i++)
                if (ids.Count >= 2 ? srcs[i].Is(ids[^2].Value) : srcs[i].Idx.ContainsKey(ids[0].Value)) m |= 1L << i;
        }
        return m;
    }

    List<object[][]> Extend(TableReference r, List<object[][]> rows, FromResult f, Scope outer, BooleanExpression on, bool push)
    {
        bool Ok(object[][] row) => on == null || Pred(on, new Scope { Srcs = f.Srcs, Row = row, Outer = outer }) == true;
        var res = new List<object[][]>();
        switch (r)
        {
            case NamedTableReference or QueryDerivedTable:
                {
                    int k = f.Map[r]; var d = f.Data[k];
                    foreach (var row in rows)
                        foreach (var x in d) { var nr = (object[][])row.Clone(); nr[k] = x; if (Ok(nr)) res.Add(nr); }
                    f.Bound |= 1L << k;
                    return push ? Ready(res, f) : res;
                }
            case JoinParenthesisTableReference p: return Extend(p.Join, rows, f, outer, on, push);
            case UnqualifiedJoin u when u.UnqualifiedJoinType == UnqualifiedJoinType.CrossJoin:
                return Extend(u.SecondTableReference, Extend(u.FirstTableReference, rows, f, outer, null, push), f, outer, on, push);
            case QualifiedJoin q when q.QualifiedJoinType == QualifiedJoinType.Inner:
                res = Extend(q.SecondTableReference, Extend(q.FirstTableReference, rows, f, outer, null, push), f, outer, q.SearchCondition, push);
                return on == null ? res : res.Where(Ok).ToList();
            case QualifiedJoin q when q.QualifiedJoinType is QualifiedJoinType.LeftOuter or QualifiedJoinType.RightOuter:
                {
                    bool left = q.QualifiedJoinType == QualifiedJoinType.LeftOuter;
                    var (keep, opt) = left ? (q.FirstTableReference, q.SecondTableReference) : (q.SecondTableReference, q.FirstTableReference);
                    long optMask = Mask(opt, f);
                    foreach (var row in Extend(keep, rows, f, outer, null, push))
                    {
                        var m = Extend(opt, new List<object[][]> { row }, f, outer, q.SearchCondition, false);
                        if (m.Count == 0)
                        {
                            var nr = (object[][])row.Clone();
                            for (int i = 0; i < f.Srcs.Length; i++) if ((optMask & (1L << i)) != 0) nr[i] = new object[f.Srcs[i].Cols.Length + 1];
                            m.Add(nr);
                        }
                        res.AddRange(m);
                    }
                    f.Bound |= optMask;
                    if (on != null) res = res.Where(Ok).ToList();
                    return push ? Ready(res, f) : res;
                }
            default: throw new SqlErr(40000, $"Join {r.GetType().Name} is not supported by the SQL Server stand-in.");
        }
    }

    // ---- queries ----------------------------------------------------------------------------------
    public Result RunQuery(QueryExpression q, Scope outer)
    {
        switch (q)
        {
            case QuerySpecification qs: return Spec(qs, outer);
            case QueryParenthesisExpression p: return OrderResult(RunQuery(p.QueryExpression, outer), p.OrderByClause);
            case BinaryQueryExpression b when b.BinaryQueryExpressionType == BinaryQueryExpressionType.Union:
                {
                    var a = RunQuery(b.FirstQueryExpression, outer); var c = RunQuery(b.SecondQueryExpression, outer);
                    if (a.Types.Length != c.Types.Length) throw new SqlErr(205, "All queries combined using a UNION, INTERSECT or EXCEPT operator must have an equal number of expressions in their target lists.");
                    var types = a.Types.Select((t, i) => ST.Merge(t, c.Types[i])).ToArray();
                    var rows = a.Rows.Select(r => Fit(r, a.Types, types)).Concat(c.Rows.Select(r => Fit(r, c.Types, types))).ToList();
                    if (!b.All) rows = rows.DistinctBy(r => string.Join("\u0001", r.Select((o, i) => Conv.Key(new V(o, types[i]))))).ToList();
                    return OrderResult(new Result { Names = a.Names, Types = types, Rows = rows }, b.OrderByClause);
                }
            default: throw new SqlErr(40000, $"Query {q.GetType().Name} is not supported by the SQL Server stand-in.");
        }
    }

    static object[] Fit(object[] r, ST[] from, ST[] to)
    {
        var o = new object[r.Length];
        for (int i = 0; i < r.Length; i++) o[i] = r[i] == null || (from[i].K == to[i].K && to[i].K != K.Decimal) ? r[i] : Conv.To(new V(r[i], from[i]), to[i]);
        return o;
    }

    /// <summary>ORDER BY on a finished result (UNION): by output name or position.</summary>
    static Result OrderResult(Result r, OrderByClause ob)
    {
        if (ob == null) return r;
        var keys = ob.OrderByElements.Select(e => (OutIndex(e.Expression, r.Names) ?? throw new SqlErr(104, "ORDER BY items must appear in the select list if the statement contains a UNION, INTERSECT or EXCEPT operator."), e.SortOrder == SortOrder.Descending)).ToList();
        r.Rows = r.Rows.Order(Comparer<object[]>.Create((x, y) =>
        {
            foreach (var (i, desc) in keys) { int c = Conv.Order(new V(x[i], r.Types[i]), new V(y[i], r.Types[i])); if (c != 0) return desc ? -c : c; }
            return 0;
        })).ToList();
        return r;
    }

    static int? OutIndex(ScalarExpression e, string[] names)
    {
        if (e is IntegerLiteral il) return int.Parse(il.Value) - 1;
        if (e is ColumnReferenceExpression c && c.MultiPartIdentifier?.Count == 1)
        {
            int i = Array.FindIndex(names, n => n.Equals(c.MultiPartIdentifier.Identifiers[0].Value, StringComparison.OrdinalIgnoreCase));
            if (i >= 0) return i;
        }
        return null;
    }

    sealed class Item { public string Name; public ScalarExpression E; public int Src = -1, Col; }

    List<Scope> Contexts(QuerySpecification qs, Scope outer, out Src[] srcs)
    {
        List<object[][]> rows;
        if (qs.FromClause == null)
        {
            srcs = NoSrcs; rows = new List<object[][]> { Array.Empty<object[]>() };
            if (qs.WhereClause != null) rows = rows.Where(r => Pred(qs.WhereClause.SearchCondition, new Scope { Srcs = NoSrcs, Row = r, Outer = outer }) == true).ToList();
        }
        else { var f = From(qs.FromClause.TableReferences, qs.WhereClause?.SearchCondition, outer); srcs = f.Srcs; rows = f.Rows; }
        var s = srcs;
        if (!(qs.GroupByClause != null || HasAgg(qs)))
            return rows.Select(r => new Scope { Srcs = s, Row = r, Outer = outer }).ToList();
        var groups = new List<List<object[][]>>();
        if (qs.GroupByClause == null) groups.Add(rows);
        else
        {
            var exprs = qs.GroupByClause.GroupingSpecifications.Select(g => g is ExpressionGroupingSpecification eg ? eg.Expression : throw new SqlErr(40000, "GROUP BY form not supported.")).ToList();
            var byKey = new Dictionary<string, List<object[][]>>();
            foreach (var r in rows)
            {
                var sc = new Scope { Srcs = s, Row = r, Outer = outer };
                string key = string.Join("\u0001", exprs.Select(e => Conv.Key(Eval(e, sc))));
                if (!byKey.TryGetValue(key, out var g)) { byKey[key] = g = new(); groups.Add(g); }
                g.Add(r);
            }
        }
        var ctx = groups.Select(g => new Scope { Srcs = s, Row = g.Count > 0 ? g[0] : new object[s.Length][], Group = g, Outer = outer }).ToList();
        if (qs.HavingClause != null) ctx = ctx.Where(c => Pred(qs.HavingClause.SearchCondition, c) == true).ToList();
        return ctx;
    }

    long Top(QuerySpecification qs) => qs.TopRowFilter == null ? long.MaxValue : (long)Conv.To(Eval(qs.TopRowFilter.Expression, null), ST.BigInt);

    /// <summary>SELECT @v = … : each row assigns in turn; no row leaves the variables as they were.</summary>
    long Assign(QuerySpecification qs)
    {
        var ctx = Contexts(qs, null, out _);
        long n = 0, top = Top(qs);
        foreach (var c in ctx)
        {
            if (n >= top) break;
            foreach (var e in qs.SelectElements)
                if (e is SelectSetVariable sv) SetVar(sv.Variable.Name, Eval(sv.Expression, c), sv.AssignmentKind);
                else throw new SqlErr(141, "A SELECT statement that assigns a value to a variable must not be combined with data-retrieval operations.");
            n++;
        }
        return n;
    }

    Result Spec(QuerySpecification qs, Scope outer)
    {
        var ctx = Contexts(qs, outer, out var srcs);
        var items = new List<Item>();
        foreach (var e in qs.SelectElements)
        {
            switch (e)
            {
                case SelectScalarExpression se:
                    items.Add(new Item { E = se.Expression, Name = se.ColumnName?.Value ?? (se.Expression is ColumnReferenceExpression cr && cr.MultiPartIdentifier != null ? cr.MultiPartIdentifier.Identifiers[^1].Value : "") });
                    break;
                case SelectStarExpression st:
                    {
                        bool any = false;
                        for (int k = 0; k < srcs.Length; k++)
                        {
                            if (st.Qualifier != null && !srcs[k].Is(st.Qualifier.Identifiers[^1].Value)) continue;
                            any = true;
                            for (int i = 0; i < srcs[k].Cols.Length; i++) items.Add(new Item { Name = srcs[k].Cols[i], Src = k, Col = i });
                        }
                        if (!any) throw new SqlErr(263, "Must specify table to select from.");
                        break;
                    }
                default: throw new SqlErr(141, "A SELECT statement that assigns a value to a variable must not be combined with data-retrieval operations.");
            }
        }
        V Item(Item it, Scope c) => it.Src >= 0 ? new V(c.Row[it.Src]?[it.Col], srcs[it.Src].Types[it.Col]) : Eval(it.E, c);
        var outRows = new List<(V[] vals, Scope c)>(ctx.Count);
        foreach (var c in ctx) outRows.Add((items.Select(it => Item(it, c)).ToArray(), c));
        var types = new ST[items.Count];
        if (outRows.Count == 0)
        {
            bool was = S.Typing; S.Typing = true;
            try
            {
                var nc = new Scope { Srcs = srcs, Row = new object[srcs.Length][], Outer = outer, Group = qs.GroupByClause != null || HasAgg(qs) ? new() : null };
                for (int i = 0; i < items.Count; i++) types[i] = Item(items[i], nc).T;
            }
            finally { S.Typing = was; }
        }
        else foreach (var (vals, _) in outRows) for (int i = 0; i < vals.Length; i++) types[i] = ST.Merge(types[i], vals[i].T);
        var names = items.Select(i => i.Name).ToArray();
        if (qs.OrderByClause != null)
        {
            var obs = qs.OrderByClause.OrderByElements;
            var keyIdx = obs.Select(o => OutIndex(o.Expression, names)).ToArray();
            var keyed = outRows.Select(r => (r, k: obs.Select((o, j) => keyIdx[j] is int oi ? r.vals[oi] : Eval(o.Expression, r.c)).ToArray())).ToList();
            outRows = keyed.Order(Comparer<(ValueTuple<V[], Scope> r, V[] k)>.Create((x, y) =>
            {
                for (int j = 0; j < obs.Count; j++) { int c = Conv.Order(x.k[j], y.k[j]); if (c != 0) return obs[j].SortOrder == SortOrder.Descending ? -c : c; }
                return 0;
            })).Select(x => x.r).ToList();
        }
        var rows = outRows.Select(r => Fit(r.vals.Select(v => v.O).ToArray(), r.vals.Select(v => v.T).ToArray(), types)).ToList();
        if (qs.UniqueRowFilter == UniqueRowFilter.Distinct)
            rows = rows.DistinctBy(r => string.Join("\u0001", r.Select((o, i) => Conv.Key(new V(o, types[i]))))).ToList();
        long top = Top(qs);
        if (rows.Count > top) rows = rows.Take((int)top).ToList();
        return new Result { Names = names, Types = types, Rows = rows };
    }

    // ---- predicates -------------------------------------------------------------------------------
    bool? Pred(BooleanExpression b, Scope sc)
    {
        switch (b)
        {
            case BooleanComparisonExpression c:
                {
                    V x = Eval(c.FirstExpression, sc), y = Eval(c.SecondExpression, sc);
                    if (x.Null || y.Null) return null;
                    int r = Conv.Compare(x, y);
                    return c.ComparisonType switch
                    {
                        BooleanComparisonType.Equals => r == 0, BooleanComparisonType.GreaterThan => r > 0, BooleanComparisonType.LessThan => r < 0,
                        BooleanComparisonType.GreaterThanOrEqualTo => r >= 0, BooleanComparisonType.LessThanOrEqualTo => r <= 0,
                        BooleanComparisonType.NotEqualToBrackets or BooleanComparisonType.NotEqualToExclamation => r != 0,
                        BooleanComparisonType.NotLessThan => r >= 0, BooleanComparisonType.NotGreaterThan => r <= 0,
                        _ => throw new SqlErr(40000, "Comparison not supported.")
                    };
                }
            case BooleanBinaryExpression bb:
                {
                    bool? x = Pred(bb.FirstExpression, sc);
                    if (bb.BinaryExpressionType == BooleanBinaryExpressionType.And)
                    {
                        if (x == false) return false;
                        bool? y = Pred(bb.SecondExpression, sc);
                        return y == false ? false : x == true && y == true ? true : null;
                    }
                    if (x == true) return true;
                    bool? z = Pred(bb.SecondExpression, sc);
                    return z == true ? true : x == false && z == false ? false : null;
                }
            case BooleanNotExpression n: return !Pred(n.Expression, sc);
            case BooleanParenthesisExpression p: return Pred(p.Expression, sc);
            case BooleanIsNullExpression isn: return Eval(isn.Expression, sc).Null != isn.IsNot;
            case BooleanTernaryExpression t:
                {
                    V a = Eval(t.FirstExpression, sc), lo = Eval(t.SecondExpression, sc), hi = Eval(t.ThirdExpression, sc);
                    bool? ge = a.Null || lo.Null ? null : Conv.Compare(a, lo) >= 0, le = a.Null || hi.Null ? null : Conv.Compare(a, hi) <= 0;
                    bool? r = ge == false || le == false ? false : ge == true && le == true ? true : null;
                    return t.TernaryExpressionType == BooleanTernaryExpressionType.NotBetween ? !r : r;
                }
            case InPredicate ip:
                {
                    V a = Eval(ip.Expression, sc);
                    IEnumerable<V> vals;
                    if (ip.Subquery != null) { var r = RunQuery(ip.Subquery.QueryExpression, sc); vals = r.Rows.Select(x => new V(x[0], r.Types[0])); }
                    else vals = ip.Values.Select(v => Eval(v, sc));
                    bool? res = false;
                    foreach (var v in vals)
                    {
                        if (a.Null || v.Null) { res = null; continue; }
                        if (Conv.Compare(a, v) == 0) { res = true; break; }
                    }
                    return ip.NotDefined ? !res : res;
                }
            case ExistsPredicate ex: return RunQuery(ex.Subquery.QueryExpression, sc).Rows.Count > 0;
            case LikePredicate lp:
                {
                    V a = Eval(lp.FirstExpression, sc), p = Eval(lp.SecondExpression, sc);
                    if (a.Null || p.Null) return null;
                    string pat = "^" + Regex.Replace(Str(p), @"\[[^\]]*\]|%|_|[^\[%_]+", m => m.Value == "%" ? ".*" : m.Value == "_" ? "." : m.Value[0] == '[' ? m.Value : Regex.Escape(m.Value)) + @"\s*$";
                    bool r = Regex.IsMatch(Str(a), pat, RegexOptions.IgnoreCase | RegexOptions.Singleline | RegexOptions.CultureInvariant);
                    return lp.NotDefined ? !r : r;
                }
            default: throw new SqlErr(40000, $"Condition {b.GetType().Name} is not supported by the SQL Server stand-in.");
        }
    }

    // ---- expressions ------------------------------------------------------------------------------
    V Column(ColumnReferenceExpression c, Scope sc)
    {
        var ids = c.MultiPartIdentifier.Identifiers; string col = ids[^1].Value, q = ids.Count >= 2 ? ids[^2].Value : null;
        for (var s = sc; s != null; s = s.Outer)
        {
            int found = -1, fi = -1;
            for (int i = 0; i < s.Srcs.Length; i++)
            {
                if (q != null && !s.Srcs[i].Is(q)) continue;
                if (s.Srcs[i].Idx.TryGetValue(col, out int ci))
                {
                    if (found >= 0) throw new SqlErr(209, $"Ambiguous column name '{col}'.");
                    found = i; fi = ci;
                }
            }
            if (found >= 0) return new V(s.Row[found]?[fi], s.Srcs[found].Types[fi]);
            if (q != null && s.Srcs.Any(x => x.Is(q))) break;
        }
        if (q != null) throw new SqlErr(4104, $"The multi-part identifier \"{string.Join(".", ids.Select(i => i.Value))}\" could not be bound.");
        throw new SqlErr(207, $"Invalid column name '{col}'.");
    }

    V GetVar(string name) => Vars.TryGetValue(name, out var x) ? new V(x.V, x.T) : throw new SqlErr(137, $"Must declare the scalar variable \"{name}\".", 15);

    static string Str(V v) => v.O as string ?? (string)Conv.To(v, ST.NVarChar(-1));
    static ST StrType(V v, int len = -1) => v.T.IsUni ? ST.NVarChar(len) : ST.VarChar(len);
    static int StrLen(ST t) => t.IsStr || t.IsBin ? t.Len : t.K switch { K.Decimal => t.P + 2, K.DateTime => 30, K.Float => 30, _ => 12 };

    public V Eval(ScalarExpression e, Scope sc)
    {
        switch (e)
        {
            case ColumnReferenceExpression c:
                if (c.ColumnType == ColumnType.Wildcard) throw new SqlErr(40000, "* not allowed here.");
                { var v = Column(c, sc); return S.Typing ? new V(null, v.T) : v; }   // typing only: no value, no conversion errors
            case VariableReference vr: { var v = GetVar(vr.Name); return S.Typing ? new V(null, v.T) : v; }
            case GlobalVariableExpression g:
                return g.Name.ToUpperInvariant() switch
                {
                    "@@FETCH_STATUS" => new V(S.FetchStatus, ST.Int), "@@ROWCOUNT" => new V(S.RowCount, ST.Int), "@@ERROR" => new V(S.LastError, ST.Int),
                    "@@TRANCOUNT" => new V((long)S.TranCount, ST.Int), "@@IDENTITY" => new V((decimal)S.Identity, ST.Dec(38, 0)),
                    "@@SPID" => new V(51L, ST.SmallInt), "@@VERSION" => new V("Microsoft SQL Server (stand-in)", ST.NVarChar(128)),
                    _ => throw new SqlErr(40000, $"{g.Name} is not supported by the SQL Server stand-in.")
                };
            case IntegerLiteral il:
                {
                    long l = long.Parse(il.Value);
                    return l is >= int.MinValue and <= int.MaxValue ? new V(l, ST.Int) : new V((decimal)l, ST.Dec(il.Value.Length, 0));
                }
            case NumericLiteral nl:
                {
                    decimal d = decimal.Parse(nl.Value, Conv.Inv);
                    int dot = nl.Value.IndexOf('.'), s = dot < 0 ? 0 : nl.Value.Length - dot - 1;
                    int intd = (dot < 0 ? nl.Value : nl.Value[..dot]).TrimStart('0').Length;
                    return new V(d, ST.Dec(Math.Max(intd + s, 1), s));
                }
            case RealLiteral rl: return new V(double.Parse(rl.Value, Conv.Inv), ST.Float);
            case MoneyLiteral ml: return new V(decimal.Parse(ml.Value.TrimStart('$'), Conv.Inv), ST.Money);
            case StringLiteral sl: return new V(sl.Value, sl.IsNational ? ST.NVarChar(Math.Max(1, sl.Value.Length)) : ST.VarChar(Math.Max(1, sl.Value.Length)));
            case NullLiteral: return new V(null, ST.Null);
            case BinaryLiteral bl: return new V(Convert.FromHexString(bl.Value[2..].PadLeft(bl.Value.Length - 2 + (bl.Value.Length % 2), '0')), new ST(K.VarBinary, Math.Max(1, (bl.Value.Length - 2) / 2)));
            case ParenthesisExpression p: return Eval(p.Expression, sc);
            case UnaryExpression u:
                {
                    var v = Eval(u.Expression, sc);
                    if (u.UnaryExpressionType == UnaryExpressionType.Positive) return v;
                    if (u.UnaryExpressionType == UnaryExpressionType.BitwiseNot) return v.Null ? v : new V(~(long)Conv.To(v, ST.BigInt), v.T);
                    if (v.Null) return v;
                    return v.O switch
                    {
                        long l => new V(-l, v.T.K == K.Bit || v.T.K == K.TinyInt ? ST.Int : v.T), decimal d => new V(-d, v.T), double f => new V(-f, v.T),
                        string s => new V(-Conv.ParseDec(s, v.T), ST.Dec(38, 10)), _ => throw new SqlErr(8117, $"Operand data type {Conv.TypeName(v.T)} is invalid for minus operator.")
                    };
                }
            case BinaryExpression b: return Arith(b.BinaryExpressionType, Eval(b.FirstExpression, sc), Eval(b.SecondExpression, sc));
            case FunctionCall f: return Call(f, sc);
            case CastCall c: return Conv.Cast(Eval(c.Parameter, sc), Types.Of(c.DataType, 30), true);
            case ConvertCall c:
                {
                    var t = Types.Of(c.DataType, 30); var v = Eval(c.Parameter, sc);
                    int style = c.Style == null ? 0 : Convert.ToInt32(Eval(c.Style, sc).O ?? 0);
                    if (v.Null) return new V(null, t);
                    if (t.IsStr && v.O is DateTime dt) return Conv.Cast(new V(Conv.FormatDate(dt, style), ST.VarChar(30)), t, true);
                    if (t.K == K.DateTime && v.O is string ds && style is 101 or 1)
                    {
                        var m = Regex.Match(ds, @"^\s*(\d{1,2})/(\d{1,2})/(\d{2,4})(.*)$");
                        if (m.Success) ds = $"{m.Groups[2].Value}/{m.Groups[1].Value}/{m.Groups[3].Value}{m.Groups[4].Value}";
                        return Conv.Cast(new V(ds, v.T), t, true);
                    }
                    return Conv.Cast(v, t, true);
                }
            case SearchedCaseExpression sce:
                {
                    if (S.Typing) return TypeOnly(sce.WhenClauses.Select(w => w.ThenExpression).Append(sce.ElseExpression), sc);
                    foreach (var w in sce.WhenClauses) if (Pred(w.WhenExpression, sc) == true) return CaseResult(Eval(w.ThenExpression, sc), sce.WhenClauses.Select(x => x.ThenExpression), sce.ElseExpression, sc);
                    return CaseResult(sce.ElseExpression == null ? new V(null, ST.Null) : Eval(sce.ElseExpression, sc), sce.WhenClauses.Select(x => x.ThenExpression), sce.ElseExpression, sc);
                }
            case SimpleCaseExpression sc2:
                {
                    if (S.Typing) return TypeOnly(sc2.WhenClauses.Select(w => w.ThenExpression).Append(sc2.ElseExpression), sc);
                    var inp = Eval(sc2.InputExpression, sc);
                    foreach (var w in sc2.WhenClauses)
                    {
                        var wv = Eval(w.WhenExpression, sc);
                        if (!inp.Null && !wv.Null && Conv.Compare(inp, wv) == 0) return CaseResult(Eval(w.ThenExpression, sc), sc2.WhenClauses.Select(x => x.ThenExpression), sc2.ElseExpression, sc);
                    }
                    return CaseResult(sc2.ElseExpression == null ? new V(null, ST.Null) : Eval(sc2.ElseExpression, sc), sc2.WhenClauses.Select(x => x.ThenExpression), sc2.ElseExpression, sc);
                }
            case CoalesceExpression co:
                {
                    var vals = co.Expressions.Select(x => Eval(x, sc)).ToList();
                    var t = vals.Select(v => v.T).Aggregate(ST.Merge);
                    var first = vals.FirstOrDefault(v => !v.Null);
                    return first.T == null ? new V(null, t) : Conv.Cast(first, t);
                }
            case NullIfExpression ni:
                {
                    V a = Eval(ni.FirstExpression, sc), b = Eval(ni.SecondExpression, sc);
                    return !a.Null && !b.Null && Conv.Compare(a, b) == 0 ? new V(null, a.T) : a;
                }
            case IIfCall ii: return Pred(ii.Predicate, sc) == true ? Eval(ii.ThenExpression, sc) : Eval(ii.ElseExpression, sc);
            case ScalarSubquery sq:
                {
                    var r = RunQuery(sq.QueryExpression, sc);
                    if (r.Types.Length != 1) throw new SqlErr(116, "Only one expression can be specified in the select list when the subquery is not introduced with EXISTS.");
                    if (r.Rows.Count > 1) throw new SqlErr(512, "Subquery returned more than 1 value. This is not permitted when the subquery follows =, !=, <, <= , >, >= or when the subquery is used as an expression.");
                    return new V(r.Rows.Count == 0 ? null : r.Rows[0][0], r.Types[0]);
                }
            case LeftFunctionCall lf: return Builtin("LEFT", lf.Parameters.Select(x => Eval(x, sc)).ToList());
            case RightFunctionCall rf: return Builtin("RIGHT", rf.Parameters.Select(x => Eval(x, sc)).ToList());
            case ParameterlessCall pc:
                return pc.ParameterlessCallType == ParameterlessCallType.CurrentTimestamp ? new V(Conv.Round300(DateTime.Now), ST.DateTime) : new V("dbo", ST.NVarChar(128));
            default: throw new SqlErr(40000, $"Expression {e.GetType().Name} is not supported by the SQL Server stand-in.");
        }
    }

    V TypeOnly(IEnumerable<ScalarExpression> es, Scope sc) => new(null, es.Where(x => x != null).Select(x => Eval(x, sc).T).Aggregate((ST)null, ST.Merge) ?? ST.Int);

    /// <summary>A CASE result takes the type of all its branches.</summary>
    V CaseResult(V v, IEnumerable<ScalarExpression> thens, ScalarExpression els, Scope sc)
    {
        bool was = S.Typing; S.Typing = true; ST t;
        try { t = TypeOnly(thens.Append(els), sc).T; } finally { S.Typing = was; }
        return v.Null ? new V(null, t) : Conv.Cast(v, t);
    }

    // ---- arithmetic -----------------------------------------------------------------------------
    public static V Arith(BinaryExpressionType op, V a, V b)
    {
        if (ReferenceEquals(a.T, ST.Null)) a = new V(null, b.T);   // an untyped NULL takes the other side's type
        if (ReferenceEquals(b.T, ST.Null)) b = new V(null, a.T);
        if (op == BinaryExpressionType.Add && a.T.IsStr && b.T.IsStr)
        {
            var t = a.T.IsUni || b.T.IsUni ? ST.NVarChar(a.T.Len < 0 || b.T.Len < 0 ? -1 : Math.Min(a.T.Len + b.T.Len, 8000)) : ST.VarChar(a.T.Len < 0 || b.T.Len < 0 ? -1 : Math.Min(a.T.Len + b.T.Len, 8000));
            return a.Null || b.Null ? new V(null, t) : new V((string)a.O + (string)b.O, t);
        }
        if (a.T.IsStr && b.T.IsStr || a.T.IsBin || b.T.IsBin)
            throw new SqlErr(402, $"The data types {Conv.TypeName(a.T)} and {Conv.TypeName(b.T)} are incompatible in the {op.ToString().ToLowerInvariant()} operator.");
        ST hi = a.T.Prec >= b.T.Prec ? a.T : b.T;
        if (hi.K == K.Bit) hi = ST.Int;
        if (hi.K == K.DateTime)
        {
            if (a.Null || b.Null) return new V(null, ST.DateTime);
            double da = ToDays(a), db = ToDays(b);
            double r = op == BinaryExpressionType.Add ? da + db : op == BinaryExpressionType.Subtract ? da - db : throw new SqlErr(8117, "Operand data type datetime is invalid for this operator.");
            return new V(Conv.Round300(Conv.Epoch.AddDays(r)), ST.DateTime);
        }
        if (hi.K == K.Float)
        {
            if (a.Null || b.Null) return new V(null, ST.Float);
            double x = (double)Conv.To(a, ST.Float), y = (double)Conv.To(b, ST.Float);
            if (op is BinaryExpressionType.Divide or BinaryExpressionType.Modulo && y == 0) throw new SqlErr(8134, "Divide by zero error encountered.");
            return new V(op switch { BinaryExpressionType.Add => x + y, BinaryExpressionType.Subtract => x - y, BinaryExpressionType.Multiply => x * y, BinaryExpressionType.Divide => x / y, _ => x % y }, ST.Float);
        }
        if (hi.K is K.Decimal or K.Money)
        {
            var (p1, s1) = (a.T.IsStr ? hi : a.T).PS; var (p2, s2) = (b.T.IsStr ? hi : b.T).PS;
            ST t;
            if (hi.K == K.Money && a.T.K != K.Decimal && b.T.K != K.Decimal) t = ST.Money;
            else
            {
                int p, s;
                switch (op)
                {
                    case BinaryExpressionType.Add: case BinaryExpressionType.Subtract: s = Math.Max(s1, s2); p = Math.Max(p1 - s1, p2 - s2) + s + 1; break;
                    case BinaryExpressionType.Multiply: p = p1 + p2 + 1; s = s1 + s2; break;
                    case BinaryExpressionType.Divide: s = Math.Max(6, s1 + p2 + 1); p = p1 - s1 + s2 + s; break;
                    default: s = Math.Max(s1, s2); p = Math.Min(p1 - s1, p2 - s2) + s; break;
                }
                if (p > 38) { int intd = p - s; s = Math.Max(38 - intd, Math.Min(s, 6)); p = 38; }
                t = ST.Dec(p, s);
            }
            if (a.Null || b.Null) return new V(null, t);
            decimal x = Dec(a), y = Dec(b);
            if (op is BinaryExpressionType.Divide or BinaryExpressionType.Modulo && y == 0) throw new SqlErr(8134, "Divide by zero error encountered.");
            try
            {
                decimal r = op switch { BinaryExpressionType.Add => x + y, BinaryExpressionType.Subtract => x - y, BinaryExpressionType.Multiply => x * y, BinaryExpressionType.Divide => x / y, _ => x % y };
                return new V(Conv.Fit(r, t), t);
            }
            catch (OverflowException) { throw new SqlErr(8115, "Arithmetic overflow error converting expression to data type numeric."); }
        }
        // integers
        {
            var t = hi.K is K.TinyInt or K.SmallInt ? ST.Int : hi;
            if (a.Null || b.Null) return new V(null, t);
            long x = (long)Conv.To(a, t), y = (long)Conv.To(b, t);
            if (op is BinaryExpressionType.Divide or BinaryExpressionType.Modulo && y == 0) throw new SqlErr(8134, "Divide by zero error encountered.");
            long r = op switch
            {
                BinaryExpressionType.Add => x + y, BinaryExpressionType.Subtract => x - y, BinaryExpressionType.Multiply => x * y,
                BinaryExpressionType.Divide => x / y, BinaryExpressionType.Modulo => x % y,
                BinaryExpressionType.BitwiseAnd => x & y, BinaryExpressionType.BitwiseOr => x | y, _ => x ^ y
            };
            if (t.K == K.Int && (r > int.MaxValue || r < int.MinValue)) throw new SqlErr(8115, "Arithmetic overflow error converting expression to data type int.");
            return new V(r, t);
        }
    }
    static decimal Dec(V v) => v.O switch { decimal d => d, long l => l, string s => Conv.ParseDec(s, v.T), _ => Convert.ToDecimal(v.O, Conv.Inv) };
    static double ToDays(V v) => v.O is DateTime d ? (d - Conv.Epoch).TotalDays : v.O is string s ? ((DateTime)Conv.To(v, ST.DateTime) - Conv.Epoch).TotalDays : Convert.ToDouble(v.O, Conv.Inv);

    // ---- functions ------------------------------------------------------------------------------
    V Call(FunctionCall f, Scope sc)
    {
        string name = f.FunctionName.Value.ToUpperInvariant();
        if (f.CallTarget == null && IsAgg(name)) return Agg(name, f, sc);
        Routine r = null;
        lock (Catalog.Lock) Catalog.Funcs.TryGetValue(f.FunctionName.Value, out r);
        if (r != null) return CallFunc(r, f.Parameters.Select(p => Eval(p, sc)).ToList());
        if (f.CallTarget != null) throw new SqlErr(4121, $"Cannot find either column \"{((MultiPartIdentifierCallTarget)f.CallTarget).MultiPartIdentifier.Identifiers[0].Value}\" or the user-defined function or aggregate \"{f.FunctionName.Value}\", or the name is ambiguous.");
        if (name == "DATEADD" || name == "DATEDIFF" || name == "DATEPART" || name == "DATENAME")
        {
            string part = f.Parameters[0] is ColumnReferenceExpression pc ? pc.MultiPartIdentifier.Identifiers[0].Value.ToUpperInvariant() : Str(Eval(f.Parameters[0], sc)).ToUpperInvariant();
            return DateFn(name, part, f.Parameters.Skip(1).Select(p => Eval(p, sc)).ToList());
        }
        return Builtin(name, f.Parameters.Select(p => Eval(p, sc)).ToList());
    }

    V Agg(string name, FunctionCall f, Scope sc)
    {
        var g = sc?.Group ?? throw new SqlErr(147, "An aggregate may not appear in the WHERE clause unless it is in a subquery contained in a HAVING clause or a select list.");
        if (name is "COUNT" or "COUNT_BIG" && f.Parameters[0] is ColumnReferenceExpression { ColumnType: ColumnType.Wildcard })
            return new V((long)g.Count, name == "COUNT" ? ST.Int : ST.BigInt);
        var arg = f.Parameters[0];
        var vals = new List<V>(); ST t = null;
        foreach (var row in g)
        {
            var v = Eval(arg, new Scope { Srcs = sc.Srcs, Row = row, Outer = sc.Outer });
            t ??= v.T; if (!v.Null) vals.Add(v);
        }
        if (t == null) { bool was = S.Typing; S.Typing = true; try { t = Eval(arg, new Scope { Srcs = sc.Srcs, Row = new object[sc.Srcs.Length][], Outer = sc.Outer }).T; } finally { S.Typing = was; } }
        if (f.UniqueRowFilter == UniqueRowFilter.Distinct) vals = vals.DistinctBy(Conv.Key).ToList();
        switch (name)
        {
            case "COUNT": return new V((long)vals.Count, ST.Int);
            case "COUNT_BIG": return new V((long)vals.Count, ST.BigInt);
            case "MAX": case "MIN":
                {
                    if (vals.Count == 0) return new V(null, t);
                    var best = vals[0];
                    foreach (var v in vals.Skip(1)) { int c = Conv.Compare(v, best); if (name == "MAX" ? c > 0 : c < 0) best = v; }
                    return new V(best.O, t);
                }
            default:
                {
                    if (t.IsStr || t.IsBin || t.K == K.DateTime) throw new SqlErr(8117, $"Operand data type {Conv.TypeName(t)} is invalid for {name.ToLowerInvariant()} operator.");
                    ST rt = t.K switch
                    {
                        K.Decimal => ST.Dec(38, name == "AVG" ? Math.Max(t.S, 6) : t.S), K.Money => ST.Money, K.Float => ST.Float,
                        K.BigInt => ST.BigInt, _ => ST.Int
                    };
                    if (vals.Count == 0) return new V(null, rt);
                    if (rt.K == K.Float) { double s = vals.Sum(v => (double)Conv.To(v, ST.Float)); return new V(name == "AVG" ? s / vals.Count : s, rt); }
                    decimal sum = vals.Sum(v => Dec(v));
                    if (name == "AVG") sum = rt.IsInt ? decimal.Truncate(sum / vals.Count) : sum / vals.Count;
                    return new V(rt.IsInt ? (object)(long)sum : Conv.Fit(sum, rt), rt);
                }
        }
    }

    V Builtin(string name, List<V> a)
    {
        V A(int i) => a[i];
        V Nul(ST t) => new(null, t);
        switch (name)
        {
            case "ISNULL":
                if (ReferenceEquals(A(0).T, ST.Null)) return A(1);
                return A(0).Null ? (A(1).Null ? Nul(A(0).T) : Conv.Cast(A(1), A(0).T)) : A(0);
            case "GETDATE": case "SYSDATETIME": case "CURRENT_TIMESTAMP": return new V(Conv.Round300(DateTime.Now), ST.DateTime);
            case "RTRIM": case "LTRIM": case "UPPER": case "LOWER": case "TRIM":
                {
                    var t = StrType(A(0), StrLen(A(0).T));
                    if (A(0).Null) return Nul(t);
                    string s = Str(A(0));
                    return new V(name switch { "RTRIM" => s.TrimEnd(' '), "LTRIM" => s.TrimStart(' '), "TRIM" => s.Trim(' '), "UPPER" => s.ToUpperInvariant(), _ => s.ToLowerInvariant() }, t);
                }
            case "LEN": return A(0).Null ? Nul(ST.Int) : new V((long)Str(A(0)).TrimEnd(' ').Length, ST.Int);
            case "DATALENGTH": return A(0).Null ? Nul(ST.Int) : new V((long)(A(0).O is byte[] b ? b.Length : A(0).O is string ds ? (A(0).T.IsUni ? 2 : 1) * ds.Length : 8), ST.Int);
            case "SUBSTRING":
                {
                    var t = StrType(A(0), StrLen(A(0).T));
                    if (A(0).Null || A(1).Null || A(2).Null) return Nul(t);
                    string s = Str(A(0)); long st = (long)Conv.To(A(1), ST.BigInt), ln = (long)Conv.To(A(2), ST.BigInt);
                    if (ln < 0) throw new SqlErr(537, "Invalid length parameter passed to the LEFT or SUBSTRING function.");
                    long from = Math.Max(st, 1), to = Math.Min(st + ln, s.Length + 1);
                    return new V(to > from ? s.Substring((int)from - 1, (int)(to - from)) : "", t);
                }
            case "LEFT": case "RIGHT":
                {
                    var t = StrType(A(0), StrLen(A(0).T));
                    if (A(0).Null || A(1).Null) return Nul(t);
                    string s = Str(A(0)); int n = (int)Math.Min((long)Conv.To(A(1), ST.BigInt), s.Length);
                    if (n < 0) throw new SqlErr(536, $"Invalid length parameter passed to the {name.ToLowerInvariant()} function.");
                    return new V(name == "LEFT" ? s[..n] : s[^n..], t);
                }
            case "REPLICATE":
                {
                    if (A(0).Null || A(1).Null) return Nul(StrType(A(0)));
                    long n = (long)Conv.To(A(1), ST.BigInt);
                    return n < 0 ? Nul(StrType(A(0))) : new V(string.Concat(Enumerable.Repeat(Str(A(0)), (int)n)), StrType(A(0), 8000));
                }
            case "SPACE": return A(0).Null ? Nul(ST.VarChar(8000)) : new V(new string(' ', (int)Math.Max(0, (long)Conv.To(A(0), ST.BigInt))), ST.VarChar(8000));
            case "REPLACE":
                if (a.Any(x => x.Null)) return Nul(StrType(A(0), 8000));
                return new V(Regex.Replace(Str(A(0)), Regex.Escape(Str(A(1))), Str(A(2)).Replace("$", "$$"), RegexOptions.IgnoreCase), StrType(A(0), 8000));
            case "CHARINDEX":
                {
                    if (A(0).Null || A(1).Null) return Nul(ST.Int);
                    int start = a.Count > 2 && !A(2).Null ? Math.Max(1, (int)(long)Conv.To(A(2), ST.Int)) - 1 : 0;
                    string h = Str(A(1));
                    return new V(start > h.Length ? 0L : (long)(h.IndexOf(Str(A(0)), start, StringComparison.InvariantCultureIgnoreCase) + 1), ST.Int);
                }
            case "STR":
                {
                    if (A(0).Null) return Nul(ST.VarChar(10));
                    int len = a.Count > 1 ? (int)(long)Conv.To(A(1), ST.Int) : 10, dec = a.Count > 2 ? Math.Min(16, (int)(long)Conv.To(A(2), ST.Int)) : 0;
                    decimal d = A(0).O is double fl ? (decimal)fl : Dec(A(0));
                    string s = Math.Round(d, dec, MidpointRounding.AwayFromZero).ToString("F" + dec, Conv.Inv);
                    while (s.Length > len && dec > 0) { dec--; s = Math.Round(d, dec, MidpointRounding.AwayFromZero).ToString("F" + dec, Conv.Inv); }
                    if (s.Length > len) s = new string('*', len);
                    return new V(s.PadLeft(len), ST.VarChar(len));
                }
            case "ROUND":
                {
                    var v = A(0); if (v.Null || A(1).Null) return v.T.K == K.Decimal ? Nul(ST.Dec(v.T.P + 1, v.T.S)) : v;
                    int n = (int)(long)Conv.To(A(1), ST.Int); bool trunc = a.Count > 2 && !A(2).Null && (long)Conv.To(A(2), ST.Int) != 0;
                    decimal Rnd(decimal d)
                    {
                        if (n >= 0) return trunc ? Math.Truncate(d * Pow(n)) / Pow(n) : Math.Round(d, Math.Min(n, 28), MidpointRounding.AwayFromZero);
                        decimal m = Pow(-n); return (trunc ? Math.Truncate(d / m) : Math.Round(d / m, MidpointRounding.AwayFromZero)) * m;
                    }
                    switch (v.O)
                    {
                        case decimal d: { var t = v.T.K == K.Decimal ? ST.Dec(v.T.P + 1, v.T.S) : v.T; return new V(Conv.Fit(Rnd(d), t), t); }
                        case long l: return new V((long)Rnd(l), v.T);
                        case double f: return new V((double)Rnd((decimal)f), v.T);
                        default: { var t = ST.Float; return new V((double)Rnd((decimal)(double)Conv.To(v, t)), t); }
                    }
                }
            case "ABS": case "FLOOR": case "CEILING": case "SIGN":
                {
                    var v = A(0); if (v.Null) return v;
                    decimal d = v.O is double f ? (decimal)f : Dec(v);
                    d = name switch { "ABS" => Math.Abs(d), "FLOOR" => Math.Floor(d), "CEILING" => Math.Ceiling(d), _ => Math.Sign(d) };
                    return v.O switch { long => new V((long)d, v.T), double => new V((double)d, v.T), _ => new V(Conv.Fit(d, name == "ABS" || v.T.K != K.Decimal ? v.T : ST.Dec(v.T.P, 0)), name == "ABS" || v.T.K != K.Decimal ? v.T : ST.Dec(v.T.P, 0)) };
                }
            case "ISNUMERIC":
                {
                    var v = A(0); if (v.Null) return new V(0L, ST.Int);
                    if (!v.T.IsStr) return new V(v.T.IsNum ? 1L : 0L, ST.Int);
                    string s = Str(v).Trim();
                    return new V(Regex.IsMatch(s, @"^[+-]?\$?[+-]?(\d[\d,]*\.?\d*|\.\d+)([eE][+-]?\d+)?$") || Regex.IsMatch(s, @"^[+\-$.]$") ? 1L : 0L, ST.Int);
                }
            case "YEAR": case "MONTH": case "DAY":
                {
                    if (A(0).Null) return Nul(ST.Int);
                    var d = (DateTime)Conv.To(A(0), ST.DateTime);
                    return new V((long)(name == "YEAR" ? d.Year : name == "MONTH" ? d.Month : d.Day), ST.Int);
                }
            case "SCOPE_IDENTITY": return new V(S.Identity == 0 ? null : (decimal)S.Identity, ST.Dec(38, 0));
            case "NEWID": return new V(Guid.NewGuid().ToString().ToUpperInvariant(), ST.NVarChar(36));
            case "ERROR_MESSAGE": return new V(lastErr?.Message, ST.NVarChar(4000));
            case "ERROR_NUMBER": return new V(lastErr == null ? null : (long)lastErr.Number, ST.Int);
            case "USER_NAME": case "SUSER_SNAME": case "SUSER_NAME": return new V("dbo", ST.NVarChar(128));
            case "DB_NAME": return new V("ERP", ST.NVarChar(128));
        }
        throw new SqlErr(195, $"'{name}' is not a recognized built-in function name.");
    }
    static decimal Pow(int n) { decimal r = 1; for (int i = 0; i < n; i++) r *= 10; return r; }

    static V DateFn(string name, string part, List<V> a)
    {
        part = part switch { "YY" or "YYYY" => "YEAR", "MM" or "M" => "MONTH", "DD" or "D" => "DAY", "HH" => "HOUR", "MI" or "N" => "MINUTE", "SS" or "S" => "SECOND", "DW" => "WEEKDAY", "DY" or "Y" => "DAYOFYEAR", _ => part };
        if (name == "DATEADD")
        {
            if (a[0].Null || a[1].Null) return new V(null, ST.DateTime);
            long n = (long)Conv.To(a[0], ST.BigInt); var d = (DateTime)Conv.To(a[1], ST.DateTime);
            return new V(part switch
            {
                "YEAR" => d.AddYears((int)n), "MONTH" => d.AddMonths((int)n), "DAY" or "DAYOFYEAR" or "WEEKDAY" => d.AddDays(n), "WEEK" or "WK" => d.AddDays(7 * n),
                "HOUR" => d.AddHours(n), "MINUTE" => d.AddMinutes(n), "SECOND" => d.AddSeconds(n), _ => d.AddMilliseconds(n)
            }, ST.DateTime);
        }
        if (name == "DATEDIFF")
        {
            if (a[0].Null || a[1].Null) return new V(null, ST.Int);
            DateTime x = (DateTime)Conv.To(a[0], ST.DateTime), y = (DateTime)Conv.To(a[1], ST.DateTime);
            long r = part switch
            {
                "YEAR" => y.Year - x.Year, "MONTH" => (y.Year - x.Year) * 12 + y.Month - x.Month, "DAY" or "DAYOFYEAR" => (long)(y.Date - x.Date).TotalDays,
                "HOUR" => (long)(Trunc(y, TimeSpan.TicksPerHour) - Trunc(x, TimeSpan.TicksPerHour)) / TimeSpan.TicksPerHour,
                "MINUTE" => (long)(Trunc(y, TimeSpan.TicksPerMinute) - Trunc(x, TimeSpan.TicksPerMinute)) / TimeSpan.TicksPerMinute,
                "SECOND" => (long)(Trunc(y, TimeSpan.TicksPerSecond) - Trunc(x, TimeSpan.TicksPerSecond)) / TimeSpan.TicksPerSecond,
                _ => (long)(y - x).TotalMilliseconds
            };
            return new V(r, ST.Int);
        }
        if (a[0].Null) return new V(null, ST.Int);
        var dt = (DateTime)Conv.To(a[0], ST.DateTime);
        return new V((long)(part switch
        {
            "YEAR" => dt.Year, "MONTH" => dt.Month, "DAY" => dt.Day, "HOUR" => dt.Hour, "MINUTE" => dt.Minute, "SECOND" => dt.Second,
            "WEEKDAY" => (int)dt.DayOfWeek + 1, "DAYOFYEAR" => dt.DayOfYear, _ => dt.Millisecond
        }), ST.Int);
    }
    static long Trunc(DateTime d, long unit) => d.Ticks / unit * unit;
}
