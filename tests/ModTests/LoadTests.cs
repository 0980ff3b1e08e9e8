/*
 * Loads the mod through the shared fixture, checks its settings object, an error-free log and its
 * postfix on Pawn.Kill, then starts a game and checks that a colonist's death sets the first-death
 * photo mark.
 */
using System.Linq;
using HarmonyLib;
using NUnit.Framework;
using Photo;
using Verse;

namespace ModTests
{
    public class LoadTests
    {
        [Test]
        public void ModLoadsPatchesAndStartsWithTheGame()
        {
            ModFixture.LoadMod();
            Assert.That(LoadedModManager.ModHandles.OfType<PhotoMod>().Single().GetSettings<PhotoSettings>(), Is.SameAs(PhotoMod.Settings));
            // Only log lines starting with "Error" fail the test; other lines are allowed.
            Assert.That(Log.lines.Where(l => l.StartsWith("Error")), Is.Empty);
            var kill = AccessTools.Method(typeof(Pawn), "Kill");
            Assert.That(Harmony.GetPatchInfo(kill).Postfixes.Select(p => p.owner), Has.Member("Photo_Patch"));

            var game = ModFixture.StartGame();
            // The static Instance must be the very component object of this game, not just one of
            // the same type.
            Assert.That(GameComponent_Photo.Instance, Is.SameAs(game.GetComponent<GameComponent_Photo>()));
            // The patch runs: a colonist's death is marked for an event photo.
            Find.CurrentMap.mapPawns.FreeColonistsSpawned[0].Kill(null);
            Assert.That(GameComponent_Photo.Instance.HasAutoTakePhotoMark("AutoEvent.FirstColonistDeath"), Is.True);
        }
    }
}
