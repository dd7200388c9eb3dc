using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace Lantevan
{
    /// <summary>
    /// The Kermit client the engine talks to the caliper with: packets with type-1 checksums and
    /// control prefixing; send-init, sending a file, receiving files with an R packet, generic
    /// commands and I packets for presence.
    /// </summary>
    internal class lantevanLib_Kermit
    {
        private const byte SOH = 1;
        private const byte CR = 13;
        private const byte QCTL = (byte)'#';

        private const int LongLength = 500;

        private readonly Stream line;
        private int maxLength = 94;
        private byte peerQctl = QCTL;

        protected internal int Timeout = 2000;
        protected internal int Retries = 5;

        public lantevanLib_Kermit(Stream line)
        {
            this.line = line;
        }

        private static byte ToChar(int x) { return (byte)(x + 32); }

        private static int UnChar(byte c) { return c - 32; }

        private static byte Check(IList<byte> bytes, int from, int to)
        {
            int s = 0;
            for (int i = from; i < to; i++)
                s += bytes[i];
            return ToChar((s + ((s & 192) >> 6)) & 63);
        }

        /// <summary>
        /// Our send-init parameters: MAXL, TIME, NPAD, PADC, EOL, QCTL, QBIN, CHKT, REPT, CAPAS
        /// (long packets and attributes), WINDO, MAXLX1, MAXLX2.
        /// </summary>
        private static byte[] InitData()
        {
            return new byte[] { ToChar(94), ToChar(5), ToChar(0), (byte)'@', ToChar(CR), QCTL, (byte)'N', (byte)'1', (byte)' ', ToChar(8 | 2), ToChar(0), ToChar(LongLength / 95), ToChar(LongLength % 95) };
        }

        private void TakeInit(byte[] data)
        {
            maxLength = data.Length > 0 && UnChar(data[0]) > 10 ? Math.Min(94, UnChar(data[0])) : 80;
            if (data.Length > 5)
                peerQctl = data[5];
            int capas = 9;
            while (capas < data.Length && (UnChar(data[capas]) & 1) == 1)
                capas++;
            if (capas < data.Length && (UnChar(data[9]) & 2) == 2)
            {
                int peerLong = capas + 3 < data.Length ? UnChar(data[capas + 2]) * 95 + UnChar(data[capas + 3]) : LongLength;
                maxLength = Math.Min(LongLength, peerLong);
            }
        }

        protected internal static byte[] Encode(byte[] data, int start, int maxEncoded, out int used)
        {
            var output = new List<byte>();
            int i = start;
            for (; i < data.Length; i++)
            {
                byte b = data[i];
                int low = b & 0x7F;
                byte[] piece = low < 32 || low == 127 ? new[] { QCTL, (byte)(b ^ 64) } : low == QCTL ? new[] { QCTL, b } : new[] { b };
                if (output.Count + piece.Length > maxEncoded)
                    break;
                output.AddRange(piece);
            }
            used = i - start;
            return output.ToArray();
        }

        private byte[] Decode(byte[] data)
        {
            var output = new List<byte>();
            for (int i = 0; i < data.Length; i++)
            {
                byte b = data[i];
                if (b == peerQctl && i + 1 < data.Length)
                {
                    b = data[++i];
                    int low = b & 0x7F;
                    if (low >= 63 && low <= 95)
                        b = (byte)(b ^ 64);
                }
                output.Add(b);
            }
            return output.ToArray();
        }

        protected internal void SendPacket(char type, int seq, byte[] data)
        {
            var p = new List<byte> { SOH, ToChar(data.Length + 3), ToChar(seq % 64), (byte)type };
            if (data.Length + 3 > 94)
            {
                // An extended-length packet: LEN blank, then LENX1, LENX2 and their own check.
                p[1] = ToChar(0);
                p.Add(ToChar((data.Length + 1) / 95));
                p.Add(ToChar((data.Length + 1) % 95));
                p.Add(Check(p, 1, p.Count));
            }
            p.AddRange(data);
            p.Add(Check(p, 1, p.Count));
            p.Add(CR);
            line.Write(p.ToArray(), 0, p.Count);
            line.Flush();
        }

        private int ReadByte()
        {
            int b = line.ReadByte();
            if (b < 0)
                throw new TimeoutException();
            return b;
        }

        /// <summary>Reads the next packet; false on a time-out or a damaged packet.</summary>
        protected internal bool ReadPacket(out char type, out int seq, out byte[] data)
        {
            type = 'Q';
            seq = -1;
            data = new byte[0];
            try
            {
                while (ReadByte() != SOH) { }
                var p = new List<byte> { (byte)ReadByte(), (byte)ReadByte(), (byte)ReadByte() };
                int length = UnChar(p[0]) - 2;
                int start = 3;
                if (length == -2)
                {
                    for (int i = 0; i < 3; i++)
                        p.Add((byte)ReadByte());
                    if (Check(p, 0, 5) != p[5])
                        return false;
                    length = UnChar(p[3]) * 95 + UnChar(p[4]);
                    start = 6;
                }
                if (length < 1)
                    return false;
                for (int i = 0; i < length; i++)
                    p.Add((byte)ReadByte());
                if (Check(p, 0, p.Count - 1) != p[p.Count - 1])
                    return false;
                seq = UnChar(p[1]);
                type = (char)p[2];
                data = p.GetRange(start, p.Count - start - 1).ToArray();
                return true;
            }
            catch (TimeoutException)
            {
                return false;
            }
        }

        /// <summary>
        /// Sends a packet and returns the answer of the same number, resending it on a time-out, a
        /// damaged answer or a NAK. An E packet throws.
        /// </summary>
        private byte[] Exchange(char type, int seq, byte[] data, int retries)
        {
            for (int tries = 0; tries <= retries; tries++)
            {
                SendPacket(type, seq, data);
                if (!ReadPacket(out char rtype, out int rseq, out byte[] rdata))
                    continue;
                if (rtype == 'E')
                    throw new IOException(Encoding.ASCII.GetString(Decode(rdata)));
                if (rtype == 'Y' && rseq == seq % 64)
                    return rdata;
                // A NAK for the next packet acknowledges this one.
                if (rtype == 'N' && rseq == (seq + 1) % 64)
                    return new byte[0];
            }
            throw new IOException("No answer from the caliper");
        }

        /// <summary>Waits for the server's next packet, numbered seq, answering a time-out or a damaged packet with a NAK.</summary>
        private byte[] Expect(int seq, out char type)
        {
            for (int tries = 0; tries <= Retries; tries++)
            {
                if (ReadPacket(out type, out int rseq, out byte[] data))
                {
                    if (type == 'E')
                        throw new IOException(Encoding.ASCII.GetString(Decode(data)));
                    if (rseq == seq % 64)
                        return data;
                    // The server did not get our last answer: it is sent again.
                    if (rseq == (seq + 63) % 64)
                    {
                        SendPacket('Y', rseq, new byte[0]);
                        continue;
                    }
                }
                SendPacket('N', seq, new byte[0]);
            }
            throw new IOException("No answer from the caliper");
        }

        /// <summary>Asks whether the caliper is there: an I packet answered by Y.</summary>
        protected internal bool Ping(int timeout, int retries)
        {
            int old = Timeout;
            try
            {
                SetTimeout(timeout);
                TakeInit(Exchange('I', 0, InitData(), retries));
                return true;
            }
            catch (Exception)
            {
                return false;
            }
            finally
            {
                SetTimeout(old);
            }
        }

        private void SetTimeout(int timeout)
        {
            Timeout = timeout;
            if (line.CanTimeout)
                line.ReadTimeout = timeout;
        }

        /// <summary>
        /// Sends one file. progress gets the percent sent; when cancelled returns true before a
        /// data packet, the caliper is told to discard the file and false is returned.
        /// </summary>
        protected internal bool SendFile(string name, byte[] content, Action<int> progress, Func<bool> cancelled)
        {
            SetTimeout(Timeout);
            TakeInit(Exchange('S', 0, InitData(), Retries));
            int seq = 1;
            Exchange('F', seq++, Encode(Encoding.Default.GetBytes(name), 0, maxLength - 3, out _), Retries);
            int sent = 0;
            while (sent < content.Length)
            {
                if (cancelled())
                {
                    Exchange('Z', seq++, new[] { (byte)'D' }, Retries);
                    Exchange('B', seq, new byte[0], Retries);
                    return false;
                }
                byte[] data = Encode(content, sent, maxLength - 3, out int used);
                Exchange('D', seq++, data, Retries);
                sent += used;
                progress((int)(sent * 100L / content.Length));
            }
            Exchange('Z', seq++, new byte[0], Retries);
            Exchange('B', seq, new byte[0], Retries);
            return true;
        }

        /// <summary>
        /// Sends a server command (R or G) and returns the server's first answer, sending the
        /// command again on a time-out or a damaged answer.
        /// </summary>
        private byte[] Request(char type, string argument, out char answer)
        {
            SetTimeout(Timeout);
            byte[] data = Encode(Encoding.Default.GetBytes(argument), 0, maxLength - 3, out _);
            for (int tries = 0; tries <= Retries; tries++)
            {
                SendPacket(type, 0, data);
                if (ReadPacket(out answer, out int seq, out byte[] reply) && seq == 0)
                    return answer == 'E' ? Decode(reply) : reply;
            }
            throw new IOException("No answer from the caliper");
        }

        /// <summary>
        /// Asks the server for the files that spec names (an R packet) and writes them into folder.
        /// Returns their names; none when the server has no such file (its E packet). progress gets
        /// the percent of the current file, from the size the server tells.
        /// </summary>
        protected internal List<string> ReceiveFiles(string spec, string folder, Action<int> progress, Func<bool> cancelled)
        {
            var names = new List<string>();
            byte[] init = Request('R', spec, out char answer);
            if (answer == 'S')
                ReceiveBatch(init, folder, names, progress, cancelled);
            return names;
        }

        /// <summary>A generic server command: its letter, then each argument with its length.</summary>
        protected internal void Generic(char command, params string[] arguments)
        {
            var text = new StringBuilder(command.ToString());
            foreach (string argument in arguments)
                text.Append((char)ToChar(argument.Length)).Append(argument);
            byte[] reply = Request('G', text.ToString(), out char answer);
            if (answer == 'E')
                throw new IOException(Encoding.Default.GetString(reply));
            // A longer answer comes as a text transfer; it is read and dropped.
            if (answer == 'S')
                ReceiveBatch(reply, null, new List<string>(), _ => { }, () => false);
        }

        /// <summary>Receives what the server sends after its send-init packet: files (F) or text (X).</summary>
        private void ReceiveBatch(byte[] init, string folder, List<string> names, Action<int> progress, Func<bool> cancelled)
        {
            TakeInit(init);
            SendPacket('Y', 0, InitData());
            FileStream file = null;
            string name = "";
            long size = 0;
            long received = 0;
            try
            {
                for (int seq = 1; ; seq++)
                {
                    byte[] data = Expect(seq, out char type);
                    byte[] answer = new byte[0];
                    if (type == 'F' || type == 'X')
                    {
                        name = Encoding.Default.GetString(Decode(data));
                        if (type == 'F' && folder != null)
                            file = new FileStream(Path.Combine(folder, name), FileMode.Create);
                        size = 0;
                        received = 0;
                    }
                    else if (type == 'A')
                    {
                        // Attribute '1' is the file's length in bytes.
                        for (int i = 0; i + 1 < data.Length; i += 2 + UnChar(data[i + 1]))
                            if (data[i] == '1')
                                long.TryParse(Encoding.ASCII.GetString(data, i + 2, Math.Min(UnChar(data[i + 1]), data.Length - i - 2)), out size);
                    }
                    else if (type == 'D')
                    {
                        byte[] bytes = Decode(data);
                        file?.Write(bytes, 0, bytes.Length);
                        received += bytes.Length;
                        if (size > 0)
                            progress((int)Math.Min(100, received * 100 / size));
                        // Y with Z in its data asks the server to stop the batch.
                        if (cancelled())
                            answer = new[] { (byte)'Z' };
                    }
                    else if (type == 'Z')
                    {
                        if (file != null)
                        {
                            file.Close();
                            file = null;
                            if (data.Length > 0 && data[0] == 'D')
                                File.Delete(Path.Combine(folder, name));
                            else
                                names.Add(name);
                        }
                    }
                    SendPacket('Y', seq, answer);
                    if (type == 'B')
                        return;
                }
            }
            finally
            {
                file?.Close();
            }
        }
    }
}
