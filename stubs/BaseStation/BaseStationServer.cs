// A stand-in for an Ethernet keypad base station, not the real thing: a small TCP server on this
// machine that speaks the base protocol as NorroDex (041 EthernetPortManager) does. Frames are
// STX (0x02), message type, payload length, payload, CRC-16 (high byte first, over type, length
// and payload). It answers RequestBaseInformation with its base properties, acknowledges base
// identification, keypad options (polling groups) and polling control (which opens polling), and
// sends the keypad responses that its caller hands it while polling is open.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace BaseStation
{
    public sealed class BaseStationServer : IDisposable
    {
        public const byte RequestBaseInformation = 0x02, BaseIdentificationProperties = 0x03,
            SessionKeypadOptions = 0x10, SessionPollingControl = 0x11, BaseAcknowledge = 0x80,
            BaseProperties = 0x81, KeypadResponseData = 0x90;

        private readonly TcpListener listener;
        private readonly object sync = new object();
        private readonly List<NetworkStream> clients = new List<NetworkStream>();
        private volatile bool stopped;

        public int SerialNumber { get; }
        public byte BaseId { get; private set; }
        public byte BaseAddress { get; private set; }
        /// <summary>Polling groups bit mask, as reported to and last set by the client.</summary>
        public byte PollingGroups { get; private set; }
        public bool PollingOpen { get; private set; }

        public BaseStationServer(string address, int port, int serialNumber, byte baseId = 1, byte pollingGroups = 0x01)
        {
            if (!IPAddress.IsLoopback(IPAddress.Parse(address))) throw new ArgumentException("Loopback addresses only: " + address);
            listener = new TcpListener(IPAddress.Parse(address), port);
            SerialNumber = serialNumber;
            BaseId = baseId;
            BaseAddress = 1;
            PollingGroups = pollingGroups;
        }

        public void Start()
        {
            listener.Start();
            new Thread(AcceptLoop) { IsBackground = true }.Start();
        }

        /// <summary>
        /// Sends a keypad's answer (1-9) to every connected client, as the base does while polling is open.
        /// </summary>
        public void SendKeypadResponse(int keypadId, int keypadSerial, int answer, int timestamp = 0)
        {
            if (!PollingOpen) return;
            Send(Frame(KeypadResponseData, new byte[] {
                BaseId, BaseAddress, (byte)(keypadId / 100), (byte)(keypadId % 100),
                (byte)(keypadSerial >> 16), (byte)(keypadSerial >> 8), (byte)keypadSerial,
                (byte)(timestamp >> 8), (byte)timestamp, 100, 1, 0, 0, 0, (byte)('0' + answer) }));
        }

        public static byte[] Frame(byte messageType, byte[] payload)
        {
            var frame = new byte[payload.Length + 5];
            frame[0] = 0x02;
            frame[1] = messageType;
            frame[2] = (byte)payload.Length;
            Array.Copy(payload, 0, frame, 3, payload.Length);
            int crc = Crc(frame, 1, payload.Length + 2);
            frame[payload.Length + 3] = (byte)(crc >> 8);
            frame[payload.Length + 4] = (byte)crc;
            return frame;
        }

        /// <summary>CRC-16 with the reflected polynomial 0xA001, starting at 0.</summary>
        public static int Crc(byte[] data, int offset, int count)
        {
            int crc = 0;
            for (int i = offset; i < offset + count; i++)
            {
                crc ^= data[i];
                for (int bit = 0; bit < 8; bit++)
                    crc = (crc & 1) != 0 ? (crc >> 1) ^ 0xA001 : crc >> 1;
            }
            return crc;
        }

        private void AcceptLoop()
        {
            while (!stopped)
            {
                TcpClient client;
                try { client = listener.AcceptTcpClient(); }
                catch (Exception) { return; }
                var stream = client.GetStream();
                lock (sync) clients.Add(stream);
                new Thread(() => ReadLoop(stream)) { IsBackground = true }.Start();
            }
        }

        private void ReadLoop(NetworkStream stream)
        {
            try
            {
                while (!stopped)
                {
                    if (ReadByte(stream) != 0x02) continue;
                    var head = new[] { (byte)ReadByte(stream), (byte)ReadByte(stream) };
                    var rest = new byte[head[1] + 2];
                    for (int i = 0; i < rest.Length; i++) rest[i] = (byte)ReadByte(stream);
                    var body = new byte[head[1] + 2];
                    body[0] = head[0]; body[1] = head[1];
                    Array.Copy(rest, 0, body, 2, head[1]);
                    if (Crc(body, 0, body.Length) != (rest[head[1]] << 8 | rest[head[1] + 1])) continue;
                    var payload = new byte[head[1]];
                    Array.Copy(rest, payload, head[1]);
                    Handle(stream, head[0], payload);
                }
            }
            catch (Exception) { }
            finally { lock (sync) clients.Remove(stream); }
        }

        private static int ReadByte(Stream stream)
        {
            int value = stream.ReadByte();
            if (value < 0) throw new EndOfStreamException();
            return value;
        }

        private void Handle(NetworkStream stream, byte messageType, byte[] payload)
        {
            switch (messageType)
            {
                case RequestBaseInformation:
                    Write(stream, Frame(BaseProperties, new byte[] {
                        BaseId, BaseAddress, 2, 5, (byte)(SerialNumber >> 16), (byte)(SerialNumber >> 8), (byte)SerialNumber,
                        0, 0, 4, 0, 1, 0, PollingGroups, 0 }));
                    break;
                case BaseIdentificationProperties:
                    BaseId = payload[0];
                    BaseAddress = payload[1];
                    Write(stream, Frame(BaseAcknowledge, new byte[0]));
                    break;
                case SessionKeypadOptions:
                    PollingGroups = payload[4];
                    Write(stream, Frame(BaseAcknowledge, new byte[0]));
                    break;
                case SessionPollingControl:
                    PollingOpen = true;
                    Write(stream, Frame(BaseAcknowledge, new byte[0]));
                    break;
            }
        }

        private void Send(byte[] frame)
        {
            NetworkStream[] targets;
            lock (sync) targets = clients.ToArray();
            foreach (var stream in targets) Write(stream, frame);
        }

        private void Write(NetworkStream stream, byte[] frame)
        {
            try { lock (stream) stream.Write(frame, 0, frame.Length); }
            catch (Exception) { }
        }

        public void Dispose()
        {
            stopped = true;
            listener.Stop();
            lock (sync) { foreach (var s in clients) s.Close(); clients.Clear(); }
        }
    }
}
