// Stand-in for the game's core (Verse): defs and their loading from XML, keyed text, mods and their
// settings, saving/loading (Scribe), the game, its components and the frame/tick loop.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Xml;
using RimWorld;
using UnityEngine;

namespace Verse
{
    public class Def
    {
        public string defName = "UnnamedDef";
        public string label;
        public string description;
        public override string ToString() => defName;
    }

    public static class DefDatabase<T> where T : Def
    {
        private static readonly List<T> defs = new List<T>();
        public static List<T> AllDefsListForReading => defs;
        public static IEnumerable<T> AllDefs => defs;
        public static void Add(T def)
        {
            defs.RemoveAll(d => d.defName == def.defName);
            defs.Add(def);
        }
        public static T GetNamedSilentFail(string defName) => defs.FirstOrDefault(d => d.defName == defName);
        public static T GetNamed(string defName, bool errorOnFail = true)
        {
            var def = GetNamedSilentFail(defName);
            if (def == null && errorOnFail) Log.Error($"Failed to find {typeof(T).Name} named {defName}");
            return def;
        }
    }

    [AttributeUsage(AttributeTargets.Class)]
    public class DefOf : Attribute { }

    [AttributeUsage(AttributeTargets.Class)]
    public class StaticConstructorOnStartup : Attribute { }

    /// <summary>
    /// Reads def XML: each element under the root names a Def type, its children are fields
    /// (lists as li items, defs and types by name, other classes as nested elements).
    /// </summary>
    public static class DefLoader
    {
        private static readonly List<Action> crossRefs = new List<Action>();

        /// <summary>
        /// Defs are read as written. Abstract, Name/ParentName inheritance and XML patch
        /// operations, which the game's loader applies, are not handled here.
        /// </summary>
        public static void LoadDefs(XmlDocument doc)
        {
            foreach (XmlElement el in doc.DocumentElement.ChildNodes.OfType<XmlElement>())
            {
                Type type = GenTypes.GetTypeInAnyAssembly(el.Name);
                if (type == null || !typeof(Def).IsAssignableFrom(type)) { Log.Error("Unknown def type " + el.Name); continue; }
                var def = (Def)Fill(Activator.CreateInstance(type), el);
                typeof(DefDatabase<>).MakeGenericType(type).GetMethod("Add").Invoke(null, new object[] { def });
            }
        }

        public static void ResolveCrossRefs()
        {
            foreach (var a in crossRefs) a();
            crossRefs.Clear();
        }

        private static object Fill(object obj, XmlElement el)
        {
            foreach (XmlElement child in el.ChildNodes.OfType<XmlElement>())
            {
                var field = obj.GetType().GetField(child.Name, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance);
                if (field == null) { Log.Error($"{obj.GetType().Name} has no field {child.Name}"); continue; }
                if (typeof(Def).IsAssignableFrom(field.FieldType))
                {
                    var target = obj; string name = child.InnerText.Trim();
                    crossRefs.Add(() => field.SetValue(target, FindDef(field.FieldType, name)));
                }
                else field.SetValue(obj, ReadValue(field.FieldType, child));
            }
            return obj;
        }

        private static object ReadValue(Type type, XmlElement el)
        {
            if (type.IsGenericType && type.GetGenericTypeDefinition() == typeof(List<>))
            {
                var list = (System.Collections.IList)Activator.CreateInstance(type);
                Type itemType = type.GetGenericArguments()[0];
                foreach (XmlElement li in el.ChildNodes.OfType<XmlElement>())
                {
                    if (typeof(Def).IsAssignableFrom(itemType))
                    {
                        int index = list.Count; string name = li.InnerText.Trim();
                        list.Add(null);
                        crossRefs.Add(() => list[index] = FindDef(itemType, name));
                    }
                    else list.Add(ReadValue(itemType, li));
                }
                return list;
            }
            if (type == typeof(Type)) return GenTypes.GetTypeInAnyAssembly(el.InnerText.Trim());
            if (type.IsClass && type != typeof(string))
            {
                string cls = el.GetAttribute("Class");
                return Fill(Activator.CreateInstance(cls.NullOrEmpty() ? type : GenTypes.GetTypeInAnyAssembly(cls)), el);
            }
            return ParseHelper.FromString(el.InnerText.Trim(), type);
        }

        private static Def FindDef(Type type, string name)
        {
            var def = (Def)typeof(DefDatabase<>).MakeGenericType(type).GetMethod("GetNamedSilentFail").Invoke(null, new object[] { name });
            if (def == null) Log.Error($"Could not resolve {type.Name} {name}");
            return def;
        }
    }

    public static class DefOfHelper
    {
        /// <summary>Binds each static field of every [DefOf] class to the def of the field's name.</summary>
        public static void BindDefOfs()
        {
            foreach (Type t in GenTypes.AllTypes.Where(t => t.IsDefined(typeof(DefOf), false)))
            {
                foreach (var f in t.GetFields(BindingFlags.Public | BindingFlags.Static))
                {
                    var def = typeof(DefDatabase<>).MakeGenericType(f.FieldType).GetMethod("GetNamedSilentFail").Invoke(null, new object[] { f.Name });
                    if (def == null) Log.Error($"Failed to bind {t.Name}.{f.Name}");
                    f.SetValue(null, def);
                }
            }
        }
    }

    public static class GenTypes
    {
        public static readonly List<Assembly> assemblies = new List<Assembly> { typeof(Def).Assembly };
        public static IEnumerable<Type> AllTypes => assemblies.SelectMany(a => a.GetTypes());
        public static Type GetTypeInAnyAssembly(string name) =>
            AllTypes.FirstOrDefault(t => t.FullName == name) ?? AllTypes.FirstOrDefault(t => t.Name == name);
    }

    public static class ParseHelper
    {
        public static object FromString(string s, Type type)
        {
            if (type == typeof(string)) return s;
            if (type.IsEnum) return Enum.Parse(type, s);
            return Convert.ChangeType(s, type, CultureInfo.InvariantCulture);
        }
        public static string ToText(object o) => o is IFormattable f ? f.ToString(null, CultureInfo.InvariantCulture) : o?.ToString();
    }

    public struct NamedArgument
    {
        public object arg;
        public string label;
        public NamedArgument(object arg, string label) { this.arg = arg; this.label = label; }
        public static implicit operator NamedArgument(int v) => new NamedArgument(v, null);
        public static implicit operator NamedArgument(float v) => new NamedArgument(v, null);
        public static implicit operator NamedArgument(string v) => new NamedArgument(v, null);
        public static implicit operator NamedArgument(TaggedString v) => new NamedArgument(v.RawText, null);
        public static implicit operator NamedArgument(Thing v) => new NamedArgument(v, null);
        public override string ToString() => ParseHelper.ToText(arg) ?? "";
    }

    public struct TaggedString
    {
        private readonly string text;
        public TaggedString(string text) { this.text = text; }
        public string RawText => text ?? "";
        public static implicit operator string(TaggedString s) => s.RawText;
        public static implicit operator TaggedString(string s) => new TaggedString(s);
        public override string ToString() => RawText;
    }

    /// <summary>Keyed text of the loaded language: the game's own keys, then each mod's.</summary>
    public static class LanguageDatabase
    {
        public static readonly Dictionary<string, string> keyed = new Dictionary<string, string>
        {
            { "Confirm", "Confirm" }, { "Cancel", "Cancel" }, { "RansomDemand_Accept", "Pay the ransom" },
        };

        public static void LoadKeyedFolder(string dir)
        {
            if (!Directory.Exists(dir)) return;
            foreach (var file in Directory.GetFiles(dir, "*.xml", SearchOption.AllDirectories).OrderBy(f => f))
            {
                var doc = new XmlDocument();
                doc.Load(file);
                foreach (XmlElement el in doc.DocumentElement.ChildNodes.OfType<XmlElement>())
                    keyed[el.Name] = el.InnerText.Replace("\\n", "\n");
            }
        }
    }

    public static class Translator
    {
        public static bool CanTranslate(this string key) => key != null && LanguageDatabase.keyed.ContainsKey(key);

        /// <summary>
        /// Only exact {0}-style and {label} placeholders are replaced. Suffixed forms such as
        /// {PAWN_labelShort}, which the game resolves from a pawn or thing argument, stay as
        /// written.
        /// </summary>
        public static TaggedString Translate(this string key, params NamedArgument[] args)
        {
            if (!LanguageDatabase.keyed.TryGetValue(key ?? "", out string text)) text = key;
            for (int i = 0; i < args.Length; i++)
            {
                text = text.Replace("{" + i + "}", args[i].ToString());
                if (args[i].label != null) text = text.Replace("{" + args[i].label + "}", args[i].ToString());
            }
            return new TaggedString(text);
        }
    }

    public static class GenText
    {
        public static bool NullOrEmpty(this string s) => string.IsNullOrEmpty(s);

        /// <summary>Drops characters a file name may not hold and trims the ends.</summary>
        public static string SanitizeFilename(string s)
        {
            if (s == null) return "";
            var bad = Path.GetInvalidFileNameChars().Concat(new[] { '\\', '/', ':', '*', '?', '"', '<', '>', '|' });
            return new string(s.Where(c => !bad.Contains(c) && !char.IsControl(c)).ToArray()).Trim();
        }

        public static float GetWidthCached(this string s) => Text.CalcSize(s).x;
        public static float GetWidthCached(this TaggedString s) => Text.CalcSize(s.RawText).x;
    }

    public static class GenCollection
    {
        public static bool NullOrEmpty<T>(this ICollection<T> list) => list == null || list.Count == 0;
        public static bool Any<T>(this List<T> list) => list.Count > 0;
        public static T RandomElement<T>(this IEnumerable<T> source)
        {
            var list = source.ToList();
            return list.Count == 0 ? default : list[Rand.Range(0, list.Count)];
        }
    }

    public static class Rand
    {
        public static System.Random random = new System.Random(1);
        public static int Range(int min, int max) => max <= min ? min : random.Next(min, max);
        public static float Value => (float)random.NextDouble();
    }

    public static class Prefs
    {
        public static bool DevMode;
    }

    public static class Log
    {
        /// <summary>Every line logged, with its level.</summary>
        public static readonly List<string> lines = new List<string>();
        public static void Message(string text) { lines.Add("Message: " + text); Console.WriteLine(text); }
        public static void Warning(string text) { lines.Add("Warning: " + text); Console.WriteLine("Warning: " + text); }
        public static void Error(string text) { lines.Add("Error: " + text); Console.WriteLine("Error: " + text); }
    }

    public static class GenFilePaths
    {
        /// <summary>Where the game keeps its user data; a host may point it elsewhere.</summary>
        public static string SaveDataFolderPath = Path.Combine(Path.GetTempPath(), "GameStandIn");
        public static string ScreenshotFolderPath => Path.Combine(SaveDataFolderPath, "Screenshots");
        public static string ConfigFolderPath => Path.Combine(SaveDataFolderPath, "Config");
        public static string SaveGamesFolderPath => Path.Combine(SaveDataFolderPath, "Saves");
    }

    public class ModContentPack
    {
        public string RootDir;
        public List<Assembly> assemblies = new List<Assembly>();
        public ModContentPack(string rootDir) { RootDir = Path.GetFullPath(rootDir); }
        public string FolderName => Path.GetFileName(RootDir.TrimEnd(Path.DirectorySeparatorChar));
    }

    public abstract class Mod
    {
        private ModSettings modSettings;
        public ModContentPack Content { get; }
        public Mod(ModContentPack content) { Content = content; }

        public string SettingsFilePath(Type t) => Path.Combine(GenFilePaths.ConfigFolderPath, $"Mod_{Content.FolderName}_{t.Name}.xml");

        /// <summary>Loads the settings from the mod's settings file once, then keeps them.</summary>
        public T GetSettings<T>() where T : ModSettings, new()
        {
            if (modSettings == null)
            {
                modSettings = new T();
                string path = SettingsFilePath(typeof(T));
                if (File.Exists(path)) Scribe.LoadFile(path, modSettings);
                modSettings.Mod = this;
            }
            return (T)modSettings;
        }

        public void WriteSettings()
        {
            if (modSettings != null) Scribe.SaveFile(SettingsFilePath(modSettings.GetType()), "SettingsBlock", modSettings);
        }

        public virtual string SettingsCategory() => "";
        public virtual void DoSettingsWindowContents(Rect inRect) { }
    }

    public abstract class ModSettings : IExposable
    {
        public Mod Mod;
        public virtual void ExposeData() { }
        public void Write() => Mod?.WriteSettings();
    }

    public static class LoadedModManager
    {
        public static readonly List<ModContentPack> RunningMods = new List<ModContentPack>();
        public static readonly List<Mod> ModHandles = new List<Mod>();
        private static bool coreLoaded;

        /// <summary>The game's own defs, loaded once before any mod's.</summary>
        public static void LoadCore()
        {
            if (coreLoaded) return;
            coreLoaded = true;
            var doc = new XmlDocument();
            using (var s = typeof(Def).Assembly.GetManifestResourceStream("CoreDefs.xml")) doc.Load(s);
            DefLoader.LoadDefs(doc);
            DefLoader.ResolveCrossRefs();
        }

        /// <summary>
        /// Loads a mod from its folder the way the game does: its Assemblies/*.dll, then its Mod
        /// subclasses built with the pack, its Defs and English keyed text, the [DefOf] classes, and
        /// last the [StaticConstructorOnStartup] classes.
        /// </summary>
        public static ModContentPack LoadMod(string rootDir)
        {
            // Each call loads one mod, then rebinds every [DefOf] class and runs that mod's static
            // constructors. The game loads all mods' assemblies and defs first, and only then
            // binds DefOfs and runs these constructors once.
            LoadCore();
            var pack = new ModContentPack(rootDir);
            RunningMods.Add(pack);
            string asmDir = Path.Combine(pack.RootDir, "Assemblies");
            if (Directory.Exists(asmDir))
                foreach (var dll in Directory.GetFiles(asmDir, "*.dll").OrderBy(f => f))
                {
                    string name = AssemblyName.GetAssemblyName(dll).Name;
                    var asm = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(a => a.GetName().Name == name) ?? Assembly.LoadFrom(dll);
                    if (asm == typeof(Def).Assembly || name == "0Harmony") continue;
                    pack.assemblies.Add(asm);
                    if (!GenTypes.assemblies.Contains(asm)) GenTypes.assemblies.Add(asm);
                }
            foreach (var t in pack.assemblies.SelectMany(a => a.GetTypes()).Where(t => typeof(Mod).IsAssignableFrom(t) && !t.IsAbstract))
                ModHandles.Add((Mod)Activator.CreateInstance(t, pack));
            string defsDir = Path.Combine(pack.RootDir, "Defs");
            if (Directory.Exists(defsDir))
                foreach (var file in Directory.GetFiles(defsDir, "*.xml", SearchOption.AllDirectories).OrderBy(f => f))
                {
                    var doc = new XmlDocument();
                    doc.Load(file);
                    DefLoader.LoadDefs(doc);
                }
            DefLoader.ResolveCrossRefs();
            LanguageDatabase.LoadKeyedFolder(Path.Combine(pack.RootDir, "Languages", "English", "Keyed"));
            DefOfHelper.BindDefOfs();
            foreach (var t in pack.assemblies.SelectMany(a => a.GetTypes()).Where(t => t.IsDefined(typeof(StaticConstructorOnStartup), false)))
                RuntimeHelpers.RunClassConstructor(t.TypeHandle);
            return pack;
        }
    }
}
