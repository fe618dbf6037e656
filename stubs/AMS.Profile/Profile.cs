// Stand-in for the outside AMS.Profile library: a small working replacement with only the
// members that the suite calls. Each profile reads and writes its real file format.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;

namespace AMS.Profile
{
    /// <summary>Base of all profiles: values by section and entry.</summary>
    public abstract class Profile
    {
        public string Name { get; set; }

        protected Profile() { Name = DefaultName; }

        protected virtual string DefaultName
        {
            get
            {
                string exe = AppDomain.CurrentDomain.BaseDirectory;
                string name = AppDomain.CurrentDomain.FriendlyName;
                return Path.Combine(exe, Path.GetFileNameWithoutExtension(name) + Extension);
            }
        }

        protected virtual string Extension { get { return ""; } }

        /// <summary>The entry's value as stored, or null when it is missing.</summary>
        public abstract object GetValue(string section, string entry);

        /// <summary>Stores a value; null removes the entry.</summary>
        public abstract void SetValue(string section, string entry, object value);

        /// <summary>Removes the entry, in each format through SetValue with null; a missing one is left so.</summary>
        public virtual void RemoveEntry(string section, string entry) { SetValue(section, entry, null); }

        public virtual bool HasEntry(string section, string entry)
        {
            return GetValue(section, entry) != null;
        }

        public string GetValue(string section, string entry, string defaultValue)
        {
            object v = GetValue(section, entry);
            return v == null ? defaultValue : v.ToString();
        }

        public int GetValue(string section, string entry, int defaultValue)
        {
            object v = GetValue(section, entry);
            if (v == null) return defaultValue;
            int i;
            return int.TryParse(v.ToString(), NumberStyles.Integer, CultureInfo.InvariantCulture, out i) ? i : defaultValue;
        }

        public bool GetValue(string section, string entry, bool defaultValue)
        {
            object v = GetValue(section, entry);
            if (v == null) return defaultValue;
            string s = v.ToString().Trim();
            bool b;
            if (bool.TryParse(s, out b)) return b;
            int i;
            if (int.TryParse(s, out i)) return i != 0;
            return defaultValue;
        }

        protected static string ToText(object value)
        {
            return Convert.ToString(value, CultureInfo.InvariantCulture);
        }
    }

    /// <summary>Windows INI file: [section] lines and entry=value lines.</summary>
    public class Ini : Profile
    {
        protected override string Extension { get { return ".ini"; } }

        private List<KeyValuePair<string, List<KeyValuePair<string, string>>>> Read()
        {
            var sections = new List<KeyValuePair<string, List<KeyValuePair<string, string>>>>();
            if (!File.Exists(Name)) return sections;
            List<KeyValuePair<string, string>> current = null;
            foreach (string raw in File.ReadAllLines(Name))
            {
                string line = raw.Trim();
                if (line.Length == 0 || line.StartsWith(";")) continue;
                if (line.StartsWith("[") && line.EndsWith("]"))
                {
                    current = new List<KeyValuePair<string, string>>();
                    sections.Add(new KeyValuePair<string, List<KeyValuePair<string, string>>>(line.Substring(1, line.Length - 2).Trim(), current));
                }
                else if (current != null && line.Contains("="))
                {
                    int eq = line.IndexOf('=');
                    current.Add(new KeyValuePair<string, string>(line.Substring(0, eq).Trim(), line.Substring(eq + 1).Trim()));
                }
            }
            return sections;
        }

        public override object GetValue(string section, string entry)
        {
            foreach (var s in Read().Where(s => string.Equals(s.Key, section, StringComparison.OrdinalIgnoreCase)))
                foreach (var e in s.Value)
                    if (string.Equals(e.Key, entry, StringComparison.OrdinalIgnoreCase)) return e.Value;
            return null;
        }

        public override void SetValue(string section, string entry, object value)
        {
            var sections = Read();
            var sect = sections.FirstOrDefault(s => string.Equals(s.Key, section, StringComparison.OrdinalIgnoreCase));
            if (sect.Value == null)
            {
                if (value == null) return;
                sect = new KeyValuePair<string, List<KeyValuePair<string, string>>>(section, new List<KeyValuePair<string, string>>());
                sections.Add(sect);
            }
            int idx = sect.Value.FindIndex(e => string.Equals(e.Key, entry, StringComparison.OrdinalIgnoreCase));
            if (idx >= 0) sect.Value.RemoveAt(idx);
            if (value != null) sect.Value.Insert(idx >= 0 ? idx : sect.Value.Count, new KeyValuePair<string, string>(entry, ToText(value)));
            var sb = new StringBuilder();
            foreach (var s in sections)
            {
                sb.Append('[').Append(s.Key).Append("]\r\n");
                foreach (var e in s.Value) sb.Append(e.Key).Append('=').Append(e.Value).Append("\r\n");
                sb.Append("\r\n");
            }
            WriteFile(Name, sb.ToString());
        }

        internal static void WriteFile(string name, string text)
        {
            string dir = Path.GetDirectoryName(Path.GetFullPath(name));
            if (!Directory.Exists(dir)) Directory.CreateDirectory(dir);
            File.WriteAllText(name, text, Encoding.UTF8);
        }
    }

    /// <summary>Base of the XML profiles: a document with a root element holding sections.</summary>
    public abstract class XmlBased : Profile
    {
        protected abstract string RootName { get; }
        protected abstract XmlElement FindSection(XmlElement root, string section, bool create);
        protected abstract XmlElement FindEntry(XmlElement sect, string entry, bool create);
        protected abstract string ReadEntry(XmlElement entry);
        protected abstract void WriteEntry(XmlElement entry, string value);

        protected XmlDocument Load()
        {
            var doc = new XmlDocument();
            if (File.Exists(Name)) doc.Load(Name);
            if (doc.DocumentElement == null)
            {
                doc.AppendChild(doc.CreateXmlDeclaration("1.0", "utf-8", null));
                doc.AppendChild(doc.CreateElement(RootName));
            }
            return doc;
        }

        public override object GetValue(string section, string entry)
        {
            if (!File.Exists(Name)) return null;
            XmlElement sect = FindSection(Load().DocumentElement, section, false);
            XmlElement e = sect == null ? null : FindEntry(sect, entry, false);
            return e == null ? null : ReadEntry(e);
        }

        public override void SetValue(string section, string entry, object value)
        {
            XmlDocument doc = Load();
            XmlElement sect = FindSection(doc.DocumentElement, section, value != null);
            if (sect == null) return;
            XmlElement e = FindEntry(sect, entry, value != null);
            if (e == null) return;
            if (value == null) sect.RemoveChild(e); else WriteEntry(e, ToText(value));
            string dir = Path.GetDirectoryName(Path.GetFullPath(Name));
            if (!Directory.Exists(dir)) Directory.CreateDirectory(dir);
            doc.Save(Name);
        }

        protected static XmlElement Child(XmlElement parent, string tag, string attr, string name, bool create)
        {
            foreach (XmlNode n in parent.ChildNodes)
            {
                var el = n as XmlElement;
                if (el != null && el.Name == tag && el.GetAttribute(attr) == name) return el;
            }
            if (!create) return null;
            XmlElement added = parent.OwnerDocument.CreateElement(tag);
            added.SetAttribute(attr, name);
            parent.AppendChild(added);
            return added;
        }
    }

    /// <summary>XML profile: &lt;profile&gt;&lt;section name&gt;&lt;entry name&gt;value&lt;/entry&gt;.</summary>
    public class Xml : XmlBased
    {
        protected override string Extension { get { return ".xml"; } }
        protected override string RootName { get { return "profile"; } }
        protected override XmlElement FindSection(XmlElement root, string section, bool create) { return Child(root, "section", "name", section, create); }
        protected override XmlElement FindEntry(XmlElement sect, string entry, bool create) { return Child(sect, "entry", "name", entry, create); }
        protected override string ReadEntry(XmlElement entry) { return entry.InnerText; }
        protected override void WriteEntry(XmlElement entry, string value) { entry.InnerText = value; }
    }

    /// <summary>.config file: &lt;configuration&gt; with NameValueSectionHandler sections of &lt;add key value/&gt;.</summary>
    public class Config : XmlBased
    {
        protected override string Extension { get { return ".config"; } }
        protected override string RootName { get { return "configuration"; } }

        protected override XmlElement FindSection(XmlElement root, string section, bool create)
        {
            XmlElement sect = root.SelectSingleNode(section) as XmlElement;
            if (sect != null || !create) return sect;
            XmlElement decl = root.SelectSingleNode("configSections") as XmlElement;
            if (decl == null)
            {
                decl = root.OwnerDocument.CreateElement("configSections");
                root.PrependChild(decl);
            }
            XmlElement handler = Child(decl, "section", "name", section, true);
            handler.SetAttribute("type", "System.Configuration.NameValueSectionHandler, System, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b77a5c561934e089, Custom=null");
            sect = root.OwnerDocument.CreateElement(section);
            root.AppendChild(sect);
            return sect;
        }

        protected override XmlElement FindEntry(XmlElement sect, string entry, bool create) { return Child(sect, "add", "key", entry, create); }
        protected override string ReadEntry(XmlElement entry) { return entry.GetAttribute("value"); }
        protected override void WriteEntry(XmlElement entry, string value) { entry.SetAttribute("value", value); }
    }

    /// <summary>Registry profile: sections are subkeys of a root key's subkey, entries are values.</summary>
    public class Registry : Profile
    {
        private readonly Microsoft.Win32.RegistryKey _rootKey;

        public Registry(Microsoft.Win32.RegistryKey rootKey, string subKeyName)
        {
            _rootKey = rootKey;
            Name = subKeyName;
        }

        public override object GetValue(string section, string entry)
        {
            using (var key = _rootKey.OpenSubKey(Name + "\\" + section))
                return key == null ? null : key.GetValue(entry);
        }

        public override void SetValue(string section, string entry, object value)
        {
            using (var key = _rootKey.CreateSubKey(Name + "\\" + section))
            {
                if (value == null) key.DeleteValue(entry, false);
                else key.SetValue(entry, ToText(value));
            }
        }
    }
}
