// Stand-in for Microsoft SQL Server (see README, Stand-ins): a TDS server for Mono's System.Data.SqlClient
// that keeps each database in a SQLite file and runs T-SQL on it.
//   SqlServer <port> <data folder> [script.sql ...]
// Listens on 127.0.0.1:<port>. When the data folder is new it creates master, then runs the scripts in order.
using System.Net;
using System.Net.Sockets;

namespace SqlServerStandIn;

public static class Program
{
    public static int Main(string[] args)
    {
        if (args.Length < 2 || !int.TryParse(args[0], out var port))
        {
            Console.Error.WriteLine("usage: SqlServer <port> <data folder> [script.sql ...]");
            return 2;
        }
        var server = new Server(Path.GetFullPath(args[1]));
        if (server.IsNew)
            foreach (var script in args.Skip(2))
            {
                var err = server.RunScript(File.ReadAllText(script));
                if (err != null) { Console.Error.WriteLine($"{script}: {err}"); return 1; }
                Console.WriteLine($"ran {script}");
            }
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        Console.WriteLine($"listening on 127.0.0.1:{port}, data in {server.DataDir}");
        while (true)
        {
            var client = listener.AcceptTcpClient();
            new Thread(() => Serve(server, client)) { IsBackground = true }.Start();
        }
    }

    static void Serve(Server server, TcpClient client)
    {
        using var _ = client;
        // A reply goes out as a packet header and its data in two writes; without NoDelay the second waits for the client's delayed ACK.
        client.NoDelay = true;
        var stream = client.GetStream();
        Session session = null;
        int packetSize = 4096;
        string db = "master";
        try
        {
            while (true)
            {
                var req = TdsReader.Read(stream);
                if (req == null) break;
                var w = new TdsWriter();
                switch (req.Type)
                {
                    case 0x12: // prelogin: version, no encryption, no MARS
                        w.Bytes(new byte[] { 0, 0, 16, 0, 6, 1, 0, 22, 0, 1, 4, 0, 23, 0, 1, 0xFF, 15, 0, 0x07, 0xD0, 0, 0, 2, 0 });
                        w.Send(stream, packetSize); break;
                    case 0x10: // login7
                        {
                            int ib = BitConverter.ToUInt16(req.Data, 68), cch = BitConverter.ToUInt16(req.Data, 70);
                            db = System.Text.Encoding.Unicode.GetString(req.Data, ib, cch * 2);
                            int size = BitConverter.ToInt32(req.Data, 8); if (size >= 512 && size <= 32767) packetSize = size;
                            session = new Session(server);
                            try { if (db.Length > 0) session.Use(db); else db = "master"; }
                            catch (SqlError)
                            {
                                w.Error(4060, $"Cannot open database \"{db}\" requested by the login. The login failed.", 11);
                                w.Done(0xFD, TdsWriter.DoneError, 0, 0); w.Send(stream, packetSize); return;
                            }
                            w.EnvChange(1, session.CurrentDb, "master");
                            w.EnvChangeBytes(7, TdsWriter.Collation, Array.Empty<byte>());
                            w.EnvChange(2, "us_english", "");
                            w.LoginAck();
                            w.EnvChange(4, packetSize.ToString(), "4096");
                            w.Done(0xFD, 0, 0, 0);
                            w.Send(stream, packetSize); break;
                        }
                    case 0x06: // attention: everything already ran to its end
                        w.Done(0xFD, TdsWriter.DoneAttn, 0, 0); w.Send(stream, packetSize); break;
                    default:
                        lock (server.Lock)
                            try
                            {
                                if ((req.Status & 0x18) != 0) session.Reset(db, (req.Status & 0x10) == 0); // a pooled connection taken again
                                session.Handle(req, w);
                            }
                            catch (Exception e) when (e is not IOException)
                            {
                                w.Error(50000, e.Message); w.Done(0xFD, TdsWriter.DoneError, 0, 0);
                            }
                        w.Send(stream, packetSize); break;
                }
            }
        }
        catch (IOException) { }
        catch (Exception e) { Console.Error.WriteLine(e); }
        finally { if (session != null) lock (server.Lock) session.Dispose(); }
    }
}
