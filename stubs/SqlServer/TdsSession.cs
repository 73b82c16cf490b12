// Part of the SQL Server stand-in: one client connection speaking TDS 7.4 (MS-TDS).
using System.Net.Sockets;
using System.Text;

namespace SqlServerStandIn;

/// <summary>
/// Reads TDS messages from one client and answers each in turn: prelogin and login get fixed
/// replies, batches and sp_executesql calls go to the shared SqlEngine, and results come back as
/// token streams.
/// </summary>
public sealed class TdsSession
{
    private const byte DoneMore = 0x01, DoneError = 0x02, DoneCount = 0x10, DoneAttn = 0x20;
    private readonly TcpClient _client;
    private readonly NetworkStream _stream;
    private readonly SqlEngine _engine;
    private int _packetSize = 4096;

    public TdsSession(TcpClient client, SqlEngine engine)
    {
        _client = client;
        _stream = client.GetStream();
        _engine = engine;
    }

    public void Run()
    {
        try
        {
            while (ReadMessage(out byte type, out byte[] payload))
            {
                switch (type)
                {
                    case 0x12: SendPreLogin(); break;
                    case 0x10: Login(payload); break;
                    case 0x01: Batch(payload); break;
                    case 0x03: Rpc(payload); break;
                    // Attention gets only its acknowledgement, because each request has already
                    // run to the end before the next message is read, so nothing is cancelled as
                    // SQL Server would cancel it.
                    case 0x06: Send(Done(0xFD, DoneAttn, 0, 0)); break;
                    default: SendError($"Unsupported TDS message type 0x{type:X2}", false); break;
                }
            }
        }
        catch (IOException) { }
        catch (SocketException) { }
        finally { _client.Close(); }
    }

    // --- packets -------------------------------------------------------------------------

    private bool ReadMessage(out byte type, out byte[] payload)
    {
        var message = new MemoryStream();
        type = 0;
        payload = null;
        var header = new byte[8];
        while (true)
        {
            if (!ReadExactly(header)) return false;
            type = header[0];
            int length = (header[2] << 8) | header[3];
            var body = new byte[length - 8];
            if (!ReadExactly(body)) return false;
            message.Write(body);
            if ((header[1] & 0x01) != 0) break;
        }
        payload = message.ToArray();
        return true;
    }

    private bool ReadExactly(byte[] buffer)
    {
        int read = 0;
        while (read < buffer.Length)
        {
            int n = _stream.Read(buffer, read, buffer.Length - read);
            if (n == 0) return false;
            read += n;
        }
        return true;
    }

    /// <summary>
    /// Sends a tabular result, split into packets of the negotiated size.
    /// </summary>
    private void Send(byte[] data)
    {
        int chunk = _packetSize - 8, offset = 0;
        byte packetId = 1;
        do
        {
            int n = Math.Min(chunk, data.Length - offset);
            bool last = offset + n >= data.Length;
            var packet = new byte[n + 8];
            packet[0] = 0x04;
            packet[1] = (byte)(last ? 0x01 : 0x00);
            packet[2] = (byte)((n + 8) >> 8);
            packet[3] = (byte)((n + 8) & 0xFF);
            packet[6] = packetId++;
            Array.Copy(data, offset, packet, 8, n);
            _stream.Write(packet);
            offset += n;
        } while (offset < data.Length);
        _stream.Flush();
    }

    // --- login ---------------------------------------------------------------------------

    private void SendPreLogin()
    {
        // VERSION, ENCRYPTION (not supported: no TLS at all), INSTOPT, THREADID, MARS
        var options = new (byte Token, byte[] Data)[]
        {
            (0x00, new byte[] { 11, 0, 0, 0, 0, 0 }), (0x01, new byte[] { 0x02 }),
            (0x02, new byte[] { 0x00 }), (0x03, new byte[4]), (0x04, new byte[] { 0x00 }),
        };
        var w = new BinaryWriter(new MemoryStream());
        int offset = options.Length * 5 + 1;
        foreach (var (token, data) in options)
        {
            w.Write(token);
            w.Write((byte)(offset >> 8)); w.Write((byte)offset);
            w.Write((byte)(data.Length >> 8)); w.Write((byte)data.Length);
            offset += data.Length;
        }
        w.Write((byte)0xFF);
        foreach (var (_, data) in options) w.Write(data);
        Send(((MemoryStream)w.BaseStream).ToArray());
    }

    /// <summary>
    /// Any user and password are accepted, which SQL Server would check, and the database name is
    /// only echoed back while the same SQLite file serves every database.
    /// </summary>
    private void Login(byte[] login)
    {
        int requested = BitConverter.ToInt32(login, 8);
        string database = ReadLoginString(login, 68) is { Length: > 0 } db ? db : "master";
        var w = Writer();
        EnvChange(w, 1, Str(database), Str("master"));
        EnvChange(w, 7, TdsTypes.Collation, Array.Empty<byte>());
        if (requested >= 512 && requested <= 32767) _packetSize = requested;
        EnvChange(w, 4, Str(_packetSize.ToString()), Str(_packetSize.ToString()));
        byte[] prog = Encoding.Unicode.GetBytes("SQL Server stand-in");
        w.Write((byte)0xAD);
        w.Write((ushort)(1 + 4 + 1 + prog.Length + 4));
        w.Write((byte)0x01);
        w.Write(new byte[] { 0x74, 0x00, 0x00, 0x04 });
        w.Write((byte)(prog.Length / 2)); w.Write(prog);
        w.Write(new byte[] { 11, 0, 0, 0 });
        w.Write(Done(0xFD, 0, 0, 0));
        Send(Bytes(w));
    }

    private static string ReadLoginString(byte[] login, int at)
    {
        int offset = BitConverter.ToUInt16(login, at), length = BitConverter.ToUInt16(login, at + 2);
        return Encoding.Unicode.GetString(login, offset, length * 2);
    }

    private static byte[] Str(string s) => Encoding.Unicode.GetBytes(s);

    private static void EnvChange(BinaryWriter w, byte type, byte[] newValue, byte[] oldValue)
    {
        bool text = type != 7;
        w.Write((byte)0xE3);
        w.Write((ushort)(1 + 1 + newValue.Length + 1 + oldValue.Length));
        w.Write(type);
        w.Write((byte)(text ? newValue.Length / 2 : newValue.Length)); w.Write(newValue);
        w.Write((byte)(text ? oldValue.Length / 2 : oldValue.Length)); w.Write(oldValue);
    }

    // --- requests ------------------------------------------------------------------------

    private void Batch(byte[] payload)
    {
        int headers = BitConverter.ToInt32(payload, 0);
        string sql = Encoding.Unicode.GetString(payload, headers, payload.Length - headers);
        Execute(sql, new Dictionary<string, object>(), false);
    }

    private void Rpc(byte[] payload)
    {
        var r = new BinaryReader(new MemoryStream(payload));
        r.ReadBytes(r.ReadInt32() - 4);
        ushort nameLength = r.ReadUInt16();
        string proc = nameLength == 0xFFFF ? (r.ReadUInt16() == 10 ? "sp_executesql" : "?") : Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2));
        r.ReadUInt16();
        var values = new List<(string Name, object Value)>();
        while (r.BaseStream.Position < r.BaseStream.Length)
        {
            string name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2));
            r.ReadByte();
            values.Add((name, TdsTypes.ReadParameter(r)));
        }
        // Only sp_executesql runs; SQL Server would run any named procedure.
        if (!proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) || values.Count < 1)
        {
            SendError("Only sp_executesql is supported: " + proc, true);
            return;
        }
        // The second parameter, the declaration list, is skipped, so parameter types come only
        // from the values sent, and output parameters are never sent back.
        var prms = values.Skip(2).ToDictionary(v => v.Name, v => v.Value, StringComparer.OrdinalIgnoreCase);
        Execute((string)values[0].Value, prms, true);
    }

    private void Execute(string sql, Dictionary<string, object> prms, bool rpc)
    {
        var w = Writer();
        byte doneToken = rpc ? (byte)0xFF : (byte)0xFD;
        List<StatementResult> results;
        string error = null;
        try { results = _engine.Execute(sql, prms); }
        catch (SqlError e) { results = e.Completed; error = e.Message; }
        for (int i = 0; i < results.Count; i++)
        {
            var result = results[i];
            bool last = i == results.Count - 1 && error == null && !rpc;
            if (result.Columns != null)
            {
                TdsTypes.WriteColumns(w, result.Columns);
                foreach (var row in result.Rows) TdsTypes.WriteRow(w, result.Columns, row);
            }
            w.Write(Done(doneToken, (ushort)((last ? 0 : DoneMore) | DoneCount), result.Columns != null ? (ushort)0xC1 : (ushort)0xC3, result.RowCount));
        }
        if (error != null)
        {
            WriteError(w, error);
            w.Write(Done(doneToken, (ushort)(rpc ? DoneMore | DoneError : DoneError), 0, 0));
        }
        else if (results.Count == 0 && !rpc)
            w.Write(Done(0xFD, 0, 0, 0));
        if (rpc)
        {
            w.Write((byte)0x79); w.Write(error == null ? 0 : 1);
            w.Write(Done(0xFE, (ushort)(error == null ? 0 : DoneError), 0, 0));
        }
        Send(Bytes(w));
    }

    private void SendError(string message, bool rpc)
    {
        var w = Writer();
        WriteError(w, message);
        w.Write(Done(rpc ? (byte)0xFE : (byte)0xFD, DoneError, 0, 0));
        Send(Bytes(w));
    }

    private static void WriteError(BinaryWriter w, string message)
    {
        byte[] text = Str(message), server = Str("stand-in");
        w.Write((byte)0xAA);
        w.Write((ushort)(4 + 1 + 1 + 2 + text.Length + 1 + server.Length + 1 + 4));
        w.Write(50000); w.Write((byte)1); w.Write((byte)16);
        w.Write((ushort)(text.Length / 2)); w.Write(text);
        w.Write((byte)(server.Length / 2)); w.Write(server);
        w.Write((byte)0);
        w.Write(1);
    }

    private static byte[] Done(byte token, ushort status, ushort curCmd, long count)
    {
        var w = Writer();
        w.Write(token); w.Write(status); w.Write(curCmd); w.Write(count);
        return Bytes(w);
    }

    private static BinaryWriter Writer() => new(new MemoryStream(), Encoding.Unicode);
    private static byte[] Bytes(BinaryWriter w) => ((MemoryStream)w.BaseStream).ToArray();
}
