// Stand-in for SQL Server's TDS listener on 127.0.0.1:1433: PRELOGIN without encryption;
// LOGIN7 with an integrated-security token or a SQL login, both accepted unchecked; SQL
// batches; RPCs (sp_executesql and stored procedures by name); transaction-manager requests,
// acknowledged; attention. Each connection is served on its own thread.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

static class Tds
{
    static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
    static readonly Dictionary<string, byte[]> TypeInfos = new Dictionary<string, byte[]>
    {
        ["int"] = new byte[] { 0x26, 4 }, ["bigint"] = new byte[] { 0x26, 8 }, ["bit"] = new byte[] { 0x68, 1 },
        ["float"] = new byte[] { 0x6D, 8 }, ["uniqueidentifier"] = new byte[] { 0x24, 16 },
        ["varbinary"] = new byte[] { 0xA5, 0xFF, 0xFF }, ["nvarchar"] = new byte[] { 0xE7, 0xFF, 0xFF }.Concat(Collation).ToArray(),
    };

    public static void Listen()
    {
        var listener = new TcpListener(IPAddress.Loopback, 1433);
        listener.Start();
        while (true)
        {
            var client = listener.AcceptTcpClient();
            new Thread(() => Serve(client)) { IsBackground = true }.Start();
        }
    }

    static void Serve(TcpClient client)
    {
        using (client)
            try
            {
                var stream = client.GetStream();
                while (true)
                {
                    var (type, data) = Read(stream);
                    var reply = new BinaryWriter(new MemoryStream(), Encoding.Unicode);
                    // Attention gets an acknowledging DONE at once, with nothing cancelled, since
                    // each request here runs to its end before the next packet is read.
                    if (type == 0x12) PreLogin(reply);
                    else if (type == 0x10) Login(data, reply);
                    else if (type == 0x0E) Transaction(data, reply);
                    else if (type == 0x06) Done(reply, 0xFD, 0x20, 0);
                    else if (type == 0x01 || type == 0x03) Request(type, data, reply);
                    else return;
                    Send(stream, ((MemoryStream)reply.BaseStream).ToArray());
                }
            }
            catch (Exception e) when (e is IOException || e is EndOfStreamException || e is SocketException) { }
    }

    static (int Type, byte[] Data) Read(Stream stream)
    {
        var data = new MemoryStream();
        var header = new byte[8];
        do
        {
            stream.ReadExactly(header);
            var body = new byte[(header[2] << 8 | header[3]) - 8];
            stream.ReadExactly(body);
            data.Write(body);
        } while ((header[1] & 1) == 0);
        return (header[0], data.ToArray());
    }

    static void Send(Stream stream, byte[] data)
    {
        int at = 0, id = 1;
        do
        {
            int length = Math.Min(4088, data.Length - at);
            stream.Write(new byte[] { 0x04, (byte)(at + length >= data.Length ? 1 : 0), (byte)((length + 8) >> 8), (byte)(length + 8), 0, 0, (byte)id++, 0 });
            stream.Write(data, at, length);
            at += length;
        } while (at < data.Length);
    }

    static void PreLogin(BinaryWriter w)
    {
        // VERSION (9.0), ENCRYPTION (not supported), INSTOPT, MARS (off)
        w.Write(new byte[] { 0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, 0xFF, 9, 0, 0, 0, 0, 0, 2, 0, 0 });
    }

    static void Login(byte[] data, BinaryWriter w)
    {
        // The database named in LOGIN7 is reported back as the current one without being checked.
        var database = Encoding.Unicode.GetString(data, BitConverter.ToUInt16(data, 68), BitConverter.ToUInt16(data, 70) * 2);
        Token(w, 0xE3, t => { t.Write((byte)1); BVarChar(t, database); BVarChar(t, "master"); });
        Token(w, 0xE3, t => { t.Write((byte)7); t.Write((byte)5); t.Write(Collation); t.Write((byte)0); });
        // The packet size is reported as 4096 whatever LOGIN7 asked for; Send cuts replies into
        // packets of that size.
        Token(w, 0xE3, t => { t.Write((byte)4); BVarChar(t, "4096"); BVarChar(t, "4096"); });
        Token(w, 0xAD, t =>
        {
            t.Write((byte)1);
            t.Write(data.Skip(4).Take(4).Reverse().ToArray());
            BVarChar(t, "Microsoft SQL Server");
            t.Write(new byte[] { 9, 0, 0, 0 });
        });
        Done(w, 0xFD, 0, 0);
    }

    static void Transaction(byte[] data, BinaryWriter w)
    {
        // Transaction-manager requests are only acknowledged, with descriptor 1; the engine keeps
        // no transaction, so nothing is committed or rolled back beyond what each statement does.
        var request = BitConverter.ToUInt16(data, BitConverter.ToInt32(data, 0));
        var descriptor = BitConverter.GetBytes(1L);
        if (request == 5) Token(w, 0xE3, t => { t.Write((byte)8); t.Write((byte)8); t.Write(descriptor); t.Write((byte)0); });
        else Token(w, 0xE3, t => { t.Write((byte)(request == 7 ? 9 : 10)); t.Write((byte)0); t.Write((byte)8); t.Write(descriptor); });
        Done(w, 0xFD, 0, 0);
    }

    // A SQL batch, or an RPC: sp_executesql or a stored procedure by name.
    static void Request(int type, byte[] data, BinaryWriter w)
    {
        Subscription request = null;
        int at = BitConverter.ToInt32(data, 0);
        // Of the headers, only a query notification one is read, for its id and the Service in its
        // options; its timeout is not used.
        for (int p = 4; p < at; p += BitConverter.ToInt32(data, p))
            if (BitConverter.ToUInt16(data, p + 4) == 1)
            {
                int q = p + 6;
                var id = Encoding.Unicode.GetString(data, q + 2, BitConverter.ToUInt16(data, q));
                q += 2 + BitConverter.ToUInt16(data, q);
                var options = Encoding.Unicode.GetString(data, q + 2, BitConverter.ToUInt16(data, q));
                request = new Subscription { UserData = id, Service = Regex.Match(options, @"Service=([^;]+)").Groups[1].Value };
            }
        var results = new List<Result>();
        var parameters = new List<(string Name, bool Output, byte[] TypeInfo, object Value)>();
        var vars = new Vars();
        string procedure = null;
        byte done = 0xFD;
        try
        {
            if (type == 0x01)
            {
                var sql = Encoding.Unicode.GetString(data, at, data.Length - at);
                Console.WriteLine(sql);
                Engine.Execute(sql, vars, results, request);
            }
            else
            {
                done = 0xFF;
                int length = BitConverter.ToUInt16(data, at);
                procedure = length == 0xFFFF ? "sp_executesql" : Encoding.Unicode.GetString(data, at + 2, length * 2);
                at += (length == 0xFFFF ? 4 : 2 + length * 2) + 2;
                while (at < data.Length)
                {
                    var name = Encoding.Unicode.GetString(data, at + 1, data[at] * 2);
                    at += 1 + data[at] * 2;
                    var output = (data[at++] & 1) == 1;
                    var (typeInfo, value) = ReadValue(data, ref at);
                    parameters.Add((name, output, typeInfo, value));
                    if (name.Length > 0) vars[name] = value;
                }
                Console.WriteLine(procedure + ": " + string.Join(", ", parameters.Select(p => p.Name + " = " + p.Value)));
                if (procedure == "sp_executesql")
                    Engine.Execute((string)parameters[0].Value, vars, results, request);
                else
                    Engine.Call(procedure, vars, results);
            }
            Results(w, results, done);
        }
        catch (Exception e)
        {
            Console.WriteLine(e.Message);
            Results(w, results, done);
            // Every failure goes out as error 50000, state 1, class 16 with the exception's text,
            // where SQL Server sends the actual error's number.
            Token(w, 0xAA, t =>
            {
                t.Write(50000); t.Write((byte)1); t.Write((byte)16);
                t.Write((ushort)e.Message.Length); t.Write(e.Message.ToCharArray());
                BVarChar(t, "localhost"); BVarChar(t, procedure ?? ""); t.Write(1);
            });
            Done(w, (byte)(type == 0x01 ? 0xFD : 0xFE), 2, 0);
            return;
        }
        if (type == 0x01)
        {
            Done(w, 0xFD, 0, 0);
            return;
        }
        // The return status is always 0, where SQL Server sends the procedure's RETURN value.
        w.Write((byte)0x79); w.Write(0);
        ushort ordinal = 0;
        foreach (var p in parameters)
        {
            if (p.Output)
            {
                // Output values go back with the type info the client sent, not the type the
                // procedure declared.
                w.Write((byte)0xAC); w.Write(ordinal); BVarChar(w, p.Name); w.Write((byte)1); w.Write(0); w.Write((ushort)0);
                w.Write(p.TypeInfo);
                WriteValue(w, p.TypeInfo, vars[p.Name]);
            }
            ordinal++;
        }
        Done(w, 0xFE, 0, 0);
    }

    static void Results(BinaryWriter w, List<Result> results, byte done)
    {
        foreach (var r in results)
        {
            if (r.Columns != null)
            {
                var types = r.Kinds.Select(k => TypeInfos[k]).ToArray();
                w.Write((byte)0x81); w.Write((ushort)r.Columns.Length);
                for (int i = 0; i < types.Length; i++)
                {
                    w.Write(0); w.Write((ushort)1); w.Write(types[i]); BVarChar(w, r.Columns[i]);
                }
                foreach (var row in r.Rows)
                {
                    w.Write((byte)0xD1);
                    for (int i = 0; i < types.Length; i++) WriteValue(w, types[i], row[i]);
                }
            }
            Done(w, done, (ushort)(r.Count >= 0 ? 0x11 : 0x01), r.Count);
        }
    }

    static (byte[] TypeInfo, object Value) ReadValue(byte[] data, ref int at)
    {
        int start = at;
        byte type = data[at++];
        byte[] bytes;
        if (type == 0x30 || type == 0x32 || type == 0x34 || type == 0x38 || type == 0x7F)
        {
            int size = type == 0x34 ? 2 : type == 0x38 ? 4 : type == 0x7F ? 8 : 1;
            bytes = data.Skip(at).Take(size).ToArray();
            at += size;
            return (new byte[] { 0x26, (byte)size }, Integer(bytes));
        }
        if (type == 0x26 || type == 0x68 || type == 0x6D || type == 0x24)
        {
            at++;
            var typeInfo = data[start..at];
            bytes = data.Skip(at + 1).Take(data[at]).ToArray();
            at += 1 + bytes.Length;
            object value = bytes.Length == 0 ? null : type == 0x24 ? new Guid(bytes) :
                type == 0x6D ? (bytes.Length == 8 ? BitConverter.ToDouble(bytes) : BitConverter.ToSingle(bytes)) : Integer(bytes);
            return (typeInfo, value);
        }
        // Other parameter types throw NotSupportedException, where SQL Server accepts more types.
        bool text = type != 0xA5 && type != 0xAD, plp = type == 0xF1;
        if (type == 0xF1) at++;
        else if (type == 0xE7 || type == 0xEF || type == 0xA7 || type == 0xAF || !text)
        {
            plp = BitConverter.ToUInt16(data, at) == 0xFFFF;
            at += text && type != 0xA5 ? 7 : 2;
        }
        else throw new NotSupportedException($"Parameter type 0x{type:X2} is not supported.");
        var info = data[start..at];
        if (plp)
        {
            bool isNull = BitConverter.ToInt64(data, at) == -1;
            var chunks = new MemoryStream();
            for (at += 8; !isNull; at += 4 + BitConverter.ToInt32(data, at))
                if (BitConverter.ToInt32(data, at) == 0) { at += 4; break; }
                else chunks.Write(data, at + 4, BitConverter.ToInt32(data, at));
            bytes = isNull ? null : chunks.ToArray();
        }
        else
        {
            int length = BitConverter.ToUInt16(data, at);
            bytes = length == 0xFFFF ? null : data[(at + 2)..(at + 2 + length)];
            at += 2 + (length == 0xFFFF ? 0 : length);
        }
        return (info, bytes == null || !text ? bytes : (type == 0xA7 || type == 0xAF ? Encoding.Latin1 : Encoding.Unicode).GetString(bytes));
    }

    static long Integer(byte[] b) => b.Length == 1 ? b[0] : b.Length == 2 ? BitConverter.ToInt16(b) : b.Length == 4 ? BitConverter.ToInt32(b) : BitConverter.ToInt64(b);

    static void WriteValue(BinaryWriter w, byte[] typeInfo, object value)
    {
        byte type = typeInfo[0];
        byte[] bytes;
        if (type == 0x26 || type == 0x68 || type == 0x6D || type == 0x24)
        {
            bytes = value == null ? new byte[0] : type == 0x24 ? (value is Guid g ? g : Guid.Parse(value.ToString())).ToByteArray() :
                type == 0x6D ? BitConverter.GetBytes(Convert.ToDouble(value)) : BitConverter.GetBytes(Convert.ToInt64(value))[..typeInfo[1]];
            w.Write((byte)bytes.Length); w.Write(bytes);
            return;
        }
        bytes = value == null ? null : value as byte[] ??
            (type == 0xA7 || type == 0xAF ? Encoding.Latin1 : Encoding.Unicode).GetBytes(Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture));
        if (type == 0xF1 || BitConverter.ToUInt16(typeInfo, 1) == 0xFFFF)
        {
            w.Write(bytes == null ? -1L : bytes.Length);
            if (bytes == null) return;
            if (bytes.Length > 0) { w.Write(bytes.Length); w.Write(bytes); }
            w.Write(0);
        }
        else
        {
            w.Write((ushort)(bytes?.Length ?? 0xFFFF));
            if (bytes != null) w.Write(bytes);
        }
    }

    static void Token(BinaryWriter w, byte token, Action<BinaryWriter> body)
    {
        var t = new BinaryWriter(new MemoryStream(), Encoding.Unicode);
        body(t);
        var bytes = ((MemoryStream)t.BaseStream).ToArray();
        w.Write(token); w.Write((ushort)bytes.Length); w.Write(bytes);
    }

    static void BVarChar(BinaryWriter w, string s)
    {
        w.Write((byte)s.Length); w.Write(s.ToCharArray());
    }

    static void Done(BinaryWriter w, byte token, ushort status, long count)
    {
        w.Write(token); w.Write(status); w.Write((ushort)0xC1); w.Write(count < 0 ? 0 : count);
    }
}
