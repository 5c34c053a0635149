// Stand-in for the Nini.Config INI library (not served): only what the CS4070 driver calls.
// Reads and writes "[Section]" / "Key = Value" files; with AutoSave every Set is saved at once.
using System.Collections.Generic;
using System.IO;

namespace Nini.Config
{
    public interface IConfig
    {
        string Get(string key);
        void Set(string key, object value);
    }

    public interface IConfigSource
    {
        ConfigCollection Configs { get; }
        bool AutoSave { get; set; }
        IConfig AddConfig(string name);
    }

    public class ConfigCollection
    {
        internal readonly Dictionary<string, IniConfig> items = new Dictionary<string, IniConfig>();

        public IConfig this[string name] => items.TryGetValue(name, out var c) ? c : null;
    }

    class IniConfig : IConfig
    {
        internal readonly Dictionary<string, string> keys = new Dictionary<string, string>();
        readonly IniConfigSource source;

        internal IniConfig(IniConfigSource source) { this.source = source; }

        public string Get(string key) => keys.TryGetValue(key, out var v) ? v : null;

        public void Set(string key, object value)
        {
            keys[key] = value?.ToString();
            if (source.AutoSave) source.Save();
        }
    }

    public class IniConfigSource : IConfigSource
    {
        string path;

        public ConfigCollection Configs { get; } = new ConfigCollection();
        public bool AutoSave { get; set; }

        public IniConfigSource() { }

        public IniConfigSource(string path)
        {
            this.path = path;
            IniConfig section = null;
            foreach (var raw in File.ReadAllLines(path))
            {
                var line = raw.Trim();
                if (line.StartsWith("["))
                    section = (IniConfig)AddConfig(line.Trim('[', ']'));
                else if (section != null && line.Contains("=") && !line.StartsWith(";"))
                {
                    int i = line.IndexOf('=');
                    section.keys[line.Substring(0, i).Trim()] = line.Substring(i + 1).Trim();
                }
            }
        }

        public IConfig AddConfig(string name)
        {
            var c = new IniConfig(this);
            Configs.items[name] = c;
            return c;
        }

        public void Save(string path)
        {
            this.path = path;
            Save();
        }

        /// <summary>
        /// Save writes only section headers and keys, so comments and blank lines of a loaded file
        /// are lost; Nini's IniDocument keeps its comments when it saves.
        /// </summary>
        public void Save()
        {
            using (var w = new StreamWriter(path))
                foreach (var s in Configs.items)
                {
                    w.WriteLine("[" + s.Key + "]");
                    foreach (var k in s.Value.keys) w.WriteLine(k.Key + " = " + k.Value);
                    w.WriteLine();
                }
        }
    }
}
