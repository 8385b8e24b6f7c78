// Stands in for BepInEx.Configuration: a plug-in's settings file. Bind reads the entry a user wrote in
// the file (enums by name or number) or takes the default, and every bind or change writes the file
// again with all entries, so a new file holds every entry at its default.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace BepInEx.Configuration
{
    public class ConfigFile
    {
        private readonly string configFilePath;
        private readonly BepInPlugin owner;
        private readonly List<ConfigEntryBase> entries = new List<ConfigEntryBase>();
        // "section\nkey" -> value as written in the file, for entries not bound yet.
        private readonly Dictionary<string, string> unbound = new Dictionary<string, string>();

        public ConfigFile(string configPath, BepInPlugin ownerMetadata)
        {
            configFilePath = configPath;
            owner = ownerMetadata;
            if (!File.Exists(configPath))
                return;
            string section = "";
            foreach (string raw in File.ReadAllLines(configPath))
            {
                string line = raw.Trim();
                if (line.StartsWith("[") && line.EndsWith("]"))
                    section = line.Substring(1, line.Length - 2).Trim();
                else if (!line.StartsWith("#") && line.Contains("="))
                {
                    int eq = line.IndexOf('=');
                    unbound[section + "\n" + line.Substring(0, eq).Trim()] = line.Substring(eq + 1).Trim();
                }
            }
        }

        public ConfigEntry<T> Bind<T>(string section, string key, T defaultValue, string description)
        {
            var entry = new ConfigEntry<T>(this, section, key, defaultValue, description);
            if (unbound.TryGetValue(section + "\n" + key, out string text))
            {
                unbound.Remove(section + "\n" + key);
                try
                {
                    entry.SetQuietly((T)Parse(text, typeof(T)));
                }
                catch (Exception e) when (e is FormatException || e is ArgumentException || e is OverflowException)
                {
                    // An unreadable value keeps the default, which the save below writes back.
                }
            }
            entries.Add(entry);
            Save();
            return entry;
        }

        internal void Save()
        {
            var text = new StringBuilder();
            text.AppendLine($"## Settings file was created by plugin {owner.Name} v{owner.Version}");
            text.AppendLine($"## Plugin GUID: {owner.GUID}");
            var sections = entries.Select(e => e.Section)
                .Concat(unbound.Keys.Select(k => k.Split('\n')[0])).Distinct();
            foreach (string section in sections)
            {
                text.AppendLine().AppendLine($"[{section}]");
                foreach (ConfigEntryBase e in entries.Where(e => e.Section == section))
                {
                    text.AppendLine().AppendLine($"## {e.Description}");
                    text.AppendLine($"# Setting type: {e.SettingType.Name}");
                    text.AppendLine($"# Default value: {Format(e.DefaultValue)}");
                    if (e.SettingType.IsEnum)
                        text.AppendLine($"# Acceptable values: {string.Join(", ", Enum.GetNames(e.SettingType))}");
                    text.AppendLine($"{e.Key} = {Format(e.BoxedValue)}");
                }
                foreach (var kv in unbound.Where(kv => kv.Key.Split('\n')[0] == section))
                    text.AppendLine().AppendLine($"{kv.Key.Split('\n')[1]} = {kv.Value}");
            }
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(configFilePath)));
            File.WriteAllText(configFilePath, text.ToString());
        }

        private static object Parse(string text, Type type)
        {
            if (type.IsEnum)
                return Enum.Parse(type, text, true);
            return Convert.ChangeType(text, type, CultureInfo.InvariantCulture);
        }

        private static string Format(object value) =>
            value is bool b ? (b ? "true" : "false") : Convert.ToString(value, CultureInfo.InvariantCulture);
    }

    public abstract class ConfigEntryBase
    {
        protected ConfigEntryBase(ConfigFile configFile, string section, string key, object defaultValue, string description)
        {
            ConfigFile = configFile;
            Section = section;
            Key = key;
            DefaultValue = defaultValue;
            Description = description;
        }

        public ConfigFile ConfigFile { get; }
        public string Section { get; }
        public string Key { get; }
        public object DefaultValue { get; }
        public string Description { get; }
        public abstract Type SettingType { get; }
        public abstract object BoxedValue { get; }
    }

    public sealed class ConfigEntry<T> : ConfigEntryBase
    {
        private T value;

        internal ConfigEntry(ConfigFile configFile, string section, string key, T defaultValue, string description)
            : base(configFile, section, key, defaultValue, description)
        {
            value = defaultValue;
        }

        // Setting a value writes the file again.
        public T Value
        {
            get => value;
            set
            {
                this.value = value;
                ConfigFile.Save();
            }
        }

        public override Type SettingType => typeof(T);
        public override object BoxedValue => value;

        internal void SetQuietly(T newValue) => value = newValue;
    }
}
