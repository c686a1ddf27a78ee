// TDS encoding of the SQL Server stand-in: tokens and values written to, and RPC values read from,
// the client.
using System.Text;

namespace SqlServerStandIn;

/// <summary>The SQL Server type a PostgreSQL column is sent as.</summary>
sealed record TdsType(byte Code, byte Length, string Name)
{
    public static TdsType Of(Type type, string name) => type switch
    {
        _ when type == typeof(int) => new TdsType(0x26, 4, name),
        _ when type == typeof(short) => new TdsType(0x26, 1, name),
        _ when type == typeof(long) => new TdsType(0x26, 8, name),
        _ when type == typeof(bool) => new TdsType(0x68, 1, name),
        _ when type == typeof(double) || type == typeof(float) || type == typeof(decimal) => new TdsType(0x6D, 8, name),
        _ when type == typeof(DateTime) || type == typeof(DateOnly) => new TdsType(0x6F, 8, name),
        _ when type == typeof(byte[]) => new TdsType(0xA5, 0, name),
        _ => new TdsType(0xE7, 0, name),
    };
}

sealed class TdsWriter
{
    static readonly DateTime Epoch = new(1900, 1, 1);
    public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
    readonly MemoryStream data = new();

    public int Length => (int)data.Length;
    public byte[] ToArray() => data.ToArray();
    public void Byte(byte b) => data.WriteByte(b);
    public void Bytes(byte[] b) => data.Write(b);
    public void UShort(int v) => data.Write(BitConverter.GetBytes((ushort)v));
    public void Int(int v) => data.Write(BitConverter.GetBytes(v));
    public void Long(long v) => data.Write(BitConverter.GetBytes(v));

    public void BVarChar(string s)
    {
        Byte((byte)s.Length);
        Bytes(Encoding.Unicode.GetBytes(s));
    }

    public void UsVarChar(string s)
    {
        UShort(s.Length);
        Bytes(Encoding.Unicode.GetBytes(s));
    }

    public void EnvChange(byte type, string newValue, string oldValue)
    {
        var body = new TdsWriter();
        body.Byte(type); body.BVarChar(newValue); body.BVarChar(oldValue);
        Byte(0xE3); UShort(body.Length); Bytes(body.ToArray());
    }

    public void Error(int number, byte severity, string message)
    {
        var body = new TdsWriter();
        body.Int(number); body.Byte(1); body.Byte(severity);
        body.UsVarChar(message.Length > 4000 ? message[..4000] : message);
        body.BVarChar("127.0.0.1"); body.BVarChar(""); body.Int(1);
        Byte(0xAA); UShort(body.Length); Bytes(body.ToArray());
    }

    public void ColumnMetadata(TdsType[] columns)
    {
        Byte(0x81); UShort(columns.Length);
        foreach (var c in columns)
        {
            Int(0); UShort(0x0001); Byte(c.Code);
            if (c.Length > 0) Byte(c.Length);
            else { UShort(0xFFFF); if (c.Code == 0xE7) Bytes(Collation); }
            BVarChar(c.Name);
        }
    }

    public void Value(TdsType column, object value)
    {
        if (column.Length > 0)
        {
            if (value == null) { Byte(0); return; }
            Byte(column.Length);
            switch (column.Code)
            {
                case 0x26 when column.Length == 1: Byte(Convert.ToByte(value)); break;
                case 0x26 when column.Length == 4: Int(Convert.ToInt32(value)); break;
                case 0x26: Long(Convert.ToInt64(value)); break;
                case 0x68: Byte((byte)(Convert.ToBoolean(value) ? 1 : 0)); break;
                case 0x6D: Bytes(BitConverter.GetBytes(Convert.ToDouble(value))); break;
                default:
                    var time = value is DateOnly d ? d.ToDateTime(TimeOnly.MinValue) : (DateTime)value;
                    Int((time.Date - Epoch).Days);
                    Int((int)Math.Round(time.TimeOfDay.Ticks / (TimeSpan.TicksPerSecond / 300.0)));
                    break;
            }
            return;
        }
        if (value == null) { Long(-1); return; }
        byte[] bytes = value as byte[] ?? Encoding.Unicode.GetBytes(Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture));
        Long(bytes.Length);
        if (bytes.Length > 0) { Int(bytes.Length); Bytes(bytes); }
        Int(0);
    }
}

/// <summary>Reads the parameters of an RPC request.</summary>
sealed class TdsReader
{
    readonly byte[] data;
    int at;

    public TdsReader(byte[] data, int offset) { this.data = data; at = offset; }

    public bool End => at >= data.Length;
    public byte Byte() => data[at++];
    public int UShort() { int v = BitConverter.ToUInt16(data, at); at += 2; return v; }
    byte[] Take(int n) { var b = data[at..(at + n)]; at += n; return b; }
    public string Text(int chars) => Encoding.Unicode.GetString(Take(chars * 2));

    public object TypedValue()
    {
        byte type = Byte();
        switch (type)
        {
            case 0x26: case 0x68: case 0x6D: case 0x6F: case 0x24:
            {
                Byte();
                int n = Byte();
                if (n == 0) return null;
                var b = Take(n);
                return type switch
                {
                    0x26 => n switch { 1 => (object)(int)b[0], 2 => (int)BitConverter.ToInt16(b), 4 => BitConverter.ToInt32(b), _ => BitConverter.ToInt64(b) },
                    0x68 => b[0] != 0,
                    0x6D => n == 4 ? BitConverter.ToSingle(b) : BitConverter.ToDouble(b),
                    0x24 => new Guid(b),
                    _ => n == 4
                        ? new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b)).AddMinutes(BitConverter.ToUInt16(b, 2))
                        : new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b)).AddTicks((long)(BitConverter.ToUInt32(b, 4) * (TimeSpan.TicksPerSecond / 300.0))),
                };
            }
            case 0x6A: case 0x6C:
            {
                Byte(); Byte(); int scale = Byte();
                int n = Byte();
                if (n == 0) return null;
                var b = Take(n);
                var magnitude = new System.Numerics.BigInteger(b[1..], isUnsigned: true);
                return (decimal)magnitude / (decimal)Math.Pow(10, scale) * (b[0] == 1 ? 1 : -1);
            }
            case 0x2A: case 0x28:
            {
                int scale = type == 0x2A ? Byte() : 0;
                int n = Byte();
                if (n == 0) return null;
                var b = Take(n);
                int dateAt = n - 3;
                int days = b[dateAt] | b[dateAt + 1] << 8 | b[dateAt + 2] << 16;
                long time = 0;
                for (int i = dateAt - 1; i >= 0; i--) time = time << 8 | b[i];
                return new DateTime(1, 1, 1).AddDays(days).AddTicks(time * (long)Math.Pow(10, 7 - scale));
            }
            case 0xE7: case 0xEF: case 0xA7: case 0xAF: case 0xA5: case 0xAD:
            {
                int max = UShort();
                bool text = type != 0xA5 && type != 0xAD;
                if (text) Take(5);
                byte[] b;
                if (max == 0xFFFF) b = Plp();
                else { int n = UShort(); b = n == 0xFFFF ? null : Take(n); }
                if (b == null) return null;
                if (!text) return b;
                return type == 0xE7 || type == 0xEF ? Encoding.Unicode.GetString(b) : Encoding.Latin1.GetString(b);
            }
            default:
                throw new NotSupportedException($"RPC parameter type 0x{type:X2} is not supported.");
        }
    }

    byte[] Plp()
    {
        ulong total = BitConverter.ToUInt64(data, at); at += 8;
        if (total == ulong.MaxValue) return null;
        var result = new MemoryStream();
        while (true)
        {
            int n = BitConverter.ToInt32(data, at); at += 4;
            if (n == 0) return result.ToArray();
            result.Write(Take(n));
        }
    }
}
