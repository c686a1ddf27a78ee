// One client connection of the SQL Server stand-in: reads TDS messages and answers them.
using System.Data;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using Npgsql;

namespace SqlServerStandIn;

sealed class Session
{
    const byte SqlBatch = 0x01, Rpc = 0x03, Attention = 0x06, TransactionManager = 0x0E, Login7 = 0x10, PreLogin = 0x12;
    readonly TcpClient client;
    readonly NetworkStream stream;
    readonly NpgsqlDataSource source;
    NpgsqlConnection pg;
    bool parseOnly;

    public Session(TcpClient client, NpgsqlDataSource source)
    {
        this.client = client;
        this.source = source;
        stream = client.GetStream();
    }

    public void Run()
    {
        try
        {
            while (true)
            {
                var (type, body) = ReadMessage();
                if (body == null) break;
                switch (type)
                {
                    case PreLogin: Send(0x04, PreLoginAnswer()); break;
                    case Login7: Send(0x04, LoginAnswer()); break;
                    case SqlBatch: Send(0x04, Execute(() => Batch(body), false)); break;
                    case Rpc: Send(0x04, Execute(() => RpcCall(body), true)); break;
                    case Attention: Send(0x04, Done(0x0020, 0, 0xFD)); break;
                    case TransactionManager: Send(0x04, Execute(() => Transaction(body), false)); break;
                }
            }
        }
        catch (IOException) { }
        catch (SocketException) { }
        finally
        {
            pg?.Dispose();
            client.Dispose();
        }
    }

    (byte, byte[]) ReadMessage()
    {
        var message = new MemoryStream();
        byte type = 0;
        var header = new byte[8];
        while (true)
        {
            if (!ReadExactly(header)) return (0, null);
            type = header[0];
            int length = (header[2] << 8) | header[3];
            var payload = new byte[length - 8];
            if (!ReadExactly(payload)) return (0, null);
            message.Write(payload);
            if ((header[1] & 0x01) != 0) return (type, message.ToArray());
        }
    }

    bool ReadExactly(byte[] buffer)
    {
        int read = 0;
        while (read < buffer.Length)
        {
            int n = stream.Read(buffer, read, buffer.Length - read);
            if (n == 0) return false;
            read += n;
        }
        return true;
    }

    void Send(byte type, byte[] data)
    {
        const int size = 4096;
        int offset = 0;
        byte packetId = 1;
        do
        {
            int chunk = Math.Min(size - 8, data.Length - offset);
            bool last = offset + chunk >= data.Length;
            var packet = new byte[chunk + 8];
            packet[0] = type;
            packet[1] = (byte)(last ? 0x01 : 0x00);
            packet[2] = (byte)((chunk + 8) >> 8);
            packet[3] = (byte)(chunk + 8);
            packet[6] = packetId++;
            Array.Copy(data, offset, packet, 8, chunk);
            stream.Write(packet);
            offset += chunk;
        } while (offset < data.Length);
    }

    static byte[] PreLoginAnswer()
    {
        // VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS, then the terminator.
        byte[][] values = { new byte[] { 16, 0, 0x10, 0, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, Array.Empty<byte>(), new byte[] { 0 } };
        var table = new MemoryStream();
        var data = new MemoryStream();
        int offset = values.Length * 5 + 1;
        for (int i = 0; i < values.Length; i++)
        {
            table.WriteByte((byte)i);
            table.WriteByte((byte)((offset + data.Length) >> 8)); table.WriteByte((byte)(offset + data.Length));
            table.WriteByte((byte)(values[i].Length >> 8)); table.WriteByte((byte)values[i].Length);
            data.Write(values[i]);
        }
        table.WriteByte(0xFF);
        table.Write(data.ToArray());
        return table.ToArray();
    }

    byte[] LoginAnswer()
    {
        var w = new TdsWriter();
        w.EnvChange(1, "master", "");
        w.EnvChange(4, "4096", "4096");
        w.Byte(0xE3); w.UShort(8); w.Byte(7); w.Byte(5); w.Bytes(TdsWriter.Collation); w.Byte(0);
        var ack = new TdsWriter();
        ack.Byte(1);
        ack.Bytes(new byte[] { 0x74, 0x00, 0x00, 0x04 });
        ack.BVarChar("Microsoft SQL Server");
        ack.Bytes(new byte[] { 16, 0, 0, 0 });
        w.Byte(0xAD); w.UShort(ack.Length); w.Bytes(ack.ToArray());
        w.Bytes(Done(0, 0, 0xFD));
        return w.ToArray();
    }

    byte[] Execute(Func<byte[]> work, bool rpc)
    {
        try
        {
            return work();
        }
        catch (Exception ex) when (ex is PostgresException || ex is NpgsqlException || ex is NotSupportedException || ex is InvalidCastException || ex is FormatException)
        {
            if (pg != null && pg.State != ConnectionState.Open) { pg.Dispose(); pg = null; }
            // A batch that failed inside its own BEGIN TRANSACTION leaves no transaction behind.
            else if (pg != null) try { using var rollback = new NpgsqlCommand("ROLLBACK", pg); rollback.ExecuteNonQuery(); } catch (NpgsqlException) { }
            var w = new TdsWriter();
            w.Error(50000, 16, ex.Message);
            w.Bytes(Done(0x0002, 0, (byte)(rpc ? 0xFE : 0xFD)));
            return w.ToArray();
        }
    }

    NpgsqlConnection Connection()
    {
        if (pg == null) pg = source.OpenConnection();
        return pg;
    }

    static string TextAfterHeaders(byte[] body, out int offset)
    {
        offset = BitConverter.ToInt32(body, 0);
        return Encoding.Unicode.GetString(body, offset, body.Length - offset);
    }

    /// <summary>
    /// Runs a batch; SET PARSEONLY ON|OFF switches this session's parse-only mode, in which a batch
    /// is prepared (parsed and checked) by PostgreSQL but not run.
    /// </summary>
    byte[] Batch(byte[] body)
    {
        string sql = TextAfterHeaders(body, out _);
        bool? setting = Translator.ParseOnly(sql);
        if (setting.HasValue)
        {
            parseOnly = setting.Value;
            return Done(0, 0, 0xFD);
        }
        using var cmd = new NpgsqlCommand(Translator.Batch(sql), Connection());
        if (!parseOnly) return Results(cmd, 0xFD, sql);
        cmd.Prepare();
        cmd.Unprepare();
        return Done(0, 0, 0xFD);
    }

    /// <summary>
    /// Begin, commit and rollback requests of a client transaction are acknowledged; the
    /// statements still run each on its own. (Mono's ServiceHost.Open leaves an ambient
    /// System.Transactions transaction on its thread that is never completed, so a real one would
    /// hold that thread's writes back for good.)
    /// </summary>
    static byte[] Transaction(byte[] body)
    {
        int request = BitConverter.ToUInt16(body, BitConverter.ToInt32(body, 0));
        var w = new TdsWriter();
        var descriptor = BitConverter.GetBytes(1L);
        byte type = request switch { 5 => 8, 7 => 9, 8 => 10, _ => throw new NotSupportedException($"Transaction manager request {request} is not supported.") };
        w.Byte(0xE3); w.UShort(11); w.Byte(type);
        if (type == 8) { w.Byte(8); w.Bytes(descriptor); w.Byte(0); }
        else { w.Byte(0); w.Byte(8); w.Bytes(descriptor); }
        w.Bytes(Done(0, 0, 0xFD));
        return w.ToArray();
    }

    byte[] RpcCall(byte[] body)
    {
        var r = new TdsReader(body, BitConverter.ToInt32(body, 0));
        int nameLength = r.UShort();
        string proc = null;
        if (nameLength == 0xFFFF)
        {
            int procId = r.UShort();
            if (procId != 10) throw new NotSupportedException($"RPC procedure id {procId} is not supported.");
        }
        else proc = r.Text(nameLength);
        r.UShort();
        var parameters = new List<(string Name, object Value)>();
        while (!r.End)
        {
            string name = r.Text(r.Byte());
            r.Byte();
            parameters.Add((name, r.TypedValue()));
        }

        // sp_executesql (id 10) carries the statement and its declarations before the values.
        string source = proc ?? (string)parameters[0].Value;
        var values = proc == null ? parameters.Skip(2).ToList() : parameters;
        var named = values.Select((p, i) => $"\"{p.Name.TrimStart('@').ToLowerInvariant()}\" => ${i + 1}");
        string text = proc == null
            ? Translator.Statement(source, values.Select(p => p.Name).ToList())
            : $"SELECT * FROM {Translator.Name(proc)}({string.Join(", ", named)})";
        using (var cmd = new NpgsqlCommand(text, Connection()))
        {
            foreach (var p in values) cmd.Parameters.Add(new NpgsqlParameter { Value = p.Value ?? DBNull.Value });
            var result = Results(cmd, 0xFF, source);
            var w = new TdsWriter();
            w.Bytes(result);
            w.Byte(0x79); w.Int(0);
            w.Bytes(Done(0, 0, 0xFE));
            return w.ToArray();
        }
    }

    /// <summary>
    /// Every result set of the command, each closed by a DONE of the given token (0xFF: DONEINPROC).
    /// PostgreSQL folds unquoted names to lower case, so a column takes the spelling its name has
    /// in the statement, as SQL Server would give it.
    /// </summary>
    static byte[] Results(NpgsqlCommand cmd, byte doneToken, string sql)
    {
        var w = new TdsWriter();
        using var reader = cmd.ExecuteReader();
        do
        {
            bool hasColumns = reader.FieldCount > 0 && !(reader.FieldCount == 1 && reader.GetDataTypeName(0) == "void");
            long rows = 0;
            if (hasColumns)
            {
                var columns = Enumerable.Range(0, reader.FieldCount).Select(i => TdsType.Of(reader.GetFieldType(i), Spelling(reader.GetName(i), sql))).ToArray();
                w.ColumnMetadata(columns);
                while (reader.Read())
                {
                    w.Byte(0xD1);
                    for (int i = 0; i < columns.Length; i++) w.Value(columns[i], reader.IsDBNull(i) ? null : reader.GetValue(i));
                    rows++;
                }
            }
            else while (reader.Read()) { }
            long count = hasColumns ? rows : Math.Max(reader.RecordsAffected, 0);
            w.Bytes(Done(0x0010 | 0x0001, count, doneToken));
        } while (reader.NextResult());
        var all = w.ToArray();
        if (doneToken == 0xFD) ClearMoreOnLastDone(all);
        return all;
    }

    static string Spelling(string name, string sql)
    {
        if (name != name.ToLowerInvariant()) return name;
        var written = Regex.Match(sql, @"\b" + Regex.Escape(name) + @"\b", RegexOptions.IgnoreCase);
        return written.Success ? written.Value : name;
    }

    /// <summary>The last DONE of a batch tells the client that nothing follows.</summary>
    static void ClearMoreOnLastDone(byte[] data)
    {
        int at = data.Length - 13;
        if (at >= 0 && data[at] == 0xFD) data[at + 1] &= 0xFE;
    }

    static byte[] Done(ushort status, long rows, byte token)
    {
        var w = new TdsWriter();
        w.Byte(token); w.UShort(status); w.UShort(0xC1); w.Long(rows);
        return w.ToArray();
    }
}
