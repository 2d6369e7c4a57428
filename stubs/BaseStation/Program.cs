// Start command of the base-station stand-in (not the real thing): serves one Ethernet base on the
// given address and port, and sends the keypad responses typed on standard input while polling is
// open, one a line as "<keypad id> <answer>" (for example "5 2").
// Usage: BaseStation.exe [address=127.0.0.1] [port=2101] [serial number, hex=A1B2C3]
using System;
using System.Globalization;

namespace BaseStation
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            string address = args.Length > 0 ? args[0] : "127.0.0.1";
            int port = args.Length > 1 ? int.Parse(args[1], CultureInfo.InvariantCulture) : 2101;
            int serial = args.Length > 2 ? int.Parse(args[2], NumberStyles.HexNumber, CultureInfo.InvariantCulture) : 0xA1B2C3;
            using (var server = new BaseStationServer(address, port, serial))
            {
                server.Start();
                Console.WriteLine("Base {0:X6} on {1}:{2}; type \"<keypad id> <answer>\" lines, end with Ctrl+D.", serial, address, port);
                string line;
                while ((line = Console.ReadLine()) != null)
                {
                    var parts = line.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                    int keypad, answer;
                    if (parts.Length == 2 && int.TryParse(parts[0], out keypad) && int.TryParse(parts[1], out answer))
                        server.SendKeypadResponse(keypad, 0x10000 + keypad, answer);
                }
            }
            return 0;
        }
    }
}
