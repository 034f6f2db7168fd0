// Stands in for Microsoft SQL Server for this project's demo site and tests: one client
// connection speaking TDS 7.4 (PRELOGIN without encryption, LOGIN7, SQL batches and RPC calls of
// sp_executesql), with results written as COLMETADATA, ROW and DONE tokens.
using System.Buffers.Binary;
using System.Globalization;
using System.Net.Sockets;
using System.Numerics;
using System.Text;

namespace SqlServerStandIn;

sealed class TdsSession
{
    // Packet types and tokens of MS-TDS.
    const byte SqlBatch = 0x01, Rpc = 0x03, Reply = 0x04, Attention = 0x06, Login7 = 0x10, PreLogin = 0x12;
    const byte TokColMetadata = 0x81, TokRow = 0xD1, TokError = 0xAA, TokLoginAck = 0xAD, TokEnvChange = 0xE3;
    const byte TokReturnStatus = 0x79, TokDone = 0xFD, TokDoneProc = 0xFE, TokDoneInProc = 0xFF;
    const ushort DoneMore = 0x01, DoneError = 0x02, DoneCount = 0x10, DoneAttn = 0x20;
    static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 }; // SQL_Latin1_General_CP1_CI_AS

    readonly TcpClient client;
    readonly NetworkStream net;
    readonly Dictionary<string, Catalog> catalogs;
    readonly ushort spid;
    Catalog catalog;
    int packetSize = 4096;
    byte packetId;

    public TdsSession(TcpClient client, Dictionary<string, Catalog> catalogs, ushort spid)
    {
        this.client = client;
        this.catalogs = catalogs;
        this.spid = spid;
        client.NoDelay = true;
        net = client.GetStream();
    }

    public void Run()
    {
        try
        {
            while (ReadMessage() is var (type, data))
            {
                switch (type)
                {
                    case PreLogin: SendPreLogin(); break;
                    case Login7: Login(data); break;
                    case SqlBatch when catalog != null: Batch(data); break;
                    case Rpc when catalog != null: Procedure(data); break;
                    // Each request runs to completion before the next message is read, so an
                    // attention only gets its acknowledging DONE here and cancels nothing, whereas
                    // SQL Server stops the batch that is still running.
                    case Attention: Send(w => Done(w, TokDone, DoneAttn, 0, -1)); break;
                    default: Send(w => Error(w, 50000, $"The stand-in does not handle TDS message type 0x{type:X2} here.", TokDone)); break;
                }
            }
        }
        catch (Exception ex) when (ex is IOException or SocketException or ObjectDisposedException) { }
        catch (Exception ex) { Console.Error.WriteLine($"spid {spid}: {ex.GetType().Name}: {ex.Message}"); }
        finally { client.Close(); }
    }

    /// <summary>Reads packets up to the end of message; null when the client has gone.</summary>
    (byte Type, byte[] Data)? ReadMessage()
    {
        var data = new MemoryStream();
        var header = new byte[8];
        while (true)
        {
            if (!ReadFully(header)) return null;
            int length = BinaryPrimitives.ReadUInt16BigEndian(header.AsSpan(2));
            var payload = new byte[Math.Max(0, length - 8)];
            if (!ReadFully(payload)) return null;
            data.Write(payload); // header status 0x08/0x10 (reset connection) needs nothing: no session state is kept
            if ((header[1] & 0x01) != 0) return (header[0], data.ToArray());
        }
    }

    bool ReadFully(byte[] buffer)
    {
        for (int got = 0, n; got < buffer.Length; got += n)
            if ((n = net.Read(buffer, got, buffer.Length - got)) == 0) return false;
        return true;
    }

    /// <summary>Sends one reply message, split into packets of the negotiated size.</summary>
    void Send(Action<BinaryWriter> body)
    {
        var ms = new MemoryStream();
        using (var w = new BinaryWriter(ms, Encoding.Unicode, true)) body(w);
        var data = ms.ToArray();
        int max = packetSize - 8, offset = 0;
        do
        {
            int n = Math.Min(max, data.Length - offset);
            var packet = new byte[n + 8];
            packet[0] = Reply;
            packet[1] = (byte)(offset + n >= data.Length ? 1 : 0);
            BinaryPrimitives.WriteUInt16BigEndian(packet.AsSpan(2), (ushort)(n + 8));
            BinaryPrimitives.WriteUInt16BigEndian(packet.AsSpan(4), spid);
            packet[6] = ++packetId;
            Array.Copy(data, offset, packet, 8, n);
            net.Write(packet);
            offset += n;
        } while (offset < data.Length);
    }

    void SendPreLogin()
    {
        // VERSION 15.0.2000, ENCRYPTION 2 (not supported), INSTOPT 0, THREADID (empty), MARS 0.
        var options = new (byte Token, byte[] Value)[]
        {
            (0x00, new byte[] { 15, 0, 0x07, 0xD0, 0, 0 }), (0x01, new byte[] { 2 }),
            (0x02, new byte[] { 0 }), (0x03, Array.Empty<byte>()), (0x04, new byte[] { 0 }),
        };
        Send(w =>
        {
            int offset = options.Length * 5 + 1;
            foreach (var (token, value) in options)
            {
                w.Write(token);
                w.Write(BinaryPrimitives.ReverseEndianness((ushort)offset));
                w.Write(BinaryPrimitives.ReverseEndianness((ushort)value.Length));
                offset += value.Length;
            }
            w.Write((byte)0xFF);
            foreach (var (_, value) in options) w.Write(value);
        });
    }

    void Login(byte[] d)
    {
        // Only the packet size and the database name are read from LOGIN7. The user name and
        // password are ignored, so any credentials log in, whereas SQL Server authenticates the
        // login and refuses bad credentials.
        int requested = BitConverter.ToInt32(d, 8);
        packetSize = requested == 0 ? 4096 : Math.Clamp(requested, 512, 32767);
        int dbOffset = BitConverter.ToUInt16(d, 68), dbLength = BitConverter.ToUInt16(d, 70);
        string database = Encoding.Unicode.GetString(d, dbOffset, dbLength * 2);
        // An empty database name takes the first catalog in the dictionary, where SQL Server would
        // use the login's default database.
        if (database.Length == 0) database = catalogs.Keys.First();
        if (!catalogs.TryGetValue(database, out catalog))
        {
            Send(w => Error(w, 4060, $"Cannot open database \"{database}\" requested by the login. The login failed.", TokDone));
            return;
        }
        Send(w =>
        {
            Token(w, TokLoginAck, b =>
            {
                b.Write((byte)1);                               // interface: T-SQL
                b.Write(new byte[] { 0x74, 0x00, 0x00, 0x04 });  // TDS 7.4
                BVarChar(b, "Microsoft SQL Server");
                b.Write(new byte[] { 15, 0, 0x07, 0xD0 });       // 15.0.2000
            });
            Token(w, TokEnvChange, b => { b.Write((byte)1); BVarChar(b, database); BVarChar(b, "master"); });
            Token(w, TokEnvChange, b => { b.Write((byte)7); b.Write((byte)Collation.Length); b.Write(Collation); b.Write((byte)0); });
            Token(w, TokEnvChange, b => { b.Write((byte)4); BVarChar(b, packetSize.ToString(CultureInfo.InvariantCulture)); BVarChar(b, "4096"); });
            Done(w, TokDone, 0, 0, -1);
        });
    }

    void Batch(byte[] d)
    {
        int start = BitConverter.ToInt32(d, 0); // skip ALL_HEADERS
        string sql = Encoding.Unicode.GetString(d, start, d.Length - start);
        // The batch runs with no parameters, and the transaction descriptor in ALL_HEADERS is
        // skipped unread, so every batch runs outside any client transaction.
        var results = catalog.Execute(sql, Array.Empty<(string, object)>());
        Send(w => WriteResults(w, results, TokDone));
    }

    /// <summary>RPC: only sp_executesql (ProcID 10), whose statement is followed by the declaration and the named parameters.</summary>
    void Procedure(byte[] d)
    {
        var r = new RequestReader(d);
        r.Pos = BitConverter.ToInt32(d, 0);
        int nameLength = r.U16();
        bool isExecuteSql = nameLength == 0xFFFF
            ? r.U16() == 10
            : r.Text(nameLength).Equals("sp_executesql", StringComparison.OrdinalIgnoreCase);
        r.U16(); // option flags
        List<(string Name, object Value)> parameters;
        try
        {
            parameters = new();
            while (r.Pos < d.Length && d[r.Pos] is not (0x80 or 0xFF))
            {
                string name = r.Text(r.U8());
                r.U8(); // status flags
                parameters.Add((name, r.TypedValue()));
            }
        }
        catch (Exception ex) when (ex is NotSupportedException or ArgumentException or IndexOutOfRangeException)
        {
            Console.Error.WriteLine($"spid {spid}: bad RPC parameters: {ex.Message}");
            Send(w => Error(w, 8016, "The incoming RPC request has an incorrect parameter: " + ex.Message, TokDoneProc));
            return;
        }
        // SQL Server runs any stored procedure, whether named or given by ProcID. This stub
        // answers every other procedure with error 2812, and does the same for an sp_executesql
        // call whose first parameter is not a string.
        if (!isExecuteSql || parameters.Count == 0 || parameters[0].Value is not string sql)
        {
            Send(w => Error(w, 2812, "The stand-in runs sp_executesql calls only.", TokDoneProc));
            return;
        }
        var results = catalog.Execute(sql, parameters.Skip(2).Where(p => p.Name.Length > 0).ToList());
        Send(w =>
        {
            WriteResults(w, results, TokDoneInProc);
            if (results.Count == 0 || results[^1].ErrorNumber == 0)
            {
                w.Write(TokReturnStatus);
                w.Write(0);
                Done(w, TokDoneProc, 0, 0xE0, -1);
            }
        });
    }

    /// <summary>Each statement's result set and DONE; an error ends the reply with its ERROR and an error DONE.</summary>
    void WriteResults(BinaryWriter w, List<StatementResult> results, byte doneToken)
    {
        bool rpc = doneToken == TokDoneInProc;
        for (int i = 0; i < results.Count; i++)
        {
            var r = results[i];
            if (r.ErrorNumber != 0)
            {
                Error(w, r.ErrorNumber, r.ErrorMessage, rpc ? TokDoneProc : TokDone);
                return;
            }
            if (r.Columns != null)
            {
                ColMetadata(w, r.Columns);
                foreach (var row in r.Rows) Row(w, r.Columns, row);
            }
            bool more = rpc || i < results.Count - 1;
            Done(w, doneToken, (ushort)((more ? DoneMore : 0) | (r.Count >= 0 ? DoneCount : 0)), r.CurCmd, r.Count);
        }
        if (results.Count == 0 && !rpc) Done(w, TokDone, 0, 0, -1);
    }

    static void ColMetadata(BinaryWriter w, List<Column> columns)
    {
        w.Write(TokColMetadata);
        w.Write((ushort)columns.Count);
        foreach (var c in columns)
        {
            w.Write(0);          // user type
            w.Write((ushort)1);  // flags: nullable
            // Every column is described as nullable, with user type 0 and one of these six types
            // only. Strings and binaries are declared as 8000 bytes or max, whereas SQL Server
            // reports each column's declared type, length and nullability.
            switch (c.Type)
            {
                case ColType.Int: w.Write((byte)0x26); w.Write((byte)4); break;        // INTN(4)
                case ColType.BigInt: w.Write((byte)0x26); w.Write((byte)8); break;     // INTN(8)
                case ColType.Float: w.Write((byte)0x6D); w.Write((byte)8); break;      // FLTN(8)
                case ColType.DateTime: w.Write((byte)0x6F); w.Write((byte)8); break;   // DATETIMN(8)
                case ColType.NVarChar: w.Write((byte)0xE7); w.Write(c.Max ? (ushort)0xFFFF : (ushort)8000); w.Write(Collation); break;
                case ColType.VarBinary: w.Write((byte)0xA5); w.Write(c.Max ? (ushort)0xFFFF : (ushort)8000); break;
            }
            BVarChar(w, c.Name.Length > 128 ? c.Name[..128] : c.Name);
        }
    }

    static void Row(BinaryWriter w, List<Column> columns, object[] row)
    {
        w.Write(TokRow);
        for (int i = 0; i < columns.Count; i++)
        {
            object v = row[i];
            var c = columns[i];
            if (c.Type is ColType.NVarChar or ColType.VarBinary)
            {
                byte[] bytes = v switch { null => null, string s => Encoding.Unicode.GetBytes(s), _ => (byte[])v };
                if (c.Max)
                {
                    if (bytes == null) { w.Write(ulong.MaxValue); continue; } // PLP NULL
                    w.Write((ulong)bytes.Length);
                    if (bytes.Length > 0) { w.Write(bytes.Length); w.Write(bytes); }
                    w.Write(0); // PLP terminator
                }
                else if (bytes == null) w.Write((ushort)0xFFFF);
                else { w.Write((ushort)bytes.Length); w.Write(bytes); }
                continue;
            }
            if (v == null) { w.Write((byte)0); continue; }
            switch (c.Type)
            {
                case ColType.Int: w.Write((byte)4); w.Write((int)(long)v); break;
                case ColType.BigInt: w.Write((byte)8); w.Write((long)v); break;
                case ColType.Float: w.Write((byte)8); w.Write((double)v); break;
                case ColType.DateTime:
                    var dt = (DateTime)v;
                    uint ticks = (uint)Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3);
                    int days = (dt.Date - new DateTime(1900, 1, 1)).Days;
                    if (ticks >= 300u * 86400) { ticks = 0; days++; }
                    w.Write((byte)8); w.Write(days); w.Write(ticks);
                    break;
            }
        }
    }

    static void Error(BinaryWriter w, int number, string message, byte doneToken)
    {
        Token(w, TokError, b =>
        {
            b.Write(number);
            b.Write((byte)1);   // state
            b.Write((byte)16);  // class
            b.Write((ushort)message.Length); b.Write(Encoding.Unicode.GetBytes(message));
            BVarChar(b, "SQLSTANDIN");
            BVarChar(b, "");
            b.Write(1);         // line
        });
        Done(w, doneToken, DoneError, 0, -1);
    }

    static void Done(BinaryWriter w, byte token, ushort status, ushort curCmd, long count)
    {
        w.Write(token);
        w.Write(status);
        w.Write(curCmd);
        w.Write(Math.Max(count, 0));
    }

    /// <summary>A token with a USHORT length in front of its body.</summary>
    static void Token(BinaryWriter w, byte token, Action<BinaryWriter> body)
    {
        var ms = new MemoryStream();
        using (var b = new BinaryWriter(ms, Encoding.Unicode, true)) body(b);
        w.Write(token);
        w.Write((ushort)ms.Length);
        w.Write(ms.ToArray());
    }

    static void BVarChar(BinaryWriter w, string s)
    {
        w.Write((byte)s.Length);
        w.Write(Encoding.Unicode.GetBytes(s));
    }
}

/// <summary>Reads the little-endian fields and typed values of an RPC request.</summary>
sealed class RequestReader
{
    readonly byte[] d;
    public int Pos;

    public RequestReader(byte[] data) => d = data;

    public byte U8() => d[Pos++];
    public ushort U16() { var v = BitConverter.ToUInt16(d, Pos); Pos += 2; return v; }
    public uint U32() { var v = BitConverter.ToUInt32(d, Pos); Pos += 4; return v; }
    public ulong U64() { var v = BitConverter.ToUInt64(d, Pos); Pos += 8; return v; }
    public byte[] Bytes(int n) { var v = d.AsSpan(Pos, n).ToArray(); Pos += n; return v; }
    public string Text(int chars) => Encoding.Unicode.GetString(Bytes(chars * 2));

    /// <summary>TYPE_INFO and value of one parameter, as a .NET value (null for NULL).</summary>
    public object TypedValue()
    {
        byte type = U8();
        switch (type)
        {
            case 0x1F: return null;                                         // NULL
            case 0x30: case 0x32: case 0x34: case 0x38: case 0x7F:         // tinyint, bit, smallint, int, bigint
            case 0x3B: case 0x3E: case 0x3A: case 0x3D: case 0x7A: case 0x3C: // real, float, smalldatetime, datetime, smallmoney, money
                return Fixed(type, type switch { 0x30 or 0x32 => 1, 0x34 => 2, 0x7F or 0x3E or 0x3D or 0x3C => 8, _ => 4 });
            case 0x26: case 0x68: case 0x6D: case 0x6F: case 0x6E: case 0x24: // intn, bitn, fltn, datetimn, moneyn, guid
            {
                U8(); // max length
                int len = U8();
                if (len == 0) return null;
                if (type == 0x24) return new Guid(Bytes(16));
                byte fixedType = (type, len) switch
                {
                    (0x26, 1) => 0x30, (0x26, 2) => 0x34, (0x26, 4) => 0x38, (0x26, _) => 0x7F, (0x68, _) => 0x32,
                    (0x6D, 4) => 0x3B, (0x6D, _) => 0x3E, (0x6F, 4) => 0x3A, (0x6F, _) => 0x3D, (0x6E, 4) => 0x7A, _ => 0x3C,
                };
                return Fixed(fixedType, len);
            }
            case 0x6A: case 0x6C:                                           // decimal, numeric
            {
                U8(); U8(); // max length, precision
                int scale = U8(), len = U8();
                if (len == 0) return null;
                bool positive = U8() == 1;
                var magnitude = new BigInteger(Bytes(len - 1), isUnsigned: true);
                decimal value = (decimal)magnitude / (decimal)BigInteger.Pow(10, scale);
                return positive ? value : -value;
            }
            case 0x28:                                                      // date
                return U8() == 0 ? null : DateTime.MinValue.AddDays(U24());
            case 0x2A:                                                      // datetime2
            {
                int scale = U8(), len = U8();
                if (len == 0) return null;
                ulong time = 0;
                for (int i = 0; i < len - 3; i++) time |= (ulong)U8() << (8 * i);
                long ticks = (long)time * (long)Math.Pow(10, 7 - scale);
                return DateTime.MinValue.AddDays(U24()).AddTicks(ticks);
            }
            case 0xE7: case 0xEF: case 0xA7: case 0xAF: case 0xA5: case 0xAD: // (n)varchar, (n)char, varbinary, binary
            {
                int max = U16();
                if (type is not (0xA5 or 0xAD)) Pos += 5; // collation
                byte[] data;
                if (max == 0xFFFF) data = Plp();
                else { int len = U16(); data = len == 0xFFFF ? null : Bytes(len); }
                return Decode(type, data);
            }
            case 0x63: case 0x23: case 0x22:                                // ntext, text, image
            {
                U32();
                if (type != 0x22) Pos += 5;
                uint len = U32();
                return Decode(type, len == uint.MaxValue ? null : Bytes((int)len));
            }
            default: throw new NotSupportedException($"parameter type 0x{type:X2}");
        }
    }

    object Fixed(byte type, int len) => type switch
    {
        0x30 => (long)U8(),
        0x32 => U8() != 0,
        0x34 => (long)(short)U16(),
        0x38 => (long)(int)U32(),
        0x7F => (long)U64(),
        0x3B => (double)BitConverter.Int32BitsToSingle((int)U32()),
        0x3E => BitConverter.Int64BitsToDouble((long)U64()),
        0x3A => new DateTime(1900, 1, 1).AddDays(U16()).AddMinutes(U16()),
        0x3D => new DateTime(1900, 1, 1).AddDays((int)U32()).AddMilliseconds(Math.Round(U32() / 0.3)),
        0x7A => (int)U32() / 10000m,
        0x3C => ((long)(int)U32() << 32 | U32()) / 10000m,
        _ => throw new NotSupportedException($"fixed type 0x{type:X2} of length {len}"),
    };

    int U24() => U8() | U8() << 8 | U8() << 16;

    byte[] Plp()
    {
        ulong total = U64();
        if (total == ulong.MaxValue) return null;
        var ms = new MemoryStream();
        for (uint chunk; (chunk = U32()) != 0;) ms.Write(Bytes((int)chunk));
        return ms.ToArray();
    }

    static object Decode(byte type, byte[] data) => data == null ? null : type switch
    {
        0xE7 or 0xEF or 0x63 => Encoding.Unicode.GetString(data),
        0xA7 or 0xAF or 0x23 => Encoding.Latin1.GetString(data),
        _ => data,
    };
}
