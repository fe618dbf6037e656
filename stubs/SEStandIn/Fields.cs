// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// The stand-in's plain-text document file: one element per line, "<kind> key=value ...";
// values with blanks are quoted ("..."), '#' starts a comment line. Numbers are invariant, lengths
// in metres and angles in radians, as Solid Edge keeps them internally.
namespace SEStandIn
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Text;

    /// <summary>The key=value fields of one line of a document file.</summary>
    public class Fields
    {
        private readonly List<KeyValuePair<string, string>> _items = new List<KeyValuePair<string, string>>();

        public string Kind { get; private set; }

        public Fields(string kind) { Kind = kind; }

        public static Fields Parse(string line)
        {
            var tokens = new List<string>();
            var sb = new StringBuilder();
            bool quoted = false, any = false;
            foreach (char c in line)
            {
                if (c == '"') { quoted = !quoted; any = true; }
                else if (char.IsWhiteSpace(c) && !quoted)
                {
                    if (any) tokens.Add(sb.ToString());
                    sb.Clear(); any = false;
                }
                else { sb.Append(c); any = true; }
            }
            if (any) tokens.Add(sb.ToString());
            if (tokens.Count == 0) return null;
            var f = new Fields(tokens[0]);
            for (int i = 1; i < tokens.Count; i++)
            {
                int eq = tokens[i].IndexOf('=');
                if (eq < 0) f.Set(tokens[i], "");
                else f.Set(tokens[i].Substring(0, eq), tokens[i].Substring(eq + 1));
            }
            return f;
        }

        public bool Has(string key) { return _items.Exists(kv => kv.Key == key); }

        public string Str(string key, string fallback = "")
        {
            foreach (var kv in _items) if (kv.Key == key) return kv.Value;
            return fallback;
        }

        public double Num(string key, double fallback = 0.0)
        {
            string s = Str(key, null);
            return s == null ? fallback : double.Parse(s, CultureInfo.InvariantCulture);
        }

        public int Int(string key, int fallback = 0) { return (int)Math.Round(Num(key, fallback)); }

        public bool Bool(string key, bool fallback = false)
        {
            string s = Str(key, null);
            return s == null ? fallback : (s == "1" || s.Equals("true", StringComparison.OrdinalIgnoreCase));
        }

        public T Enum<T>(string key, T fallback) where T : struct
        {
            string s = Str(key, null);
            return s == null ? fallback : (T)System.Enum.Parse(typeof(T), s);
        }

        public Fields Set(string key, object value)
        {
            string s;
            if (value is double) s = ((double)value).ToString("R", CultureInfo.InvariantCulture);
            else if (value is bool) s = (bool)value ? "1" : "0";
            else s = Convert.ToString(value, CultureInfo.InvariantCulture) ?? "";
            _items.RemoveAll(kv => kv.Key == key);
            _items.Add(new KeyValuePair<string, string>(key, s));
            return this;
        }

        public override string ToString()
        {
            var sb = new StringBuilder(Kind);
            foreach (var kv in _items)
            {
                sb.Append(' ').Append(kv.Key).Append('=');
                bool quote = kv.Value.Length == 0 || kv.Value.IndexOfAny(new[] { ' ', '\t', '"' }) >= 0;
                sb.Append(quote ? "\"" + kv.Value.Replace("\"", "'") + "\"" : kv.Value);
            }
            return sb.ToString();
        }
    }
}
