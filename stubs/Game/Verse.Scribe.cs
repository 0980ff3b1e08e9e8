// Stand-in for the game's saving and loading (Scribe): IExposable objects write their values into
// an XML file and read them back, in two passes (values, then cross references).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;

namespace Verse
{
    /// <summary>
    /// SaveFile runs the root object's ExposeData once in Saving mode, and each Look helper appends
    /// child elements under Scribe.curNode. LoadFile runs ExposeData three times, in LoadingVars,
    /// ResolvingCrossRefs and PostLoadInit, and resets curNode to the root element before each
    /// pass. Values, defs and deep objects are read in the first pass and references by load ID in
    /// the second. Nested objects and list items are handled by Within, which swaps curNode, and a
    /// Class attribute names a subtype for LoadDeep to build.
    /// </summary>
    public interface IExposable { void ExposeData(); }

    public interface ILoadReferenceable { string GetUniqueLoadID(); }

    public enum LoadSaveMode { Inactive, Saving, LoadingVars, ResolvingCrossRefs, PostLoadInit }

    public enum LookMode { Undefined, Value, Deep, Reference, Def }

    public static class Scribe
    {
        public static LoadSaveMode mode = LoadSaveMode.Inactive;
        public static XmlElement curNode;

        public static void SaveFile(string path, string rootName, IExposable obj)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            var doc = new XmlDocument();
            curNode = doc.CreateElement(rootName);
            doc.AppendChild(curNode);
            mode = LoadSaveMode.Saving;
            try { obj.ExposeData(); doc.Save(path); }
            finally { mode = LoadSaveMode.Inactive; curNode = null; }
        }

        public static void LoadFile(string path, IExposable obj)
        {
            var doc = new XmlDocument();
            doc.Load(path);
            try
            {
                foreach (var m in new[] { LoadSaveMode.LoadingVars, LoadSaveMode.ResolvingCrossRefs, LoadSaveMode.PostLoadInit })
                {
                    mode = m;
                    curNode = doc.DocumentElement;
                    obj.ExposeData();
                }
            }
            finally { mode = LoadSaveMode.Inactive; curNode = null; }
        }

        internal static XmlElement Child(string label) => curNode?[label];

        internal static XmlElement Write(string label, string text = null)
        {
            var el = curNode.OwnerDocument.CreateElement(label);
            if (text != null) el.InnerText = text;
            curNode.AppendChild(el);
            return el;
        }

        internal static void Within(XmlElement node, Action a)
        {
            var saved = curNode;
            curNode = node;
            try { a(); } finally { curNode = saved; }
        }

        internal static void SaveDeep(XmlElement node, object obj, Type declared)
        {
            if (obj.GetType() != declared) node.SetAttribute("Class", obj.GetType().FullName);
            Within(node, ((IExposable)obj).ExposeData);
        }

        internal static object LoadDeep(XmlElement node, Type declared, object[] ctorArgs)
        {
            string cls = node.GetAttribute("Class");
            Type t = cls.NullOrEmpty() ? declared : GenTypes.GetTypeInAnyAssembly(cls);
            var obj = Activator.CreateInstance(t, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic,
                null, ctorArgs != null && ctorArgs.Length > 0 ? ctorArgs : null, null);
            Within(node, ((IExposable)obj).ExposeData);
            return obj;
        }

        /// <summary>Finds a loaded object by its load ID among the current game's referenceables.</summary>
        internal static object Resolve(string id) =>
            id.NullOrEmpty() ? null : Current.Game?.AllReferenceables().FirstOrDefault(r => r.GetUniqueLoadID() == id);
    }

    public static class Scribe_Values
    {
        public static void Look<T>(ref T value, string label, T defaultValue = default, bool forceSave = false)
        {
            if (Scribe.mode == LoadSaveMode.Saving)
            {
                if (forceSave || !Equals(value, defaultValue)) Scribe.Write(label, ParseHelper.ToText(value) ?? "");
            }
            else if (Scribe.mode == LoadSaveMode.LoadingVars)
            {
                var node = Scribe.Child(label);
                value = node == null ? defaultValue : (T)ParseHelper.FromString(node.InnerText, typeof(T));
            }
        }
    }

    public static class Scribe_Defs
    {
        public static void Look<T>(ref T value, string label) where T : Def
        {
            if (Scribe.mode == LoadSaveMode.Saving) { if (value != null) Scribe.Write(label, value.defName); }
            else if (Scribe.mode == LoadSaveMode.LoadingVars)
            {
                var node = Scribe.Child(label);
                value = node == null ? null : DefDatabase<T>.GetNamed(node.InnerText);
            }
        }
    }

    public static class Scribe_Deep
    {
        public static void Look<T>(ref T target, string label, params object[] ctorArgs)
        {
            var node = Scribe.Child(label);
            switch (Scribe.mode)
            {
                case LoadSaveMode.Saving:
                    if (target != null) Scribe.SaveDeep(Scribe.Write(label), target, typeof(T));
                    break;
                case LoadSaveMode.LoadingVars:
                    target = node == null ? default : (T)Scribe.LoadDeep(node, typeof(T), ctorArgs);
                    break;
                default:
                    if (node != null && target != null) Scribe.Within(node, ((IExposable)target).ExposeData);
                    break;
            }
        }
    }

    public static class Scribe_References
    {
        public static void Look<T>(ref T refee, string label) where T : ILoadReferenceable
        {
            if (Scribe.mode == LoadSaveMode.Saving) { if (refee != null) Scribe.Write(label, refee.GetUniqueLoadID()); }
            else if (Scribe.mode == LoadSaveMode.ResolvingCrossRefs) refee = (T)Scribe.Resolve(Scribe.Child(label)?.InnerText);
        }
    }

    public static class Scribe_Collections
    {
        public static void Look<T>(ref List<T> list, string label, LookMode lookMode = LookMode.Undefined, params object[] ctorArgs)
        {
            var node = Scribe.Child(label);
            switch (Scribe.mode)
            {
                case LoadSaveMode.Saving:
                    if (list == null) return;
                    var listNode = Scribe.Write(label);
                    foreach (T item in list)
                        Scribe.Within(listNode, () =>
                        {
                            var li = Scribe.Write("li");
                            if (item == null) li.SetAttribute("IsNull", "True");
                            else if (lookMode == LookMode.Deep) Scribe.SaveDeep(li, item, typeof(T));
                            else if (lookMode == LookMode.Reference) li.InnerText = ((ILoadReferenceable)item).GetUniqueLoadID();
                            else if (lookMode == LookMode.Def) li.InnerText = (item as Def).defName;
                            else li.InnerText = ParseHelper.ToText(item);
                        });
                    break;
                case LoadSaveMode.LoadingVars:
                    if (node == null) { list = null; return; }
                    list = new List<T>();
                    foreach (XmlElement li in node.ChildNodes.OfType<XmlElement>())
                    {
                        if (li.GetAttribute("IsNull") == "True" || lookMode == LookMode.Reference) list.Add(default);
                        else if (lookMode == LookMode.Deep) list.Add((T)Scribe.LoadDeep(li, typeof(T), ctorArgs));
                        else if (lookMode == LookMode.Def) list.Add((T)typeof(DefDatabase<>).MakeGenericType(typeof(T)).GetMethod("GetNamed").Invoke(null, new object[] { li.InnerText, true }));
                        else list.Add((T)ParseHelper.FromString(li.InnerText, typeof(T)));
                    }
                    break;
                default:
                    if (node == null || list == null) return;
                    var lis = node.ChildNodes.OfType<XmlElement>().ToList();
                    for (int i = 0; i < list.Count && i < lis.Count; i++)
                    {
                        if (lookMode == LookMode.Deep && list[i] != null) Scribe.Within(lis[i], ((IExposable)list[i]).ExposeData);
                        else if (lookMode == LookMode.Reference && Scribe.mode == LoadSaveMode.ResolvingCrossRefs) list[i] = (T)Scribe.Resolve(lis[i].InnerText);
                    }
                    break;
            }
        }
    }
}
