// Stand-in for the game's sound, AI and lord namespaces: the few types the photo mod uses.
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using RimWorld;
using Verse;

namespace Verse.Sound
{
    public static class SoundStarter
    {
        /// <summary>Def names of the sounds played, in order.</summary>
        public static readonly List<string> played = new List<string>();
        public static void PlayOneShotOnCamera(this SoundDef soundDef, Map onlyThisMap = null) => played.Add(soundDef.defName);
    }
}

namespace Verse.AI
{
    public class MentalStateHandler
    {
        private readonly Pawn pawn;
        public MentalStateDef CurStateDef;
        public MentalStateHandler(Pawn pawn) { this.pawn = pawn; }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool TryStartMentalState(MentalStateDef stateDef, string reason = null, bool forced = false, bool forceWake = false, bool causedByMood = false)
        {
            if (pawn.Dead || CurStateDef != null) return false;
            CurStateDef = stateDef;
            return true;
        }
    }
}

namespace Verse.AI.Group
{
    public class LordJob
    {
        public Map Map;
    }
}
