// Stands in for SQL Server (tests and development of this project): listens on 127.0.0.1:<port>,
// keeps the database in the SQLite file given, and on a new file first runs the scripts given.
// Usage: dotnet SqlServer.dll <port> <database-file> [script.sql ...]
using System.Net;
using System.Net.Sockets;
using System.Text.RegularExpressions;
using SqlServer;

if (args.Length < 2) { Console.Error.WriteLine("usage: SqlServer <port> <database-file> [script.sql ...]"); return 2; }
int port = int.Parse(args[0]);
Catalog.DbPath = Path.GetFullPath(args[1]);
bool fresh = !File.Exists(Catalog.DbPath);
using (var db = Catalog.Open())
{
    if (fresh) { Catalog.Exec(db, "PRAGMA journal_mode=WAL"); Catalog.Exec(db, "CREATE TABLE __ddl(sql TEXT)"); }
    else Catalog.Load(db);
}
if (fresh)
{
    var session = new Session { Out = new NoOut() };
    foreach (var script in args.Skip(2))
    {
        var batches = Regex.Split(File.ReadAllText(script), @"^[ \t]*GO[ \t]*\r?$", RegexOptions.Multiline | RegexOptions.IgnoreCase);
        for (int i = 0; i < batches.Length; i++)
        {
            if (batches[i].Trim().Length == 0) continue;
            try { session.RunBatch(batches[i], null); }
            catch (SqlErr e)
            {
                Console.Error.WriteLine($"{script}: batch {i + 1} (line {batches.Take(i).Sum(b => b.Count(c => c == '\n')) + 1}): {e.Message}");
                session.Dispose(); Microsoft.Data.Sqlite.SqliteConnection.ClearAllPools();
                foreach (var f in new[] { "", "-wal", "-shm" }) File.Delete(Catalog.DbPath + f);
                return 1;
            }
        }
    }
    session.Dispose();
}
var listener = new TcpListener(IPAddress.Loopback, port);
listener.Start();
Console.WriteLine("ready");
Console.Out.Flush();
while (true)
{
    var c = listener.AcceptTcpClient();
    c.NoDelay = true;
    new Thread(() => new Tds(c).Serve()) { IsBackground = true }.Start();
}

sealed class NoOut : IOut
{
    public void Result(Result r) { }
    public void Done(ushort cmd, long count) { }
    public void Error(SqlErr e, ushort cmd) => throw e;
    public void Tran(byte type, long oldId, long newId) { }
}
