// Stands in for the SQL Server database server: builds a TDS response (tokens) and sends it in packets.
using System;
using System.IO;
using System.Net.Sockets;
using System.Text;

namespace SqlServer
{
    internal class TdsWriter
    {
        private MemoryStream m_oBuffer = new MemoryStream();
        public BinaryWriter W;
        public bool HasError;

        public const ushort DoneMore = 0x01, DoneError = 0x02, DoneCount = 0x10, DoneAttn = 0x20;

        public TdsWriter() { W = new BinaryWriter(m_oBuffer, Encoding.Unicode); }

        public void BVarChar(string s)
        {
            s = s ?? "";
            W.Write((byte)s.Length);
            W.Write(Encoding.Unicode.GetBytes(s));
        }

        // One ENVCHANGE token whose new and old values are strings.
        public void EnvChange(byte type, string newValue, string oldValue)
        {
            var ms = new MemoryStream();
            var w = new BinaryWriter(ms);
            w.Write(type);
            foreach (string s in new[] { newValue, oldValue })
            {
                w.Write((byte)s.Length);
                w.Write(Encoding.Unicode.GetBytes(s));
            }
            W.Write((byte)0xE3); W.Write((ushort)ms.Length); W.Write(ms.ToArray());
        }

        // One ENVCHANGE token whose new and old values are bytes (collation, transactions).
        public void EnvChange(byte type, byte[] newValue, byte[] oldValue)
        {
            W.Write((byte)0xE3);
            W.Write((ushort)(3 + newValue.Length + oldValue.Length));
            W.Write(type);
            W.Write((byte)newValue.Length); W.Write(newValue);
            W.Write((byte)oldValue.Length); W.Write(oldValue);
        }

        public void Message(bool error, int number, byte state, byte severity, string text, string server, string proc, int line)
        {
            var ms = new MemoryStream();
            var w = new BinaryWriter(ms);
            w.Write(number); w.Write(state); w.Write(severity);
            w.Write((ushort)text.Length); w.Write(Encoding.Unicode.GetBytes(text));
            w.Write((byte)server.Length); w.Write(Encoding.Unicode.GetBytes(server));
            w.Write((byte)(proc ?? "").Length); w.Write(Encoding.Unicode.GetBytes(proc ?? ""));
            w.Write(line);
            W.Write(error ? (byte)0xAA : (byte)0xAB); W.Write((ushort)ms.Length); W.Write(ms.ToArray());
            if (error) HasError = true;
        }

        public void LoginAck(string progName)
        {
            var ms = new MemoryStream();
            var w = new BinaryWriter(ms);
            w.Write((byte)1);
            // The TDS version here and the program version below are fixed, whereas SQL Server
            // answers with the TDS version agreed with the client and its own build.
            w.Write(new byte[] { 0x74, 0x00, 0x00, 0x04 });
            w.Write((byte)progName.Length); w.Write(Encoding.Unicode.GetBytes(progName));
            w.Write(new byte[] { 11, 0, 0x0B, 0xB8 });
            W.Write((byte)0xAD); W.Write((ushort)ms.Length); W.Write(ms.ToArray());
        }

        public void Done(byte token, ushort status, ushort curCmd, long count)
        {
            W.Write(token); W.Write(status); W.Write(curCmd); W.Write(count);
        }

        public void ColMetadata(ResultSet rs)
        {
            W.Write((byte)0x81);
            W.Write((ushort)rs.Names.Count);
            for (int i = 0; i < rs.Names.Count; i++)
            {
                // Every column gets user type 0 and the same flags, whereas SQL Server sets them
                // from the column, such as whether it is nullable.
                W.Write(0);
                W.Write((ushort)0x0009);
                rs.Types[i].WriteInfo(W);
                BVarChar(rs.Names[i]);
            }
        }

        public void Rows(ResultSet rs)
        {
            foreach (object[] row in rs.Rows)
            {
                W.Write((byte)0xD1);
                for (int i = 0; i < row.Length; i++) rs.Types[i].WriteValue(W, row[i]);
            }
        }

        public void ReturnStatus(int value) { W.Write((byte)0x79); W.Write(value); }

        public void ReturnValue(int ordinal, string name, TdsType type, object value)
        {
            W.Write((byte)0xAC);
            W.Write((ushort)ordinal);
            BVarChar(name);
            W.Write((byte)1);
            W.Write(0);
            W.Write((ushort)0x0001);
            type.WriteInfo(W);
            type.WriteValue(W, value);
        }

        // Drops what was written and not sent.
        public void Truncate() { m_oBuffer.SetLength(0); HasError = false; }

        public void Send(NetworkStream stream, byte packetType, int packetSize)
        {
            byte[] data = m_oBuffer.ToArray();
            int max = packetSize - 8, pos = 0;
            byte id = 1;
            do
            {
                int len = Math.Min(max, data.Length - pos);
                var header = new byte[8];
                header[0] = packetType;
                header[1] = (byte)(pos + len >= data.Length ? 1 : 0);
                // Header bytes 4 and 5 stay zero here, where SQL Server puts the session's SPID.
                header[2] = (byte)((len + 8) >> 8); header[3] = (byte)(len + 8);
                header[6] = id++;
                stream.Write(header, 0, 8);
                stream.Write(data, pos, len);
                pos += len;
            } while (pos < data.Length);
            stream.Flush();
            m_oBuffer.SetLength(0);
            HasError = false;
        }
    }
}
