// Stands in for SQL Server (tests and development of this project): SQL Server's data types,
// implicit/explicit conversions, comparison (case- and trailing-blank-insensitive) and formatting.
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServer;

public enum K { Bit, TinyInt, SmallInt, Int, BigInt, Money, Decimal, Float, DateTime, Char, VarChar, NChar, NVarChar, Text, NText, Binary, VarBinary, Image }

/// <summary>A SQL Server type: kind, length (-1 = max) and precision/scale.</summary>
public sealed class ST
{
    public readonly K K; public readonly int Len, P, S;
    public ST(K k, int len = 0, int p = 0, int s = 0) { K = k; Len = len; P = p; S = s; }
    public static readonly ST Int = new(K.Int), BigInt = new(K.BigInt), SmallInt = new(K.SmallInt), TinyInt = new(K.TinyInt),
        Bit = new(K.Bit), Null = new(K.Int), Float = new(K.Float), DateTime = new(K.DateTime), Money = new(K.Money, 0, 19, 4), Image = new(K.Image, -1);
    public static ST Dec(int p, int s) => new(K.Decimal, 0, Math.Clamp(p, 1, 38), Math.Clamp(s, 0, Math.Min(28, Math.Clamp(p, 1, 38))));
    public static ST VarChar(int n) => new(K.VarChar, n);
    public static ST NVarChar(int n) => new(K.NVarChar, n);
    public bool IsStr => K >= K.Char && K <= K.NText;
    public bool IsUni => K == K.NChar || K == K.NVarChar || K == K.NText;
    public bool IsBin => K >= K.Binary;
    public bool IsInt => K <= K.BigInt;
    public bool IsNum => K <= K.Float;
    public bool IsExact => K <= K.Decimal;
    /// <summary>Data type precedence: the higher wins in an expression.</summary>
    public int Prec => K switch
    {
        K.DateTime => 20, K.Float => 19, K.Decimal => 17, K.Money => 16, K.BigInt => 15, K.Int => 14, K.SmallInt => 13,
        K.TinyInt => 12, K.Bit => 11, K.NText => 10, K.Text => 9, K.Image => 8, K.NVarChar => 7, K.NChar => 6,
        K.VarChar => 5, K.Char => 4, K.VarBinary => 3, _ => 2
    };
    /// <summary>Precision and scale of an exact numeric type seen as decimal.</summary>
    public (int p, int s) PS => K switch
    {
        K.Bit => (1, 0), K.TinyInt => (3, 0), K.SmallInt => (5, 0), K.Int => (10, 0), K.BigInt => (19, 0), K.Money => (19, 4),
        K.Decimal => (P, S), _ => (38, 10)
    };
    public override bool Equals(object o) => o is ST t && t.K == K && t.Len == Len && t.P == P && t.S == S;
    public override int GetHashCode() => HashCode.Combine(K, Len, P, S);

    /// <summary>The type of a column whose values come from both types (CASE, UNION, result sets).</summary>
    public static ST Merge(ST a, ST b)
    {
        if (a == null || ReferenceEquals(a, Null)) return b ?? a; if (b == null || ReferenceEquals(b, Null) || a.Equals(b)) return a;
        if (a.IsStr && b.IsStr)
        {
            int len = a.Len < 0 || b.Len < 0 ? -1 : Math.Max(a.Len, b.Len);
            bool uni = a.IsUni || b.IsUni;
            if (a.K is K.Text or K.NText || b.K is K.Text or K.NText) return new(uni ? K.NText : K.Text, -1);
            return new(uni ? K.NVarChar : K.VarChar, len);
        }
        if (a.IsBin && b.IsBin) return new(K.VarBinary, a.Len < 0 || b.Len < 0 ? -1 : Math.Max(a.Len, b.Len));
        ST hi = a.Prec >= b.Prec ? a : b, lo = hi == a ? b : a;
        if (hi.K == K.Decimal && lo.IsExact)
        {
            var (p1, s1) = hi.PS; var (p2, s2) = lo.PS; int s = Math.Max(s1, s2);
            return Dec(Math.Max(p1 - s1, p2 - s2) + s, s);
        }
        return hi;
    }
}

/// <summary>A value with its SQL type; O is null, long, decimal, double, DateTime, string or byte[].</summary>
public readonly struct V
{
    public readonly object O; public readonly ST T;
    public V(object o, ST t) { O = o; T = t; }
    public bool Null => O == null;
    public override string ToString() => O?.ToString() ?? "NULL";
}

public sealed class SqlErr : Exception
{
    public readonly int Number; public readonly byte Class;
    public SqlErr(int number, string msg, byte cls = 16) : base(msg) { Number = number; Class = cls; }
}

public static class Conv
{
    public static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
    static readonly CompareInfo CI = CultureInfo.InvariantCulture.CompareInfo;
    public static readonly Encoding Ansi;
    static Conv() { Encoding.RegisterProvider(CodePagesEncodingProvider.Instance); Ansi = Encoding.GetEncoding(1252); }

    public static string TypeName(ST t) => t.K switch
    {
        K.Decimal => "numeric", K.Char => "char", K.VarChar => "varchar", K.NChar => "nchar", K.NVarChar => "nvarchar",
        K.DateTime => "datetime", K.Int => "int", K.BigInt => "bigint", K.SmallInt => "smallint", K.TinyInt => "tinyint",
        K.Bit => "bit", K.Float => "float", K.Money => "money", K.Text => "text", K.NText => "ntext", K.Image => "image",
        K.VarBinary => "varbinary", _ => "binary"
    };

    // ---- comparison -------------------------------------------------------------------------
    public static int CmpStr(string a, string b) => CI.Compare(a.TrimEnd(' '), b.TrimEnd(' '), CompareOptions.IgnoreCase);

    /// <summary>Compares two non-null values after converting to the type of higher precedence.</summary>
    public static int Compare(V a, V b)
    {
        if (a.T.IsStr && b.T.IsStr) return CmpStr((string)a.O, (string)b.O);
        ST t = a.T.Prec >= b.T.Prec ? a.T : b.T;
        if (t.IsStr) t = ST.NVarChar(-1);
        object x = a.T.K == t.K ? a.O : ToLoose(a, t), y = b.T.K == t.K ? b.O : ToLoose(b, t);
        return x switch
        {
            long l => l.CompareTo(Convert.ToInt64(y)), decimal d => d.CompareTo(ToDec(y)), double f => f.CompareTo(Convert.ToDouble(y, Inv)),
            DateTime dt => dt.CompareTo((DateTime)y), string s => CmpStr(s, (string)y), byte[] bx => CmpBytes(bx, (byte[])y), _ => 0
        };
    }
    static int CmpBytes(byte[] a, byte[] b) { for (int i = 0; i < Math.Min(a.Length, b.Length); i++) if (a[i] != b[i]) return a[i].CompareTo(b[i]); return a.Length.CompareTo(b.Length); }
    static decimal ToDec(object y) => y is decimal d ? d : y is long l ? l : Convert.ToDecimal(y, Inv);
    /// <summary>Conversion for comparison: keeps a string's exact numeric value instead of rounding to the other side's scale.</summary>
    static object ToLoose(V a, ST t)
    {
        if (t.K == K.Decimal || t.K == K.Money)
        {
            if (a.O is string s) return ParseDec(s, a.T);
            if (a.O is long l) return (decimal)l;
            if (a.O is decimal d) return d;
        }
        return To(a, t, true);
    }

    /// <summary>Total order for ORDER BY and GROUP BY (NULL first).</summary>
    public static int Order(V a, V b) => a.Null ? (b.Null ? 0 : -1) : b.Null ? 1 : Compare(a, b);

    /// <summary>A key equal for values SQL Server treats as equal (GROUP BY, DISTINCT, UNION).</summary>
    public static string Key(V v) => v.O switch
    {
        null => "\u0000N", string s => "S" + s.TrimEnd(' ').ToUpperInvariant(), decimal d => "D" + (d / 1.0000000000000000000000000000m).ToString(Inv),
        long l => "D" + l.ToString(Inv), double f => "F" + f.ToString("R", Inv), DateTime dt => "T" + dt.Ticks, byte[] b => "B" + Convert.ToBase64String(b), _ => "?"
    };

    // ---- conversion ------------------------------------------------------------------------
    static string Src(ST t) => TypeName(t);

    public static V Cast(V v, ST t, bool expl = false) => new(v.O == null ? null : v.T.Equals(t) && !(t.K == K.Decimal) ? v.O : To(v, t, expl), t);

    /// <summary>Converts a non-null value to type t as SQL Server does (explicit CAST when expl).</summary>
    public static object To(V v, ST t, bool expl = false, bool column = false)
    {
        object o = v.O; ST f = v.T;
        if (o == null) return null;
        switch (t.K)
        {
            case K.Bit:
                if (o is string bs) { bs = bs.Trim(); if (bs.Equals("true", StringComparison.OrdinalIgnoreCase)) return 1L; if (bs.Equals("false", StringComparison.OrdinalIgnoreCase)) return 0L; }
                return ToLong(v, ST.Int) != 0 ? 1L : 0L;
            case K.TinyInt: case K.SmallInt: case K.Int: case K.BigInt:
                {
                    long l = ToLong(v, t);
                    (long lo, long hi) = t.K switch { K.TinyInt => (0L, 255L), K.SmallInt => (-32768L, 32767L), K.Int => (int.MinValue, (long)int.MaxValue), _ => (long.MinValue, long.MaxValue) };
                    if (l < lo || l > hi) throw new SqlErr(220, $"Arithmetic overflow error for data type {TypeName(t)}, value = {l}.");
                    return l;
                }
            case K.Decimal: case K.Money:
                {
                    decimal d = o switch
                    {
                        long l => l, decimal x => x, double x => (decimal)x, bool b => b ? 1 : 0,
                        string s => ParseDec(s, f), DateTime dt => (decimal)(dt - Epoch).TotalDays,
                        _ => throw Bad(f, t)
                    };
                    return Fit(d, t);
                }
            case K.Float:
                return o switch
                {
                    long l => (double)l, decimal d => (double)d, double x => x,
                    string s => double.TryParse(s.Trim(), NumberStyles.Float, Inv, out var r) ? r : throw new SqlErr(8114, $"Error converting data type {Src(f)} to float."),
                    DateTime dt => (dt - Epoch).TotalDays, _ => throw Bad(f, t)
                };
            case K.DateTime:
                return o switch
                {
                    DateTime dt => dt, string s => ParseDate(s) ?? throw new SqlErr(241, "Conversion failed when converting date and/or time from character string."),
                    long l => Epoch.AddDays(l), decimal d => Epoch.AddDays((double)d), double x => Epoch.AddDays(x), _ => throw Bad(f, t)
                };
            case K.Char: case K.VarChar: case K.NChar: case K.NVarChar: case K.Text: case K.NText:
                {
                    string s = o switch
                    {
                        string x => x, byte[] b => Ansi.GetString(b), DateTime dt => FormatDate(dt, 0),
                        _ => FormatNum(v)
                    };
                    int n = t.Len;
                    if (n >= 0 && s.Length > n)
                    {
                        if (column && s.TrimEnd(' ').Length > n) throw new SqlErr(8152, "String or binary data would be truncated.");
                        s = s.Substring(0, n);
                    }
                    if ((t.K == K.Char || t.K == K.NChar) && n > 0 && s.Length < n) s = s.PadRight(n);
                    return s;
                }
            default:
                {
                    byte[] b = o switch { byte[] x => x, string s => Ansi.GetBytes(s), long l => BitConverter.GetBytes((int)l).Reverse().ToArray(), _ => throw Bad(f, t) };
                    if (t.Len > 0 && b.Length > t.Len) { if (column) throw new SqlErr(8152, "String or binary data would be truncated."); b = b[..t.Len]; }
                    return b;
                }
        }
    }

    static SqlErr Bad(ST f, ST t) => new(529, $"Explicit conversion from data type {TypeName(f)} to {TypeName(t)} is not allowed.");
    public static readonly DateTime Epoch = new(1900, 1, 1);

    static long ToLong(V v, ST t) => v.O switch
    {
        long l => l, decimal d => (long)decimal.Truncate(d), double x => (long)Math.Truncate(x),
        DateTime dt => (long)Math.Round((dt - Epoch).TotalDays), bool b => b ? 1 : 0,
        string s => ParseInt(s, v.T, t), _ => throw Bad(v.T, t)
    };
    static long ParseInt(string s, ST f, ST t)
    {
        string x = s.Trim();
        if (x.Length == 0) return 0;
        if (Regex.IsMatch(x, @"^[+-]?\d+$") && long.TryParse(x, NumberStyles.AllowLeadingSign, Inv, out long l)) return l;
        throw new SqlErr(245, $"Conversion failed when converting the {Src(f)} value '{s}' to data type {TypeName(t)}.");
    }
    public static decimal ParseDec(string s, ST f)
    {
        string x = s.Trim();
        if (Regex.IsMatch(x, @"^[+-]?(\d+\.?\d*|\.\d+)$") && decimal.TryParse(x, NumberStyles.AllowLeadingSign | NumberStyles.AllowDecimalPoint, Inv, out var d)) return d;
        if (Regex.IsMatch(x, @"^[+-]?(\d+\.?\d*|\.\d+)[eE][+-]?\d+$") && double.TryParse(x, NumberStyles.Float, Inv, out var r)) return (decimal)r;
        throw new SqlErr(8114, $"Error converting data type {Src(f)} to numeric.");
    }

    /// <summary>Rounds to the scale of t (away from zero) and checks the precision.</summary>
    public static decimal Fit(decimal d, ST t)
    {
        int s = t.K == K.Money ? 4 : t.S, p = t.K == K.Money ? 19 : t.P;
        d = Math.Round(d, Math.Min(s, 28), MidpointRounding.AwayFromZero);
        if (p - s < 29 && Math.Abs(decimal.Truncate(d)) >= Pow10(p - s))
            throw new SqlErr(8115, $"Arithmetic overflow error converting {(t.K == K.Money ? "expression" : "numeric")} to data type {TypeName(t)}.");
        return Rescale(d, s);
    }
    static decimal Pow10(int n) { decimal r = 1; for (int i = 0; i < n; i++) r *= 10; return r; }
    /// <summary>Gives d exactly s digits after the point (for formatting and TDS).</summary>
    public static decimal Rescale(decimal d, int s)
    {
        s = Math.Min(s, 28);
        d = Math.Round(d, s, MidpointRounding.AwayFromZero);
        try { return d + new decimal(0, 0, 0, false, (byte)s); } catch (OverflowException) { return d; }
    }

    public static string FormatNum(V v) => v.O switch
    {
        long l => v.T.K == K.Bit ? (l != 0 ? "1" : "0") : l.ToString(Inv),
        decimal d => Rescale(d, v.T.K == K.Money ? 2 : v.T.S).ToString(v.T.K == K.Money ? "F2" : "F" + Math.Min(v.T.S, 28), Inv),
        double f => FormatFloat(f),
        _ => Convert.ToString(v.O, Inv)
    };
    static string FormatFloat(double f)
    {
        if (f == Math.Floor(f) && Math.Abs(f) < 1e6) return f.ToString("0", Inv);
        string r = f.ToString("G6", Inv);
        return r.Contains('E') ? Regex.Replace(r, @"E([+-])(\d+)", m => "e" + m.Groups[1].Value + m.Groups[2].Value.PadLeft(3, '0')) : r;
    }

    // ---- dates (DATEFORMAT dmy) ---------------------------------------------------------------
    static readonly Regex Dmy = new(@"^\s*(\d{1,2})[/.\-](\d{1,2})[/.\-](\d{2,4})(?:\s+(\d{1,2}):(\d{1,2})(?::(\d{1,2})(?:[.,:](\d{1,3}))?)?\s*([aApP])?\.?\s*(?:[mM]\.?)?)?\s*$", RegexOptions.Compiled);
    static readonly Regex Iso = new(@"^\s*(\d{4})-?(\d{2})-?(\d{2})(?:[T\s]+(\d{1,2}):(\d{2})(?::(\d{2})(?:\.(\d{1,7}))?)?)?\s*$", RegexOptions.Compiled);
    static readonly Regex Tim = new(@"^\s*(\d{1,2}):(\d{1,2})(?::(\d{1,2})(?:\.(\d{1,3}))?)?\s*([aApP])?\.?\s*(?:[mM]\.?)?\s*$", RegexOptions.Compiled);
    public static DateTime? ParseDate(string s)
    {
        if (s.Trim().Length == 0) return Epoch;
        try
        {
            var m = Iso.Match(s);
            if (m.Success) return Build(int.Parse(m.Groups[1].Value), int.Parse(m.Groups[2].Value), int.Parse(m.Groups[3].Value), m.Groups[4], m.Groups[5], m.Groups[6], m.Groups[7], null);
            m = Dmy.Match(s);
            if (m.Success)
            {
                int y = int.Parse(m.Groups[3].Value); if (m.Groups[3].Value.Length <= 2) y += y < 50 ? 2000 : 1900;
                return Build(y, int.Parse(m.Groups[2].Value), int.Parse(m.Groups[1].Value), m.Groups[4], m.Groups[5], m.Groups[6], m.Groups[7], m.Groups[8]);
            }
            m = Tim.Match(s);
            if (m.Success) return Build(1900, 1, 1, m.Groups[1], m.Groups[2], m.Groups[3], m.Groups[4], m.Groups[5]);
        }
        catch (ArgumentOutOfRangeException) { }
        return null;
    }
    static DateTime Build(int y, int mo, int d, Group h, Group mi, Group se, Group frac, Group ampm)
    {
        var dt = new DateTime(y, mo, d);
        if (h.Success)
        {
            int hh = int.Parse(h.Value);
            if (ampm != null && ampm.Success) { bool pm = char.ToLower(ampm.Value[0]) == 'p'; if (hh == 12) hh = 0; if (pm) hh += 12; }
            dt = dt.AddHours(hh).AddMinutes(int.Parse(mi.Value));
            if (se.Success) dt = dt.AddSeconds(int.Parse(se.Value));
            if (frac.Success) dt = dt.AddTicks((long)(double.Parse("0." + frac.Value, Inv) * TimeSpan.TicksPerSecond));
        }
        return Round300(dt);
    }
    /// <summary>datetime keeps 1/300 of a second.</summary>
    public static DateTime Round300(DateTime dt)
    {
        long ticks = dt.Ticks - dt.Date.Ticks; long t300 = (long)Math.Round(ticks * 300.0 / TimeSpan.TicksPerSecond);
        return dt.Date.AddTicks((long)Math.Round(t300 * (double)TimeSpan.TicksPerSecond / 300));
    }
    static readonly string[] Mon = { "Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec" };
    public static string FormatDate(DateTime d, int style) => style switch
    {
        103 => d.ToString("dd/MM/yyyy", Inv), 3 => d.ToString("dd/MM/yy", Inv),
        101 => d.ToString("MM/dd/yyyy", Inv), 1 => d.ToString("MM/dd/yy", Inv),
        104 => d.ToString("dd.MM.yyyy", Inv), 105 => d.ToString("dd-MM-yyyy", Inv), 112 => d.ToString("yyyyMMdd", Inv),
        108 or 8 => d.ToString("HH:mm:ss", Inv), 111 => d.ToString("yyyy/MM/dd", Inv),
        120 or 20 => d.ToString("yyyy-MM-dd HH:mm:ss", Inv), 121 or 21 => d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv),
        23 => d.ToString("yyyy-MM-dd", Inv), 126 => d.ToString("yyyy-MM-ddTHH:mm:ss.fff", Inv),
        _ => $"{Mon[d.Month - 1]} {d.Day,2} {d.Year} {(d.Hour % 12 == 0 ? 12 : d.Hour % 12),2}:{d.Minute:00}{(d.Hour < 12 ? "AM" : "PM")}"
    };
}
