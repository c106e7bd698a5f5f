// Stand-in for the SQL Server that BelmeLix backs up from: a TDS server on loopback whose databases are the store files
// (<name>.xml) of one data folder. It takes integrated-security logins, accepting the login's Kerberos ticket with
// GSSAPI (the service key comes from the keytab that KRB5_KTNAME names), and the SQL Server login sa with the password
// that MSSQL_SA_PASSWORD gives (as SQL Server on Linux takes it), and serves BACKUP DATABASE @database TO DISK = @path
// sent through sp_executesql, writing that database's file to the path. Errors are SQL Server's.
// Usage: [MSSQL_SA_PASSWORD=<password>] mono TdsServer.exe <port> <data folder>
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading.Tasks;

static class Program {
    static string folder;

    static void Main(string[] args) {
        int port = args.Length > 0 ? int.Parse(args[0]) : 14330;
        folder = Path.GetFullPath(args.Length > 1 ? args[1] : ".");
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        Console.WriteLine("TDS server on 127.0.0.1:" + port + ", databases in " + folder);
        while (true) {
            var client = listener.AcceptTcpClient();
            Task.Run(() => { using (client) try { Serve(client.GetStream()); } catch (Exception e) { Console.WriteLine(e.Message); } });
        }
    }

    static string Database(string name) => Path.Combine(folder, name + ".xml");

    static void Serve(Stream s) {
        if (Read(s, out _) == null) return;  // PRELOGIN: answered with the version and "encryption not supported"
        Send(s, new byte[] { 0, 0, 11, 0, 6, 1, 0, 17, 0, 1, 0xFF, 16, 0, 0, 0, 0, 0, 2 });
        var login = Read(s, out _);
        if (login == null) return;
        string Text(int at) => Encoding.Unicode.GetString(login, U16(login, at), U16(login, at + 2) * 2);
        // the password's bytes have their halves swapped and are XORed with 0xA5
        string Password() => Encoding.Unicode.GetString(login.Skip(U16(login, 44)).Take(U16(login, 46) * 2).Select(b => (byte)((b ^ 0xA5) << 4 | (b ^ 0xA5) >> 4)).ToArray());
        string db = Text(68), user = Text(40), who = user;
        var reply = new BinaryWriter(new MemoryStream());
        bool integrated = (login[25] & 0x80) != 0;
        if (!integrated && (user != "sa" || Password() != Environment.GetEnvironmentVariable("MSSQL_SA_PASSWORD"))) {
            Message(reply, 0xAA, 18456, 1, 14, "Login failed for user '" + user + "'.");
            Finish(s, reply, 0xFD, 2);
            return;
        }
        int cb = U16(login, 80);
        var token = login.Skip(U16(login, 78)).Take(cb == 0xFFFF ? (int)BitConverter.ToUInt32(login, 90) : cb).ToArray();
        IntPtr context = IntPtr.Zero;
        // Any principal whose ticket the keytab's key accepts is let in, with no check that it
        // maps to a server login or may open the database, unlike SQL Server.
        while (integrated) {
            var major = Accept(ref context, token, out var answer, out who);
            if (major == 1) { Send(s, new byte[] { 0xED }.Concat(BitConverter.GetBytes((ushort)answer.Length)).Concat(answer).ToArray()); token = Read(s, out _); continue; }
            if (major == 0) break;
            Console.WriteLine("Ticket refused: " + who);
            Message(reply, 0xAA, 18452, 1, 14, "Login failed. The login is from an untrusted domain and cannot be used with Integrated authentication.");
            Finish(s, reply, 0xFD, 2);
            return;
        }
        Console.WriteLine("Login of " + who + " to " + db);
        if (db != "" && !File.Exists(Database(db))) {
            Message(reply, 0xAA, 4060, 1, 11, "Cannot open database \"" + db + "\" requested by the login. The login failed.");
            Message(reply, 0xAA, 18456, 1, 14, "Login failed for user '" + who + "'.");
            Finish(s, reply, 0xFD, 2);
            return;
        }
        Token(reply, 0xE3, b => { b.Write((byte)1); BVar(b, db == "" ? "master" : db); BVar(b, "master"); });
        Token(reply, 0xE3, b => { b.Write(new byte[] { 7, 5, 0x09, 0x04, 0xD0, 0x00, 0x34, 0 }); });  // collation Latin1_General CI_AS
        // The LOGINACK always reports TDS 7.4 and server version 16.0, whatever TDS version the
        // client asked for.
        Token(reply, 0xAD, b => { b.Write((byte)1); b.Write(new byte[] { 0x74, 0, 0, 4 }); BVar(b, "Microsoft SQL Server"); b.Write(new byte[] { 16, 0, 0, 0 }); });
        Finish(s, reply, 0xFD, 0);
        // Only RPC requests are handled, and an attention (type 6) gets no reply at all, where SQL
        // Server acknowledges it with a DONE token that carries the attention bit.
        for (byte[] request; (request = Read(s, out var type)) != null; ) {
            if (type == 3) Rpc(s, request);
            else if (type != 6) { Message(reply, 0xAA, 2812, 62, 16, "Only BACKUP DATABASE @database TO DISK = @path through sp_executesql is served here."); Finish(s, reply, 0xFD, 2); }
        }
    }

    // An RPC request: sp_executesql with the statement, the parameter declarations and the nvarchar parameters.
    static void Rpc(Stream s, byte[] m) {
        int p = (int)BitConverter.ToUInt32(m, 0), nameLength = U16(m, p);
        // The procedure name, or the procedure id when the length is 0xFFFF, is skipped unread, so
        // any RPC is treated as sp_executesql.
        p += 4 + (nameLength == 0xFFFF ? 2 : nameLength * 2);
        var values = new List<KeyValuePair<string, string>>();
        var reply = new BinaryWriter(new MemoryStream());
        while (p < m.Length) {
            string name = Encoding.Unicode.GetString(m, p + 1, m[p] * 2);
            p += 1 + m[p] * 2 + 1;
            byte type = m[p];
            if (type != 0xE7 && type != 0xEF || U16(m, p + 1) == 0xFFFF) {
                Message(reply, 0xAA, 8016, 1, 16, "Parameter " + name + " has a type that this server does not take.");
                Finish(s, reply, 0xFE, 2);
                return;
            }
            int length = U16(m, p + 8);
            values.Add(new KeyValuePair<string, string>(name, length == 0xFFFF ? null : Encoding.Unicode.GetString(m, p + 10, length)));
            p += 10 + (length == 0xFFFF ? 0 : length);
        }
        var backup = Regex.Match(values.FirstOrDefault().Value ?? "", @"^\s*BACKUP\s+DATABASE\s+(@\w+)\s+TO\s+DISK\s*=\s*(@\w+)\s*;?\s*$", RegexOptions.IgnoreCase);
        string Value(int group) => values.Skip(2).FirstOrDefault(v => string.Equals(v.Key, backup.Groups[group].Value, StringComparison.OrdinalIgnoreCase)).Value;
        if (!backup.Success) Message(reply, 0xAA, 102, 1, 15, "Incorrect syntax: only BACKUP DATABASE @database TO DISK = @path is served here.");
        else if (!File.Exists(Database(Value(1) ?? ""))) {
            Message(reply, 0xAA, 911, 11, 16, "Database '" + Value(1) + "' does not exist. Make sure that the name is entered correctly.");
            Message(reply, 0xAA, 3013, 1, 16, "BACKUP DATABASE is terminating abnormally.");
        } else try {
            // The database's store file is copied as it is and an existing file is overwritten,
            // where SQL Server writes a backup set in its own format and by default appends it to
            // an existing file.
            File.Copy(Database(Value(1)), Value(2), true);
            Console.WriteLine("Backup of " + Value(1) + " to " + Value(2));
            // The page count is the copy's size in 8192-byte pages, rounded up (20000 bytes gives
            // 3). The message leaves out the seconds and MB/sec that SQL Server adds.
            Message(reply, 0xAB, 3014, 1, 0, "BACKUP DATABASE successfully processed " + (new FileInfo(Value(2)).Length + 8191) / 8192 + " pages.");
            Finish(s, reply, 0xFE, 0);
            return;
        } catch (Exception e) when (e is IOException || e is UnauthorizedAccessException || e is ArgumentException) {
            Message(reply, 0xAA, 3201, 1, 16, "Cannot open backup device '" + Value(2) + "'. Operating system error: " + e.Message);
            Message(reply, 0xAA, 3013, 1, 16, "BACKUP DATABASE is terminating abnormally.");
        }
        Finish(s, reply, 0xFE, 2);
    }

    static int U16(byte[] b, int at) => BitConverter.ToUInt16(b, at);

    static void Token(BinaryWriter w, byte type, Action<BinaryWriter> body) {
        var b = new BinaryWriter(new MemoryStream());
        body(b);
        var bytes = ((MemoryStream)b.BaseStream).ToArray();
        w.Write(type); w.Write((ushort)bytes.Length); w.Write(bytes);
    }

    static void BVar(BinaryWriter w, string text) { w.Write((byte)text.Length); w.Write(Encoding.Unicode.GetBytes(text)); }

    // An ERROR (0xAA) or INFO (0xAB) token.
    static void Message(BinaryWriter w, byte type, int number, byte state, byte level, string text) => Token(w, type, b => {
        b.Write(number); b.Write(state); b.Write(level);
        b.Write((ushort)text.Length); b.Write(Encoding.Unicode.GetBytes(text));
        BVar(b, Environment.MachineName); BVar(b, ""); b.Write(1);
    });

    // Ends the reply with a DONE (0xFD) or DONEPROC (0xFE) token and sends it.
    static void Finish(Stream s, BinaryWriter reply, byte done, ushort status) {
        reply.Write(done); reply.Write(status); reply.Write((ushort)0); reply.Write(0L);
        Send(s, ((MemoryStream)reply.BaseStream).ToArray());
        reply.BaseStream.SetLength(0);
    }

    // A tabular-result message in one packet.
    static void Send(Stream s, byte[] data) {
        var header = new byte[] { 4, 1, (byte)((data.Length + 8) >> 8), (byte)(data.Length + 8), 0, 0, 1, 0 };
        s.Write(header, 0, 8); s.Write(data, 0, data.Length);
    }

    // A whole message (its packets up to the one marked last); null when the client has gone.
    static byte[] Read(Stream s, out byte type) {
        var message = new MemoryStream();
        var header = new byte[8];
        type = 0;
        do {
            if (!Fill(s, header)) return null;
            type = header[0];
            var body = new byte[(header[2] << 8 | header[3]) - 8];
            if (!Fill(s, body)) return null;
            message.Write(body, 0, body.Length);
        } while ((header[1] & 1) == 0);
        return message.ToArray();
    }

    static bool Fill(Stream s, byte[] b) {
        for (int n = 0, r; n < b.Length; n += r) if ((r = s.Read(b, n, b.Length - n)) == 0) return false;
        return true;
    }

    // GSSAPI acceptance of the client's token; 0 when done, 1 when the client must answer, else the failure (in who).
    const string Gss = "libgssapi_krb5.so.2";
    [StructLayout(LayoutKind.Sequential)] struct Buffer { public IntPtr Length, Value; }
    [DllImport(Gss)] static extern uint gss_accept_sec_context(out uint minor, ref IntPtr context, IntPtr credential, ref Buffer input,
        IntPtr bindings, out IntPtr source, IntPtr mech, out Buffer output, IntPtr flags, IntPtr time, IntPtr delegated);
    [DllImport(Gss)] static extern uint gss_display_name(out uint minor, IntPtr name, out Buffer text, IntPtr type);
    [DllImport(Gss)] static extern uint gss_display_status(out uint minor, uint status, int type, IntPtr mech, ref uint more, out Buffer text);
    [DllImport(Gss)] static extern uint gss_release_buffer(out uint minor, ref Buffer buffer);

    static uint Accept(ref IntPtr context, byte[] token, out byte[] answer, out string who) {
        var input = new Buffer { Length = (IntPtr)token.Length, Value = Marshal.AllocHGlobal(token.Length) };
        Marshal.Copy(token, 0, input.Value, token.Length);
        var major = gss_accept_sec_context(out var minor, ref context, IntPtr.Zero, ref input, IntPtr.Zero, out var source, IntPtr.Zero, out var output, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero);
        Marshal.FreeHGlobal(input.Value);
        answer = Take(output);
        if (major > 1) { uint more = 0; gss_display_status(out _, major, 1, IntPtr.Zero, ref more, out var a); more = 0; gss_display_status(out _, minor, 2, IntPtr.Zero, ref more, out var b); who = Encoding.UTF8.GetString(Take(a)) + ": " + Encoding.UTF8.GetString(Take(b)); }
        else if (major == 0) { gss_display_name(out _, source, out var name, IntPtr.Zero); who = Encoding.UTF8.GetString(Take(name)); }
        else who = null;
        return major;
    }

    static byte[] Take(Buffer b) {
        var bytes = new byte[(int)b.Length];
        if (bytes.Length > 0) Marshal.Copy(b.Value, bytes, 0, bytes.Length);
        gss_release_buffer(out _, ref b);
        return bytes;
    }
}
