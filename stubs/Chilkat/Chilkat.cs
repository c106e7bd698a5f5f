// Stand-in for Chilkat's Http and StringBuilder: real HTTP through the framework's web client. The setting
// CHILKAT_HOST_MAP (environment), e.g. "downloads.example=http://127.0.0.1:8081", sends a host's requests elsewhere.
using System;
using System.Linq;
using System.Net;
using System.Text;

namespace Chilkat {
    public class Http {
        public string LastErrorText { get; private set; } = "";
        /// <summary>The library's own unlock; this stand-in has nothing to unlock.</summary>
        public bool UnlockComponent(string unlockCode) => true;
        /// <summary>The body of a GET as text; null on failure, with the reason in LastErrorText.</summary>
        public string QuickGetStr(string url) => Try(() => { using (var c = new WebClient { Encoding = Encoding.UTF8 }) return c.DownloadString(Map(url)); });
        /// <summary>Saves a GET's body to a file; false on failure, with the reason in LastErrorText.</summary>
        public bool Download(string url, string localFilePath) =>
            Try(() => { using (var c = new WebClient()) c.DownloadFile(Map(url), localFilePath); return "ok"; }) != null;
        string Try(Func<string> get) {
            try { LastErrorText = ""; return get(); } catch (Exception e) { LastErrorText = e.Message; return null; }
        }
        static string Map(string url) {
            var uri = new Uri(url);
            var map = (Environment.GetEnvironmentVariable("CHILKAT_HOST_MAP") ?? "").Split(';').Select(p => p.Split(new[] { '=' }, 2))
                .FirstOrDefault(p => p.Length == 2 && p[0].Trim().Equals(uri.Host, StringComparison.OrdinalIgnoreCase));
            return map == null ? url : map[1].Trim().TrimEnd('/') + uri.PathAndQuery;
        }
    }
    public class StringBuilder {
        string text = "";
        public bool Append(string value) { text += value; return true; }
        /// <summary>Encodes the text in place: "url" is percent-encoding of the text's bytes in the charset.</summary>
        public bool Encode(string encoding, string charset) {
            if (!encoding.Equals("url", StringComparison.OrdinalIgnoreCase)) return false;
            text = string.Concat(Encoding.GetEncoding(charset).GetBytes(text).Select(b => char.IsLetterOrDigit((char)b) && b < 128 || "-_.~".IndexOf((char)b) >= 0 ? ((char)b).ToString() : "%" + b.ToString("X2")));
            return true;
        }
        public string GetAsString() => text;
    }
}
