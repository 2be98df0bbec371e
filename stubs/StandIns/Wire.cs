// Stand-in support, not the product's code: the framing and NM record codec shared by the stand-in
// servers, written from the runtime's callers (OMStream wrap/unwrap, OMNM OMwriteMsg/parseField).
// Frame: u32 big-endian length + payload. NM: 'B' 'B', u32BE field count, then per field u16BE id,
// u32BE data length, data (one byte per char). Id 65535 is a deleted field.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace StandIns
{
    /// <summary>One NM record: its fields (id, data) in wire order; an id may repeat.</summary>
    class Nm
    {
        public List<KeyValuePair<int, byte[]>> F = new List<KeyValuePair<int, byte[]>>();

        public Nm Add(int iId, string sValue)
        {
            F.Add(new KeyValuePair<int, byte[]>(iId, Bytes(sValue ?? "")));
            return this;
        }

        /// <summary>The first value of a field, or null when the field is absent.</summary>
        public string Get(int iId)
        {
            foreach (var f in F)
                if (f.Key == iId) return Text(f.Value, 0, f.Value.Length);
            return null;
        }

        public byte[] Encode()
        {
            var o = new MemoryStream();
            o.WriteByte((byte)'B'); o.WriteByte((byte)'B');
            Put(o, F.Count, 4);
            foreach (var f in F)
            {
                Put(o, f.Key, 2);
                Put(o, f.Value.Length, 4);
                o.Write(f.Value, 0, f.Value.Length);
            }
            return o.ToArray();
        }

        /// <summary>The NM records that lie back to back in ay[iOff..iEnd).</summary>
        public static List<Nm> Decode(byte[] ay, int iOff, int iEnd)
        {
            var l = new List<Nm>();
            while (iOff < iEnd)
            {
                if (ay[iOff] != 'B' || ay[iOff + 1] != 'B') throw new InvalidDataException("not an NM");
                var nm = new Nm();
                long lCount = Int(ay, iOff + 2, 4);
                iOff += 6;
                for (long i = 0; i < lCount; i++)
                {
                    int iId = (int)Int(ay, iOff, 2), iLen = (int)Int(ay, iOff + 2, 4);
                    var ayData = new byte[iLen];
                    Array.Copy(ay, iOff + 6, ayData, 0, iLen);
                    iOff += 6 + iLen;
                    if (iId != 65535) nm.F.Add(new KeyValuePair<int, byte[]>(iId, ayData));
                }
                l.Add(nm);
            }
            return l;
        }

        /// <summary>Readable form: id=value, tab separated, control characters as \xNN.</summary>
        public override string ToString()
        {
            var b = new StringBuilder();
            foreach (var f in F)
            {
                if (b.Length > 0) b.Append('\t');
                b.Append(f.Key).Append('=');
                foreach (byte c in f.Value)
                    b.Append(c < 32 || c == 127 ? "\\x" + c.ToString("x2") : ((char)c).ToString());
            }
            return b.ToString();
        }

        public static byte[] Bytes(string s)
        {
            var ay = new byte[s.Length];
            for (int i = 0; i < s.Length; i++) ay[i] = (byte)s[i];
            return ay;
        }

        public static string Text(byte[] ay, int iOff, int iLen)
        {
            var b = new StringBuilder(iLen);
            for (int i = 0; i < iLen; i++) b.Append((char)ay[iOff + i]);
            return b.ToString();
        }

        public static long Int(byte[] ay, int iOff, int iBytes)
        {
            long l = 0;
            for (int i = 0; i < iBytes; i++) l = (l << 8) | ay[iOff + i];
            return l;
        }

        static void Put(Stream o, long l, int iBytes)
        {
            for (int i = iBytes - 1; i >= 0; i--) o.WriteByte((byte)(l >> (8 * i)));
        }
    }

    /// <summary>Length-prefixed frames on a stream.</summary>
    static class Wire
    {
        /// <summary>One frame's payload, or null at end of stream.</summary>
        public static byte[] Read(Stream s)
        {
            byte[] ayLen = Fill(s, 4);
            return ayLen == null ? null : Fill(s, (int)Nm.Int(ayLen, 0, 4));
        }

        public static void Write(Stream s, byte[] ay)
        {
            var o = new byte[4 + ay.Length];
            for (int i = 0; i < 4; i++) o[i] = (byte)(ay.Length >> (8 * (3 - i)));
            ay.CopyTo(o, 4);
            s.Write(o, 0, o.Length);
        }

        static byte[] Fill(Stream s, int iLen)
        {
            var ay = new byte[iLen];
            for (int i = 0, n; i < iLen; i += n)
                if ((n = s.Read(ay, i, iLen - i)) <= 0) return null;
            return ay;
        }
    }
}
