// Part of the SQL Server stand-in: TDS data types, read from RPC parameters and written in results.
using System.Numerics;
using System.Text;

namespace SqlServerStandIn;

public static class TdsTypes
{
    private static readonly DateTime BaseDate = new(1900, 1, 1);
    /// <summary>Latin1_General_CI_AS, for the login and for every nvarchar column.</summary>
    public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };

    /// <summary>
    /// Reads one parameter's TYPE_INFO and value; NULL reads as null.
    /// </summary>
    public static object ReadParameter(BinaryReader r)
    {
        byte type = r.ReadByte();
        // Only the parameter types listed here are read, and any other type, such as varbinary or
        // uniqueidentifier, throws; SQL Server itself accepts those types.
        switch (type)
        {
            case 0x26: case 0x68: case 0x6D: case 0x6F: // INTN, BITN, FLTN, DATETIMN
            {
                r.ReadByte();
                int length = r.ReadByte();
                if (length == 0) return null;
                byte[] data = r.ReadBytes(length);
                return type switch
                {
                    0x26 => length switch { 1 => (long)data[0], 2 => (long)BitConverter.ToInt16(data), 4 => (long)BitConverter.ToInt32(data), _ => BitConverter.ToInt64(data) },
                    0x68 => data[0] != 0,
                    0x6D => length == 4 ? (double)BitConverter.ToSingle(data) : BitConverter.ToDouble(data),
                    _ => length == 4
                        ? BaseDate.AddDays(BitConverter.ToUInt16(data, 0)).AddMinutes(BitConverter.ToUInt16(data, 2))
                        : BaseDate.AddDays(BitConverter.ToInt32(data, 0)).AddTicks(BitConverter.ToUInt32(data, 4) * 10_000_000L / 300),
                };
            }
            case 0x6A: case 0x6C: // DECIMALN, NUMERICN
            {
                r.ReadByte(); r.ReadByte();
                byte scale = r.ReadByte();
                int length = r.ReadByte();
                if (length == 0) return null;
                bool positive = r.ReadByte() == 1;
                var magnitude = new BigInteger(r.ReadBytes(length - 1), isUnsigned: true);
                decimal value = (decimal)magnitude / (decimal)BigInteger.Pow(10, scale);
                return positive ? value : -value;
            }
            case 0xE7: case 0xEF: case 0xA7: case 0xAF: // NVARCHAR, NCHAR, VARCHAR, CHAR
            {
                ushort max = r.ReadUInt16();
                // The five collation bytes are skipped, and Decode then reads varchar and text as
                // Latin1 whatever they say, whereas SQL Server decodes non-Unicode data by the
                // collation's code page.
                r.ReadBytes(5);
                byte[] data = max == 0xFFFF ? ReadPlp(r) : ReadUShortLength(r);
                return data == null ? null : Decode(type, data);
            }
            case 0x63: case 0x23: // NTEXT, TEXT
            {
                r.ReadInt32();
                r.ReadBytes(5);
                int length = r.ReadInt32();
                return length < 0 ? null : Decode(type, r.ReadBytes(length));
            }
            default:
                throw new NotSupportedException($"TDS parameter type 0x{type:X2}");
        }
    }

    private static string Decode(byte type, byte[] data) =>
        type is 0xE7 or 0xEF or 0x63 ? Encoding.Unicode.GetString(data) : Encoding.Latin1.GetString(data);

    private static byte[] ReadUShortLength(BinaryReader r)
    {
        ushort length = r.ReadUInt16();
        return length == 0xFFFF ? null : r.ReadBytes(length);
    }

    private static byte[] ReadPlp(BinaryReader r)
    {
        if (r.ReadUInt64() == ulong.MaxValue) return null;
        var data = new MemoryStream();
        for (uint chunk = r.ReadUInt32(); chunk != 0; chunk = r.ReadUInt32())
            data.Write(r.ReadBytes((int)chunk));
        return data.ToArray();
    }

    public static void WriteColumns(BinaryWriter w, List<Column> columns)
    {
        w.Write((byte)0x81);
        w.Write((ushort)columns.Count);
        foreach (var c in columns)
        {
            w.Write(0u);
            w.Write((ushort)0x0009); // nullable, updatable
            // A column of any type other than these six is described as nvarchar(max), and every
            // decimal is sent with precision 38, whereas SQL Server describes each column by its
            // own type.
            switch (c.Type)
            {
                case ColType.Int: w.Write((byte)0x26); w.Write((byte)4); break;
                case ColType.BigInt: w.Write((byte)0x26); w.Write((byte)8); break;
                case ColType.Bit: w.Write((byte)0x68); w.Write((byte)1); break;
                case ColType.DateTime: w.Write((byte)0x6F); w.Write((byte)8); break;
                case ColType.Float: w.Write((byte)0x6D); w.Write((byte)8); break;
                case ColType.Decimal: w.Write((byte)0x6A); w.Write((byte)17); w.Write((byte)38); w.Write(c.Scale); break;
                default: w.Write((byte)0xE7); w.Write((ushort)0xFFFF); w.Write(Collation); break;
            }
            byte[] name = Encoding.Unicode.GetBytes(c.Name);
            w.Write((byte)(name.Length / 2)); w.Write(name);
        }
    }

    public static void WriteRow(BinaryWriter w, List<Column> columns, object[] row)
    {
        w.Write((byte)0xD1);
        for (int i = 0; i < columns.Count; i++)
        {
            object v = row[i];
            var c = columns[i];
            if (c.Type == ColType.NVarChar)
            {
                if (v == null) { w.Write(ulong.MaxValue); continue; }
                byte[] text = Encoding.Unicode.GetBytes((string)v);
                w.Write((ulong)text.Length);
                if (text.Length > 0) { w.Write(text.Length); w.Write(text); }
                w.Write(0);
                continue;
            }
            if (v == null) { w.Write((byte)0); continue; }
            switch (c.Type)
            {
                case ColType.Int: w.Write((byte)4); w.Write((int)(long)v); break;
                case ColType.BigInt: w.Write((byte)8); w.Write((long)v); break;
                case ColType.Bit: w.Write((byte)1); w.Write((byte)((bool)v ? 1 : 0)); break;
                case ColType.Float: w.Write((byte)8); w.Write((double)v); break;
                case ColType.DateTime:
                {
                    var d = (DateTime)v;
                    w.Write((byte)8);
                    w.Write((int)(d.Date - BaseDate).TotalDays);
                    w.Write((uint)Math.Round(d.TimeOfDay.Ticks * 300.0 / 10_000_000));
                    break;
                }
                case ColType.Decimal:
                {
                    var d = (decimal)v;
                    var scaled = new BigInteger(Math.Round(Math.Abs(d) * (decimal)BigInteger.Pow(10, c.Scale)));
                    var bytes = new byte[16];
                    scaled.TryWriteBytes(bytes, out _, isUnsigned: true);
                    w.Write((byte)17); w.Write((byte)(d < 0 ? 0 : 1)); w.Write(bytes);
                    break;
                }
            }
        }
    }
}
