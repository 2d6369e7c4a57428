// Stand-in state of the cloud REST API (see Program.cs), not the real service: what the clients
// sent, kept in memory for the life of the process.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text.Json.Nodes;
using System.Threading;

namespace CloudApiServer
{
    public class Account
    {
        public string UserId;
        public string AccessKey;
        public string Password;
        public bool TwoFactorEnabled;
        public string SharedKey;
        public bool AuthenticatorSet;
        public List<string> RecoveryCodes = new List<string>();
        public JsonObject Subscription;
        public JsonArray AppSettings = new JsonArray();
        public JsonArray PlanAppSettings = new JsonArray();
        public int GlobalListId;
        public List<JsonObject> GlobalRows = new List<JsonObject>();
        public List<JsonObject> GlobalColumns = new List<JsonObject>();
        public List<JsonObject> Groups = new List<JsonObject>();
        public int SubscriptionId => Subscription == null ? 0 : J.Int(Subscription["SubscriptionId"]);
    }

    /// <summary>A sign-in between the password check and the token, named by the two-factor cookie.</summary>
    public class PendingLogin
    {
        public Account Account;
        public bool Verified;
    }

    public class Upload
    {
        public long Length;
        public string FileName;
        public MemoryStream Data = new MemoryStream();
    }

    public class Store
    {
        public readonly SemaphoreSlim Gate = new SemaphoreSlim(1, 1);
        private int _lastId = 0;
        public int NewId() => ++_lastId;

        public readonly Dictionary<string, Account> Accounts = new Dictionary<string, Account>(StringComparer.OrdinalIgnoreCase);
        public readonly Dictionary<string, Account> Tokens = new Dictionary<string, Account>();
        public readonly Dictionary<string, PendingLogin> PendingLogins = new Dictionary<string, PendingLogin>();
        public readonly Dictionary<string, Upload> Uploads = new Dictionary<string, Upload>();
        public readonly List<JsonObject> Templates = new List<JsonObject>();
        public readonly List<JsonObject> Pollings = new List<JsonObject>();
        public readonly List<JsonObject> Tags = new List<JsonObject>();
        public readonly Dictionary<int, JsonObject> SubscriptionSettings = new Dictionary<int, JsonObject>();

        public Account AccountOf(string userId) => Accounts.Values.FirstOrDefault(a => a.UserId == userId);

        /// <summary>The template settings every new template and subscription starts with.</summary>
        public static JsonObject DefaultTemplateSettings()
        {
            var o = J.Obj();
            o["TemplateSettingId"] = 0;
            o["DefaultChartType"] = "Bar";
            string[] colors = { "#1F77B4", "#FF7F0E", "#2CA02C", "#D62728", "#9467BD", "#8C564B", "#E377C2", "#7F7F7F", "#BCBD22", "#17BECF" };
            for (int i = 0; i < colors.Length; i++) o["ChartOption" + (i + 1) + "Color"] = colors[i];
            o["ChartValueDecimalPlaces"] = 0;
            o["ChartValuesType"] = "Percent";
            o["ChartLabelType"] = "Alpha";
            o["ShowChart"] = true;
            o["MessagePosition"] = "Top";
            o["MessageBackgroundColor"] = "#000000";
            o["MessageFontColor"] = "#FFFFFF";
            o["MessageFontSize"] = 24.0;
            o["MessageBackgroundOpacity"] = 0.5;
            o["MessageText"] = "Please Vote Now";
            o["LastModifiedDate"] = J.Now();
            return o;
        }
    }

    /// <summary>Time-based one-time codes (RFC 6238: HMAC-SHA1, 30 seconds, 6 digits).</summary>
    public static class Totp
    {
        private const string Alphabet = "ABCDEFGHIJKLMNOPQRSTUVWXYZ234567";

        public static string NewKey()
        {
            var bytes = RandomNumberGenerator.GetBytes(20);
            var text = new System.Text.StringBuilder();
            for (int bit = 0; bit + 5 <= bytes.Length * 8; bit += 5)
            {
                int value = 0;
                for (int k = 0; k < 5; k++) value = (value << 1) | ((bytes[(bit + k) / 8] >> (7 - (bit + k) % 8)) & 1);
                text.Append(Alphabet[value]);
            }
            return text.ToString();
        }

        public static bool Verify(string key, string code)
        {
            if (string.IsNullOrEmpty(key) || string.IsNullOrEmpty(code)) return false;
            long step = DateTimeOffset.UtcNow.ToUnixTimeSeconds() / 30;
            return new[] { step - 1, step, step + 1 }.Any(s => Code(key, s) == code.Trim());
        }

        private static string Code(string key, long step)
        {
            var secret = new List<byte>();
            int buffer = 0, bits = 0;
            foreach (char c in key)
            {
                buffer = (buffer << 5) | Alphabet.IndexOf(c);
                bits += 5;
                if (bits >= 8) { secret.Add((byte)(buffer >> (bits - 8))); bits -= 8; }
            }
            var counter = BitConverter.GetBytes(step);
            if (BitConverter.IsLittleEndian) Array.Reverse(counter);
            var hash = new HMACSHA1(secret.ToArray()).ComputeHash(counter);
            int offset = hash[hash.Length - 1] & 0xF;
            int binary = ((hash[offset] & 0x7F) << 24) | (hash[offset + 1] << 16) | (hash[offset + 2] << 8) | hash[offset + 3];
            return (binary % 1000000).ToString("D6");
        }
    }

    /// <summary>JSON helpers: every object is read with case-insensitive member names.</summary>
    public static class J
    {
        public static readonly JsonNodeOptions CI = new JsonNodeOptions { PropertyNameCaseInsensitive = true };

        public static JsonObject Obj() => new JsonObject(CI);

        public static JsonNode Parse(string text) => string.IsNullOrWhiteSpace(text) ? null : JsonNode.Parse(text, CI);

        public static string Now() => DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ss.fff");

        public static string Str(JsonNode n)
        {
            if (n is JsonValue v)
            {
                if (v.TryGetValue<string>(out var s)) return s;
                return v.ToJsonString();
            }
            return null;
        }

        public static int Int(JsonNode n)
        {
            if (n is JsonValue v)
            {
                if (v.TryGetValue<int>(out var i)) return i;
                if (v.TryGetValue<long>(out var l)) return (int)l;
                if (v.TryGetValue<double>(out var d)) return (int)d;
                if (v.TryGetValue<string>(out var s) && int.TryParse(s, out i)) return i;
            }
            return 0;
        }

        public static bool Bool(JsonNode n)
        {
            if (n is JsonValue v)
            {
                if (v.TryGetValue<bool>(out var b)) return b;
                if (v.TryGetValue<string>(out var s) && bool.TryParse(s, out b)) return b;
            }
            return false;
        }

        public static DateTime Date(JsonNode n) => DateTime.TryParse(Str(n), System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AdjustToUniversal, out var d) ? d : DateTime.MinValue;

        public static JsonArray Arr(JsonNode n) => n as JsonArray ?? new JsonArray();

        public static JsonArray Array(IEnumerable<JsonNode> items)
        {
            var a = new JsonArray();
            foreach (var item in items) a.Add(item);
            return a;
        }

        public static JsonNode Clone(JsonNode n) => n?.DeepClone();

        /// <summary>A new object with copies of the named members that the source holds.</summary>
        public static JsonObject Pick(JsonObject source, params string[] names)
        {
            var o = Obj();
            foreach (var name in names)
                if (source.TryGetPropertyValue(name, out var value)) o[name] = Clone(value);
            return o;
        }
    }
}
