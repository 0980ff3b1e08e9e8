// One test per job of the photo mod, driven as the game drives it, then rules the jobs rest on.
using System.IO;
using System.Linq;
using NUnit.Framework;
using Photo;
using RimWorld;
using RimWorld.Planet;
using UnityEngine;
using Verse;
using Verse.Sound;

namespace ModTests
{
    /// <summary>
    /// Each test starts from a fresh game built by ModFixture, with the colony photo interval at
    /// zero and the saved-to-path message on. It drives the mod only through UIScript input, ticks
    /// and frames, then checks the component's records and marks, the messages, the open windows
    /// and the files in the screenshot folder.
    /// </summary>
    public class JobTests
    {
        /// <summary>
        /// Draws only the mod's settings contents, without the title or the write on close of
        /// Dialog_ModSettings, so the test writes the settings itself before reading them back.
        /// </summary>
        class SettingsPage : Window
        {
            public override void DoWindowContents(Rect inRect) => LoadedModManager.ModHandles.OfType<PhotoMod>().Single().DoSettingsWindowContents(inRect);
        }

        static GameComponent_Photo Comp => GameComponent_Photo.Instance;
        static bool DialogOpen => Find.WindowStack.IsOpen(typeof(Dialog_TakePhotoMeta));

        [SetUp]
        public void Start()
        {
            ModFixture.StartGame();
            // An interval of zero keeps colony photos off, so each test sees only the photos it
            // causes.
            PhotoMod.Settings.colonyPhotoIntervalDays = 0f;
            PhotoMod.Settings.showSavedToPathMessage = true;
            Root.Frame(2);
        }

        [Test]
        public void SettingsPageChangesAndSavesSettings()
        {
            Find.WindowStack.Add(new SettingsPage());
            // The checkbox is matched by its translated label and the slider by drawing order:
            // index 1 is the page's second slider, which the assertions below show is the event
            // photo zoom.
            UIScript.Toggle("Photo.Settings.ShowSavedToPathMessage".Translate());
            UIScript.SetSlider(8f, 1);
            Root.Frame();
            Assert.That(PhotoMod.Settings.showSavedToPathMessage, Is.False);
            Assert.That(PhotoMod.Settings.eventPhotoZoom, Is.EqualTo(8f));
            PhotoMod.Settings.Write();
            // Loading the written file into a fresh PhotoSettings shows both values reached the
            // disk, not only the live settings object.
            var read = new PhotoSettings();
            Scribe.LoadFile(LoadedModManager.ModHandles.OfType<PhotoMod>().Single().SettingsFilePath(typeof(PhotoSettings)), read);
            Assert.That(read.eventPhotoZoom, Is.EqualTo(8f));
            Assert.That(read.showSavedToPathMessage, Is.False);
        }

        [Test]
        public void ScreenshotKeyOpensNamingDialogOnceAndConfirmKeepsPhoto()
        {
            UIScript.PressScreenshotKey();
            Root.Frame(2);
            Assert.That(DialogOpen, Is.True);
            // An all-space name is refused and the dialog stays.
            UIScript.Type("   ");
            UIScript.Click("Confirm".Translate());
            Root.Frame();
            Assert.That(Messages.live.Select(m => m.text), Has.Member("EmptyName".Translate().ToString()));
            Assert.That(DialogOpen, Is.True);
            // The name and the Confirm click go in separate frames, so the field holds "Harvest"
            // before Confirm is handled whatever order the dialog draws them in.
            UIScript.Type("Harvest");
            Root.Frame();
            UIScript.Click("Confirm".Translate());
            Root.Frame(3);
            Assert.That(DialogOpen, Is.False);
            Assert.That(Comp.Datas.Single().name, Is.EqualTo("Harvest"));
            Assert.That(Comp.Datas.Single().location, Is.EqualTo("New Hope"));
            // The shutter sound is the last one played, and the file is the confirmed name plus
            // .png in the screenshot folder.
            Assert.That(SoundStarter.played.Last(), Is.EqualTo("AM_Sound"));
            Assert.That(File.Exists(Path.Combine(GenFilePaths.ScreenshotFolderPath, "Harvest.png")), Is.True);
        }

        [Test]
        public void AlbumOpensOnLastPhotoSkipsGoneFilesAndDeletes()
        {
            // Three photos are taken directly; the middle one's file is then deleted so the album
            // has one record whose file is gone.
            Comp.TakePhoto("one", "");
            Comp.TakePhoto("two", "");
            Comp.TakePhoto("three", "");
            File.Delete(Path.Combine(GenFilePaths.ScreenshotFolderPath, "two.png"));
            Root.Frame(12);
            var tab = DefDatabase<MainButtonDef>.AllDefsListForReading.Single(d => d.tabWindowClass == typeof(MainTabWindow_PhotoAlbum));
            tab.Toggle();
            var album = (MainTabWindow_PhotoAlbum)Find.WindowStack.Top;
            // The album opens on the newest record. In the next frame "one" appears among the
            // drawn entries but no label for "two" does.
            Assert.That(album.curData.name, Is.EqualTo("three"));
            UIScript.drawn.Clear();
            Root.Frame();
            Assert.That(UIScript.drawn, Has.Some.Contains("one").And.None.EqualTo("Label: two"));
            // Delete removes the shown record "three" and leaves "two" in the list, even though
            // its file is gone.
            UIScript.Click("DeletePhoto".Translate());
            Root.Frame(2);
            Assert.That(Comp.Datas.Select(d => d.name), Is.EqualTo(new[] { "one", "two" }));
        }

        [Test]
        public void EventPhotoIsTakenOncePerKeyWithoutDialog()
        {
            // Recruiting a pawn from a non-player faction into the colony is the first recruited
            // colonist event.
            var p = PawnGenerator.GeneratePawn(DefDatabase<PawnKindDef>.GetNamed("Colonist"), Current.Game.factions.First(f => !f.isPlayer));
            GenSpawn.Spawn(p, Find.CurrentMap.Center, Find.CurrentMap);
            RecruitUtility.Recruit(p, Faction.OfPlayer, Find.CurrentMap.mapPawns.FreeColonistsSpawned.First());
            // No photo exists after four frames but one does after seven, so the automatic shot
            // comes some frames after the event rather than at once.
            Root.Frame(4);
            Assert.That(Comp.Datas, Is.Empty);
            Root.Frame(3);
            Assert.That(Comp.Datas.Single().name, Is.EqualTo("Photo.AutoEvent.FirstRecruitedColonist".Translate().ToString()));
            Assert.That(Comp.Datas.Single().desc, Does.Contain(p.Label));
            Assert.That(DialogOpen, Is.False);
            // The same event key queues no second photo.
            Assert.That(Comp.TryQueueAutoEventPhoto("AutoEvent.FirstRecruitedColonist", "Photo.AutoEvent.FirstRecruitedColonist", new LookTargets(p)), Is.False);
            // Without look targets (dev mode logging them), the given pawn is the one described.
            Prefs.DevMode = true;
            Assert.That(Comp.TryQueueAutoEventPhoto("AutoEvent.Y", "Photo.AutoEvent.FirstRecruitedColonist", null, true, p), Is.True);
            Prefs.DevMode = false;
            Root.Frame(6);
            Assert.That(Comp.Datas.Last().desc, Does.Contain(p.Label));
            // The automatic photo does not eat the next key shot's dialog.
            UIScript.PressScreenshotKey();
            Root.Frame(2);
            Assert.That(DialogOpen, Is.True);
        }

        [Test]
        public void ColonyPhotoTakenWhenIntervalComesAndNoneAtZero()
        {
            // With the interval at zero, two days of ticks bring no photo; at an interval of one
            // day, 60000 ticks bring exactly one, named after the colony.
            Root.Tick(120000);
            Root.Frame(3);
            Assert.That(Comp.Datas, Is.Empty);
            PhotoMod.Settings.colonyPhotoIntervalDays = 1f;
            Root.Frame();
            Root.Tick(60000);
            Root.Frame(3);
            Assert.That(Comp.Datas.Single().name, Does.StartWith("New Hope"));
            // The camera cuts to the spot, so the next frame's shot shows it.
            Assert.That(CameraJumper.lastMode, Is.EqualTo(CameraJumper.MovementMode.Cut));
        }

        [Test]
        public void LavaCraterMapIsPhotographedUnderItsOwnName()
        {
            // With the frozen ruins mark already set, the single record after the map is generated
            // must carry the lava crater's name.
            Comp.TryAddAutoTakePhotoMark("Photo.AutoEvent.FirstReachedFrozenRuins");
            // A new world tile with the lava crater landmark gets a player settlement map
            // generated on it.
            var tile = Find.WorldGrid.AddTile(new Tile { biome = DefDatabase<BiomeDef>.GetNamed("TemperateForest"), Landmark = new Landmark { def = MADefOf.LavaCrater } });
            MapGenerator.GenerateMap(new IntVec3(50, 1, 50), new Settlement { Tile = tile, faction = Faction.OfPlayer }, DefDatabase<MapGeneratorDef>.GetNamed("Base_Player"));
            Root.Frame(6);
            Assert.That(Comp.Datas.Single().name, Is.EqualTo("Photo.AutoEvent.FirstReachedLavaCrater".Translate().ToString()));
        }

        [Test]
        public void PromotionToCountIsPhotographedButNotALowerOrRemovedTitle()
        {
            var pawn = Find.CurrentMap.mapPawns.FreeColonistsSpawned[0];
            var empire = Current.Game.factions[1];
            // Gaining Praetor and then losing every title must not set the Count mark; only the
            // later Count title does.
            pawn.royalty.SetTitle(empire, DefDatabase<RoyalTitleDef>.GetNamed("Praetor"), false);
            pawn.royalty.SetTitle(empire, null, false);
            Assert.That(Comp.HasAutoTakePhotoMark("AutoEvent.FirstPromotedToCount"), Is.False);
            pawn.royalty.SetTitle(empire, DefDatabase<RoyalTitleDef>.GetNamed("Count"), false);
            Root.Frame(6);
            Assert.That(Comp.Datas.Single().name, Is.EqualTo("Photo.AutoEvent.FirstPromotedToCount".Translate().ToString()));
        }

        [Test]
        public void SaveAndLoadKeepRecordsAndMarksAndPruneGoneFiles()
        {
            // gone.png is deleted before saving, so after loading only "kept" remains, while the
            // mark AutoEvent.X survives the save and load.
            Comp.TakePhoto("kept", "d");
            Comp.TakePhoto("gone", "d");
            Comp.TryAddAutoTakePhotoMark("AutoEvent.X");
            File.Delete(Path.Combine(GenFilePaths.ScreenshotFolderPath, "gone.png"));
            string path = Path.Combine(GenFilePaths.SaveGamesFolderPath, "t.xml");
            Root.SaveGame(path);
            Root.LoadGame(path);
            Assert.That(Comp.Datas.Select(d => d.name), Is.EqualTo(new[] { "kept" }));
            Assert.That(Comp.HasAutoTakePhotoMark("AutoEvent.X"), Is.True);
        }
    }
}
