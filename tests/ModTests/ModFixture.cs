// Shared setup for the mod's tests: loads the mod from src/Mod once per run, as the game does,
// with the game's user data (settings, screenshots) in a fresh temporary folder, and starts games.
using System;
using System.IO;
using Verse;

namespace ModTests
{
    public static class ModFixture
    {
        private static ModContentPack pack;

        public static string ModDir
        {
            get
            {
                var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
                while (dir != null && !Directory.Exists(Path.Combine(dir.FullName, "src", "Mod", "Defs"))) dir = dir.Parent;
                return Path.Combine(dir.FullName, "src", "Mod");
            }
        }

        public static ModContentPack LoadMod()
        {
            if (pack != null) return pack;
            // The mod's and Harmony's assemblies are already referenced; the loader reuses them.
            _ = typeof(Photo.PhotoMod).Assembly;
            _ = typeof(HarmonyLib.Harmony).Assembly;
            GenFilePaths.SaveDataFolderPath = Path.Combine(Path.GetTempPath(), "ModTests-" + Guid.NewGuid().ToString("N"));
            pack = Root.LoadMod(ModDir);
            return pack;
        }

        /// <summary>A new playing game with a home map and colonists; windows, messages and screenshots start empty.</summary>
        public static Game StartGame(int colonists = 3)
        {
            LoadMod();
            if (Directory.Exists(GenFilePaths.ScreenshotFolderPath)) Directory.Delete(GenFilePaths.ScreenshotFolderPath, true);
            return Root.StartGame(colonists);
        }
    }
}
