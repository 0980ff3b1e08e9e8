// Host example standing in for the game: loads the photo mod from src/Mod as the game does
// (content pack, defs, keyed text, settings, PatchMain), starts a playing game with a home map and
// three colonists, then reads commands from stdin and prints what happened.
using System;
using System.IO;
using System.Linq;
using RimWorld;
using UnityEngine;
using Verse;

static class Program
{
    /// <summary>
    /// Unlike the Dialog_ModSettings defined with the interface types, this page draws no category
    /// title and keeps the default 500 by 500 size. It also writes the settings in PostClose, after
    /// the window has left the stack, rather than in PreClose.
    /// </summary>
    class SettingsPage : Window
    {
        public Mod mod;
        public override void DoWindowContents(Rect inRect) => mod.DoSettingsWindowContents(inRect);
        public override void PostClose() => mod.WriteSettings();
    }

    static void Main(string[] args)
    {
        string modDir = args.Length > 0 ? args[0] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../src/Mod");
        LoadedModManager.LoadMod(modDir);
        var mod = LoadedModManager.ModHandles.Last();
        Root.StartGame(3);
        Console.WriteLine($"loaded mod '{mod.SettingsCategory()}'; game started, colonists: " +
            string.Join(", ", Find.CurrentMap.mapPawns.FreeColonistsSpawned.Select(p => p.Label)));
        string line;
        while ((line = Console.ReadLine()) != null)
        {
            var w = line.Trim().Split(new[] { ' ' }, 2);
            string arg = w.Length > 1 ? w[1] : "";
            if (w[0] == "" || w[0].StartsWith("#")) continue;
            Console.WriteLine("> " + line.Trim());
            try
            {
                switch (w[0])
                {
                    case "frames": Root.Frame(int.Parse(arg)); break;
                    case "ticks": Root.Tick(int.Parse(arg)); Root.Frame(); break;
                    case "key": UIScript.PressScreenshotKey(); break;
                    case "type": UIScript.Type(arg); break;
                    case "type2": UIScript.Type(arg, 1); break;
                    case "click": UIScript.Click(arg); break;
                    case "toggle": UIScript.Toggle(arg); break;
                    case "slider": { var s = arg.Split(' '); UIScript.SetSlider(float.Parse(s[0]), s.Length > 1 ? int.Parse(s[1]) : 0); break; }
                    case "image": UIScript.ClickImage(int.Parse(arg)); break;
                    case "tab": DefDatabase<MainButtonDef>.AllDefsListForReading.First(d => d.tabWindowClass?.Name == "MainTabWindow_PhotoAlbum").Toggle(); break;
                    case "settings": Find.WindowStack.Add(new SettingsPage { mod = mod }); break;
                    case "close": Find.WindowStack.Top?.Close(); break;
                    case "kill": Find.CurrentMap.mapPawns.FreeColonistsSpawned.First(p => p.Label == arg).Kill(null, null); break;
                    case "recruit":
                        {
                            var p = PawnGenerator.GeneratePawn(DefDatabase<PawnKindDef>.GetNamed("Colonist"), Current.Game.factions.First(f => !f.isPlayer));
                            GenSpawn.Spawn(p, Find.CurrentMap.Center, Find.CurrentMap);
                            RecruitUtility.Recruit(p, Faction.OfPlayer, Find.CurrentMap.mapPawns.FreeColonistsSpawned.First());
                            break;
                        }
                    case "save": Root.SaveGame(Path.Combine(GenFilePaths.SaveGamesFolderPath, arg + ".xml")); break;
                    case "load": Root.LoadGame(Path.Combine(GenFilePaths.SaveGamesFolderPath, arg + ".xml")); break;
                    case "status": break;
                    default: Console.WriteLine("unknown command"); continue;
                }
            }
            catch (Exception e) { Console.WriteLine("error: " + e.Message); }
            Print();
        }
    }

    static void Print()
    {
        Console.WriteLine("  windows: " + string.Join(", ", Find.WindowStack.Windows.Select(x => x.GetType().Name)));
        foreach (var m in Messages.live) Console.WriteLine("  message: " + m.text);
        Messages.Clear();
        // The game knows the mod only through its GameComponent; the album's records are read by name.
        var comp = Current.Game.components.FirstOrDefault(c => c.GetType().Name == "GameComponent_Photo");
        if (comp != null)
            foreach (var d in (System.Collections.IEnumerable)comp.GetType().GetProperty("Datas").GetValue(comp))
                Console.WriteLine("  photo: " + string.Join(" | ", new[] { "name", "desc", "time", "location" }.Select(f => d.GetType().GetField(f)?.GetValue(d))));
        var dir = GenFilePaths.ScreenshotFolderPath;
        if (Directory.Exists(dir)) Console.WriteLine("  files: " + string.Join(", ", Directory.GetFiles(dir).Select(Path.GetFileName)));
    }
}
