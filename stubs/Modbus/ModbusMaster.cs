// Stand-in for the Modbus client library that the Modbus part was written against, which no registry
// here serves: a small Modbus master of our own, written from the part's callers, over TCP (MBAP
// framing) and over a serial port (RTU with CRC16, ASCII with LRC), with the eight function codes
// the part uses, exception replies, a timeout and retries.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Ports;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace Modbus.Utility
{
    public static class Checksum
    {
        /// <summary>CRC16 of RTU frames (polynomial 0xA001, start 0xFFFF), low byte first on the line.</summary>
        public static ushort Crc16(byte[] data, int count)
        {
            ushort crc = 0xFFFF;
            for (int i = 0; i < count; i++)
            {
                crc ^= data[i];
                for (int b = 0; b < 8; b++)
                    crc = (ushort)((crc & 1) != 0 ? (crc >> 1) ^ 0xA001 : crc >> 1);
            }
            return crc;
        }

        /// <summary>LRC of ASCII frames: the two's complement of the byte sum.</summary>
        public static byte Lrc(byte[] data)
        {
            byte sum = 0;
            foreach (byte b in data) sum += b;
            return (byte)(-sum);
        }
    }
}

namespace Modbus.IO
{
    /// <summary>Carries one request (slave address and PDU) to the slave and brings its reply PDU back.</summary>
    public abstract class Transport : IDisposable
    {
        public int Timeout = 1000;
        public abstract byte[] Exchange(byte slave, byte[] pdu);
        public abstract void Dispose();

        protected static byte[] ReadExactly(Func<byte[], int, int, int> read, int count)
        {
            byte[] buffer = new byte[count];
            for (int got = 0; got < count;)
            {
                int n = read(buffer, got, count - got);
                if (n <= 0) throw new IOException("The connection was closed");
                got += n;
            }
            return buffer;
        }
    }

    public class TcpTransport : Transport
    {
        private readonly TcpClient client;
        private ushort transaction;

        public TcpTransport(string host, int port, int timeout)
        {
            Timeout = timeout;
            client = new TcpClient();
            if (!client.ConnectAsync(host, port).Wait(timeout)) throw new TimeoutException("No connection to " + host + ":" + port);
        }

        public override byte[] Exchange(byte slave, byte[] pdu)
        {
            NetworkStream s = client.GetStream();
            s.ReadTimeout = Timeout;
            transaction++;
            byte[] frame = new byte[7 + pdu.Length];
            frame[0] = (byte)(transaction >> 8); frame[1] = (byte)transaction;
            frame[4] = (byte)((pdu.Length + 1) >> 8); frame[5] = (byte)(pdu.Length + 1);
            frame[6] = slave;
            pdu.CopyTo(frame, 7);
            s.Write(frame, 0, frame.Length);
            try
            {
                byte[] head = ReadExactly(s.Read, 7);
                int length = (head[4] << 8) | head[5];
                if (((head[0] << 8) | head[1]) != transaction || length < 2) throw new IOException("Unexpected reply");
                return ReadExactly(s.Read, length - 1);
            }
            catch (IOException e) when (e.InnerException is SocketException)
            {
                throw new TimeoutException("No reply in " + Timeout + " ms");
            }
        }

        public override void Dispose() { client.Close(); }
    }

    /// <summary>RTU or ASCII framing on a serial port.</summary>
    public class SerialTransport : Transport
    {
        private readonly SerialPort port;
        private readonly bool ascii;

        public SerialTransport(SerialPort port, bool ascii)
        {
            this.port = port;
            this.ascii = ascii;
            if (!port.IsOpen) port.Open();
        }

        public override byte[] Exchange(byte slave, byte[] pdu)
        {
            port.ReadTimeout = Timeout;
            port.DiscardInBuffer();
            byte[] adu = new byte[pdu.Length + 1];
            adu[0] = slave;
            pdu.CopyTo(adu, 1);
            return ascii ? ExchangeAscii(adu) : ExchangeRtu(adu);
        }

        private byte[] ExchangeRtu(byte[] adu)
        {
            ushort crc = Utility.Checksum.Crc16(adu, adu.Length);
            byte[] frame = new byte[adu.Length + 2];
            adu.CopyTo(frame, 0);
            frame[adu.Length] = (byte)crc; frame[adu.Length + 1] = (byte)(crc >> 8);
            port.Write(frame, 0, frame.Length);
            // Address and function code tell how long the rest is.
            byte[] head = ReadExactly(port.Read, 3);
            int rest = (head[1] & 0x80) != 0 ? 2 : head[1] <= 4 ? head[2] + 2 : 5;
            byte[] tail = ReadExactly(port.Read, rest);
            byte[] reply = new byte[3 + rest];
            head.CopyTo(reply, 0); tail.CopyTo(reply, 3);
            ushort got = (ushort)(reply[reply.Length - 2] | (reply[reply.Length - 1] << 8));
            if (Utility.Checksum.Crc16(reply, reply.Length - 2) != got) throw new IOException("CRC error");
            byte[] pdu = new byte[reply.Length - 3];
            Array.Copy(reply, 1, pdu, 0, pdu.Length);
            return pdu;
        }

        private byte[] ExchangeAscii(byte[] adu)
        {
            StringBuilder sb = new StringBuilder(":");
            foreach (byte b in adu) sb.Append(b.ToString("X2"));
            sb.Append(Utility.Checksum.Lrc(adu).ToString("X2")).Append("\r\n");
            port.Write(sb.ToString());
            string line = port.ReadTo("\n").Trim();
            if (!line.StartsWith(":") || line.Length % 2 == 0) throw new IOException("Bad ASCII frame");
            byte[] reply = new byte[(line.Length - 1) / 2];
            for (int i = 0; i < reply.Length; i++) reply[i] = Convert.ToByte(line.Substring(1 + 2 * i, 2), 16);
            byte[] body = new byte[reply.Length - 1];
            Array.Copy(reply, body, body.Length);
            if (Utility.Checksum.Lrc(body) != reply[reply.Length - 1]) throw new IOException("LRC error");
            byte[] pdu = new byte[body.Length - 1];
            Array.Copy(body, 1, pdu, 0, pdu.Length);
            return pdu;
        }

        public override void Dispose() { port.Close(); }
    }
}

namespace Modbus.Device
{
    /// <summary>The slave answered with an exception code.</summary>
    public class SlaveException : Exception
    {
        public readonly byte Code;
        public SlaveException(byte function, byte code) : base("Slave exception " + code + " on function " + function) { Code = code; }
    }

    /// <summary>A Modbus master over one transport: each request is tried Retries more times on a timeout or a broken frame.</summary>
    public class Master : IDisposable
    {
        public const byte ReadCoils = 1, ReadInputs = 2, ReadHoldingRegisters = 3, ReadInputRegisters = 4,
            WriteSingleCoil = 5, WriteSingleRegister = 6, WriteMultipleCoils = 15, WriteMultipleRegisters = 16;

        private readonly IO.Transport transport;
        public int Retries;

        public Master(IO.Transport transport, int retries)
        {
            this.transport = transport;
            Retries = retries;
        }

        private byte[] Request(byte slave, byte function, params byte[] data)
        {
            byte[] pdu = new byte[data.Length + 1];
            pdu[0] = function;
            data.CopyTo(pdu, 1);
            for (int attempt = 0; ; attempt++)
            {
                try
                {
                    byte[] reply = transport.Exchange(slave, pdu);
                    if (reply[0] == (function | 0x80)) throw new SlaveException(function, reply[1]);
                    if (reply[0] != function) throw new IOException("Reply to another function");
                    return reply;
                }
                catch (Exception e) when ((e is TimeoutException || e is IOException) && attempt < Retries) { }
            }
        }

        private static byte[] Word(int a, int b) { return new[] { (byte)(a >> 8), (byte)a, (byte)(b >> 8), (byte)b }; }

        /// <summary>Function 1 or 2: count bits from start.</summary>
        public bool[] ReadBits(byte function, byte slave, int start, int count)
        {
            byte[] r = Request(slave, function, Word(start, count));
            bool[] bits = new bool[count];
            for (int i = 0; i < count; i++) bits[i] = (r[2 + i / 8] & (1 << (i % 8))) != 0;
            return bits;
        }

        /// <summary>Function 3 or 4: count registers from start.</summary>
        public ushort[] ReadRegisters(byte function, byte slave, int start, int count)
        {
            byte[] r = Request(slave, function, Word(start, count));
            ushort[] regs = new ushort[count];
            for (int i = 0; i < count; i++) regs[i] = (ushort)((r[2 + 2 * i] << 8) | r[3 + 2 * i]);
            return regs;
        }

        public void WriteCoil(byte slave, int address, bool value) { Request(slave, WriteSingleCoil, Word(address, value ? 0xFF00 : 0)); }

        public void WriteRegister(byte slave, int address, ushort value) { Request(slave, WriteSingleRegister, Word(address, value)); }

        public void WriteCoils(byte slave, int start, bool[] values)
        {
            List<byte> data = new List<byte>(Word(start, values.Length));
            byte[] bits = new byte[(values.Length + 7) / 8];
            for (int i = 0; i < values.Length; i++) if (values[i]) bits[i / 8] |= (byte)(1 << (i % 8));
            data.Add((byte)bits.Length);
            data.AddRange(bits);
            Request(slave, WriteMultipleCoils, data.ToArray());
        }

        public void WriteRegisters(byte slave, int start, ushort[] values)
        {
            List<byte> data = new List<byte>(Word(start, values.Length));
            data.Add((byte)(values.Length * 2));
            foreach (ushort v in values) { data.Add((byte)(v >> 8)); data.Add((byte)v); }
            Request(slave, WriteMultipleRegisters, data.ToArray());
        }

        public void Dispose() { transport.Dispose(); }
    }
}
