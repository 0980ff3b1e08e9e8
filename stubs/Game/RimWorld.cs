// Stand-in for the game's RimWorld, RimWorld.Planet and RimWorld.QuestGen namespaces: the defs,
// game objects and the methods the photo mod hooks, each doing a small part of its work.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using RimWorld.Planet;
using UnityEngine;
using Verse;
using Verse.AI.Group;

namespace RimWorld
{
    public class ThingDef : Def
    {
        public Type thingClass;
        public RaceProperties race;
        public List<CompProperties> comps = new List<CompProperties>();
    }
    public class RaceProperties
    {
        public bool humanlike, animal;
        public bool Humanlike => humanlike;
    }
    public class PawnKindDef : Def { public ThingDef race; public float combatPower = -1f; }
    public class SoundDef : Def { public string sound; }
    public class BiomeDef : Def { }
    public class TileMutatorDef : Def { }
    public class LandmarkDef : Def { }
    public class MapGeneratorDef : Def { }
    public class MessageTypeDef : Def { }
    public class LetterDef : Def { }
    public class IncidentDef : Def
    {
        public Type workerClass = typeof(IncidentWorker);
        public string letterLabel, letterText;
        public LetterDef letterDef;
        /// <summary>
        /// Builds a new worker on every read and needs workerClass to have a constructor that takes
        /// the IncidentDef. The game instead keeps one worker per def, made without arguments, and
        /// sets its def field.
        /// </summary>
        public IncidentWorker Worker => (IncidentWorker)Activator.CreateInstance(workerClass, this);
    }
    public class MentalStateDef : Def { }
    public enum MentalBreakIntensity { None, Minor, Major, Extreme }
    public class MentalBreakDef : Def { public MentalStateDef mentalState; public MentalBreakIntensity intensity; }
    public class HistoryEventDef : Def { }
    public class QuestScriptDef : Def { }
    public class RoyalTitleDef : Def { public int seniority; }
    public class RecordDef : Def { }
    public class XenotypeDef : Def { }
    public class RitualOutcomeEffectDef : Def { }
    public class MainButtonDef : Def
    {
        public Type tabWindowClass;
        private MainTabWindow tabWindow;
        public MainTabWindow TabWindow => tabWindow ?? (tabWindow = (MainTabWindow)Activator.CreateInstance(tabWindowClass));
        /// <summary>What clicking the tab's button does: opens its window, or closes it when open.</summary>
        public void Toggle()
        {
            if (!Find.WindowStack.TryRemove(TabWindow)) Find.WindowStack.Add(TabWindow);
        }
    }

    [DefOf] public static class ThingDefOf { public static ThingDef Plant_TreeGauranlen, Plant_TreeAnima, PsychicEmanator, AncientToxVent, AncientSmokeVent; }
    [DefOf] public static class BiomeDefOf { public static BiomeDef IceSheet, Space, Glowforest, Scarlands; }
    [DefOf] public static class MapGeneratorDefOf { public static MapGeneratorDef Mechhive; }
    [DefOf] public static class RecordDefOf { public static RecordDef TimeAsColonistOrColonyAnimal; }
    [DefOf] public static class MessageTypeDefOf { public static MessageTypeDef RejectInput, SilentInput, PositiveEvent; }

    public enum MainTabWindowAnchor { Left, Right }

    public abstract class MainTabWindow : Window
    {
        public virtual Vector2 RequestedTabSize => new Vector2(1010f, 684f);
        public virtual MainTabWindowAnchor Anchor => MainTabWindowAnchor.Left;
        public override Vector2 InitialSize => RequestedTabSize;
    }

    public class Faction : ILoadReferenceable
    {
        public string name;
        public bool isPlayer, hostileToPlayer;
        public int loadID;
        public bool IsPlayer => isPlayer;
        public static Faction OfPlayer => Current.Game?.factions.FirstOrDefault(f => f.isPlayer);
        /// <summary>
        /// Hostility here exists only between the player and another faction, set by
        /// hostileToPlayer, so two non-player factions are never hostile. A null other throws here,
        /// while the game returns false for null and reads the relation between any two factions.
        /// </summary>
        public bool HostileTo(Faction other) =>
            other != this && (other.isPlayer ? hostileToPlayer : isPlayer && other.hostileToPlayer);
        public string GetUniqueLoadID() => "Faction_" + loadID;
        public override string ToString() => name;
    }

    public class Ideo { public string name; }
    public class Precept { }
    public class Precept_Relic : Precept { }

    public class Pawn_RecordsTracker
    {
        private readonly Dictionary<RecordDef, float> records = new Dictionary<RecordDef, float>();
        public void AddTo(RecordDef def, float value) => records[def] = GetValue(def) + value;
        public float GetValue(RecordDef def) => def != null && records.TryGetValue(def, out float v) ? v : 0f;
        public int GetAsInt(RecordDef def) => Mathf.RoundToInt(GetValue(def));
    }

    public class Pawn_GeneTracker
    {
        public XenotypeDef Xenotype;
        public void SetXenotype(XenotypeDef xenotype) => Xenotype = xenotype;
    }

    public class Pawn_IdeoTracker
    {
        private readonly Pawn pawn;
        private Ideo ideo;
        public Pawn_IdeoTracker(Pawn pawn) { this.pawn = pawn; }
        public Ideo Ideo => ideo;

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void SetIdeo(Ideo ideo) => this.ideo = ideo;
    }

    public class Pawn_RoyaltyTracker
    {
        private readonly Pawn pawn;
        public readonly Dictionary<Faction, RoyalTitleDef> titles = new Dictionary<Faction, RoyalTitleDef>();
        public Pawn_RoyaltyTracker(Pawn pawn) { this.pawn = pawn; }

        /// <summary>Grants updateTo when it ranks above the pawn's current title of that faction.</summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool TryUpdateTitle(Faction faction, bool sendLetter = true, RoyalTitleDef updateTo = null)
        {
            titles.TryGetValue(faction, out var current);
            if (updateTo == null || (current != null && current.seniority >= updateTo.seniority)) return false;
            SetTitle(faction, updateTo, true, false, sendLetter);
            return true;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void SetTitle(Faction faction, RoyalTitleDef title, bool grantRewards, bool rewardsOnlyForNewestTitle = false, bool sendLetter = true)
        {
            // Only stores the title: grantRewards, rewardsOnlyForNewestTitle and sendLetter are
            // ignored. Unlike the game, no rewards are given and no letter is sent.
            titles[faction] = title;
        }
    }

    public class Hediff_Mechlink : Hediff
    {
        public bool linked;
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void PostAdd(DamageInfo? dinfo) { linked = true; }
    }

    public enum QualityCategory { Awful, Poor, Normal, Good, Excellent, Masterwork, Legendary }

    public class CompQuality : ThingComp
    {
        public QualityCategory Quality { get; private set; } = QualityCategory.Normal;
        public void SetQuality(QualityCategory q) => Quality = q;
    }

    public class CompPowerTrader : ThingComp
    {
        private bool powerOnInt;
        public bool PowerOn
        {
            get => powerOnInt;
            // Only stores the value. The game's setter also signals the change to the parent's
            // comps and plays the power-on or power-off sound.
            [MethodImpl(MethodImplOptions.NoInlining)]
            set => powerOnInt = value;
        }
    }

    public class CompHoldingPlatformTarget : ThingComp
    {
        public Thing heldPlatform;
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Notify_HeldOnPlatform(Thing platform) => heldPlatform = platform;
    }

    public class CompTreeConnection : ThingComp
    {
        public Pawn ConnectedPawn;
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void ConnectToPawn(Pawn pawn, float ritualQuality = 0.5f) => ConnectedPawn = pawn;
    }

    public class CompBladelinkWeapon : ThingComp
    {
        public Pawn CodedPawn;
        /// <summary>
        /// Only records the first pawn to equip the weapon. The game's version also bonds that pawn
        /// to the weapon.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Notify_Equipped(Pawn pawn) => CodedPawn = CodedPawn ?? pawn;
    }

    public class CompCerebrexCore : ThingComp
    {
        public bool deactivated;
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void DeactivateCore(Pawn pawn) => deactivated = true;
    }

    public class Building_VoidMonolith : Building
    {
        /// <summary>Raises the anomaly level by one, up to 2.</summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Activate(Pawn pawn)
        {
            var anomaly = Find.Anomaly;
            if (anomaly != null && anomaly.Level < 2) anomaly.Level++;
        }
    }

    public class GameComponent_Anomaly : GameComponent
    {
        public int Level;
        public Building_VoidMonolith monolith;
        public GameComponent_Anomaly(Game game) { }
        public override void ExposeData() => Scribe_Values.Look(ref Level, "level");
    }

    public class UnnaturalCorpseTracker
    {
        public Pawn Haunted;
        public bool awoken;
        public UnnaturalCorpseTracker(Pawn haunted) { Haunted = haunted; }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Notify_AwokenAttackStarting() => awoken = true;
    }

    public class Letter
    {
        public LetterDef def;
        public TaggedString label, text;
        public LookTargets lookTargets;
    }

    public class DiaOption
    {
        private string text;
        public Action action;
        public DiaOption(string text) { this.text = text; }
        public void Choose() => action?.Invoke();
        public override string ToString() => text;
    }

    public abstract class ChoiceLetter : Letter
    {
        public abstract IEnumerable<DiaOption> Choices { get; }
    }

    public class ChoiceLetter_BabyBirth : ChoiceLetter
    {
        public override IEnumerable<DiaOption> Choices => new List<DiaOption> { new DiaOption("OK") };
    }

    public class ChoiceLetter_RansomDemand : ChoiceLetter
    {
        public Pawn kidnapped;
        public Faction faction;
        public bool paid;
        public override IEnumerable<DiaOption> Choices
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                var accept = new DiaOption("RansomDemand_Accept".Translate()) { action = () => { paid = true; kidnapped?.SetFaction(Faction.OfPlayer); } };
                return new List<DiaOption> { accept, new DiaOption("Reject") };
            }
        }
    }

    public class LetterStack
    {
        public readonly List<Letter> letters = new List<Letter>();
        /// <summary>
        /// delayTicks and playSound are ignored, so the letter is added at once and silently. The
        /// game can hold a letter back for delayTicks and plays an arrival sound.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void ReceiveLetter(Letter let, string debugInfo = null, int delayTicks = 0, bool playSound = true) => letters.Add(let);
    }

    public class IncidentParms
    {
        public Map target;
        public float points;
    }

    public class IncidentWorker
    {
        public IncidentDef def;
        public IncidentWorker(IncidentDef def) { this.def = def; }

        /// <summary>Runs the incident on the target map: here, only its letter is sent.</summary>
        public bool TryExecute(IncidentParms parms)
        {
            var map = parms.target ?? Find.CurrentMap;
            SendIncidentLetter(def.letterLabel ?? def.label, def.letterText ?? def.description, def.letterDef, parms, new LookTargets(map.Center, map), def);
            return true;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void SendIncidentLetter(TaggedString baseLetterLabel, TaggedString baseLetterText, LetterDef baseLetterDef, IncidentParms parms, LookTargets lookTargets, IncidentDef def, params NamedArgument[] textArgs)
        {
            Find.LetterStack.ReceiveLetter(new Letter { def = baseLetterDef, label = baseLetterLabel, text = baseLetterText.RawText.Translate(textArgs), lookTargets = lookTargets });
        }
    }

    public class Quest
    {
        public QuestScriptDef root;
        public List<GlobalTargetInfo> lookTargets = new List<GlobalTargetInfo>();
        public List<QuestPart> parts = new List<QuestPart>();
        public IEnumerable<GlobalTargetInfo> QuestLookTargets => lookTargets;
        public void AddPart(QuestPart part) { part.quest = this; parts.Add(part); }
    }

    public class QuestPart { public Quest quest; }

    public class QuestPart_Delay : QuestPart
    {
        public int delayTicks;
        public bool finished;
        public void QuestPartTick()
        {
            if (!finished && --delayTicks <= 0) DelayFinished();
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public virtual void DelayFinished() => finished = true;
    }

    public class QuestPart_ShuttleDelay : QuestPart_Delay
    {
        public List<Pawn> lodgers = new List<Pawn>();
    }

    public class QuestPart_NewColony : QuestPart
    {
        public bool moved;
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void InitMoveColony() => moved = true;
    }

    public class QuestManager
    {
        public readonly List<Quest> quests = new List<Quest>();
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Add(Quest quest) => quests.Add(quest);
    }

    public static class HistoryEventArgsNames { public const string Doer = "DOER"; }

    public class SignalArgs
    {
        private readonly NamedArgument[] args;
        public SignalArgs(NamedArgument[] args) { this.args = args ?? new NamedArgument[0]; }
        public bool TryGetArg<T>(string name, out T arg)
        {
            foreach (var a in args)
                if (a.label == name && a.arg is T t) { arg = t; return true; }
            arg = default;
            return false;
        }
    }

    public struct HistoryEvent
    {
        public HistoryEventDef def;
        public SignalArgs args;
        public HistoryEvent(HistoryEventDef def, params NamedArgument[] args) { this.def = def; this.args = new SignalArgs(args); }
    }

    public class HistoryEventsManager
    {
        public readonly Dictionary<HistoryEventDef, int> counts = new Dictionary<HistoryEventDef, int>();
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void RecordEvent(HistoryEvent historyEvent, bool canApplySelfTookThoughts = true)
        {
            counts.TryGetValue(historyEvent.def, out int n);
            counts[historyEvent.def] = n + 1;
        }
    }

    public class LordJob_Ritual : LordJob
    {
        public IntVec3 Spot;
        public LookTargets selectedTarget;
        /// <summary>How well the ritual went, 0 to 1, before progress is counted.</summary>
        public float quality = 1f;
    }

    public class RitualOutcomeEffectWorker
    {
        public RitualOutcomeEffectDef def;
        public bool applied;
        public virtual void Apply(float progress, Dictionary<Pawn, int> totalPresence, LordJob_Ritual jobRitual) => applied = true;
    }

    public class RitualOutcomeEffectWorker_FromQuality : RitualOutcomeEffectWorker
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        public virtual float GetQuality(LordJob_Ritual jobRitual, float progress) => Mathf.Clamp01(progress) * jobRitual.quality;
    }

    public class RitualOutcomeEffectWorker_GravshipLaunch : RitualOutcomeEffectWorker
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void Apply(float progress, Dictionary<Pawn, int> totalPresence, LordJob_Ritual jobRitual) => applied = progress >= 1f;
    }

    /// <summary>
    /// Nothing counts down here: InitiateCountdown only stores the root, and CountdownEnded must be
    /// called by the host. The game runs the countdown itself and ends it after a delay.
    /// </summary>
    public static class ShipCountdown
    {
        public static Building shipRoot;
        public static bool launched;
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void InitiateCountdown(Building launchingShipRoot) => shipRoot = launchingShipRoot;
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void CountdownEnded() { launched = shipRoot != null; shipRoot = null; }
    }

    public static class ArchonexusCountdown
    {
        public static bool ended;
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void EndGame() => ended = true;
    }

    public static class RecruitUtility
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Recruit(Pawn pawn, Faction faction, Pawn recruiter = null) => pawn.SetFaction(faction, recruiter);
    }

    public static class ResurrectionUtility
    {
        /// <summary>Brings a dead pawn back where its corpse lies.</summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool TryResurrect(Pawn pawn)
        {
            if (!pawn.Dead) return false;
            pawn.Dead = false;
            var corpse = pawn.Corpse;
            pawn.Corpse = null;
            if (corpse?.Map != null)
            {
                var map = corpse.Map;
                corpse.DeSpawn();
                GenSpawn.Spawn(pawn, corpse.Position, map);
            }
            return true;
        }
    }

    public static class QualityUtility
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void SendCraftNotification(Thing thing, Pawn worker)
        {
            var q = thing.TryGetComp<CompQuality>();
            if (q != null && q.Quality >= QualityCategory.Masterwork)
                Messages.Message($"{worker?.Label} made {q.Quality} {thing.Label}", new LookTargets(thing), MessageTypeDefOf.PositiveEvent);
        }
    }

    /// <summary>
    /// CheckSurgeryFail only rolls and returns the result, so a failed surgery harms no one here.
    /// In the game a failure can injure or kill the patient.
    /// </summary>
    public class Recipe_Surgery
    {
        /// <summary>Fails when a roll is above the surgeon's success chance.</summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool CheckSurgeryFail(Pawn surgeon, Pawn patient, float successChance) => Rand.Value > successChance;
    }

    public static class ThingStyleHelper
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void SetEverSeenByPlayer(this Thing thing, bool everSeenByPlayer) => thing.everSeenByPlayer = everSeenByPlayer;
    }
}

namespace RimWorld.QuestGen
{
    public class QuestPart_MetalHell : QuestPart
    {
        public Pawn skipped;
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void GenerateMetalHellAndSkipPawn(Pawn pawn) { skipped = pawn; pawn?.DeSpawn(); }
    }
}

namespace RimWorld.Planet
{
    public class Landmark { public LandmarkDef def; }

    public class Tile
    {
        public BiomeDef biome;
        public Landmark Landmark;
        public List<TileMutatorDef> Mutators = new List<TileMutatorDef>();
        public float longitude, latitude;
    }

    public struct PlanetTile
    {
        public int tileId;
        public PlanetTile(int id) { tileId = id; }
        public Tile Tile => Find.WorldGrid?[this];
        public override string ToString() => tileId.ToString();
    }

    public class WorldGrid
    {
        private readonly List<Tile> tiles = new List<Tile>();
        public Tile this[PlanetTile t] => t.tileId >= 0 && t.tileId < tiles.Count ? tiles[t.tileId] : null;
        public PlanetTile AddTile(Tile tile) { tiles.Add(tile); return new PlanetTile(tiles.Count - 1); }
        public Vector2 LongLatOf(PlanetTile t) => this[t] is Tile tile ? new Vector2(tile.longitude, tile.latitude) : default;
    }

    public class MapParent
    {
        public PlanetTile Tile;
        public Map Map;
        public Faction faction;
        public MapGeneratorDef mapGenerator;
        public Faction Faction => faction;
        public MapGeneratorDef MapGeneratorDef => mapGenerator;
    }

    public class Settlement : MapParent
    {
        public string Name;
    }

    /// <summary>
    /// This is a class here, where the game's GlobalTargetInfo is a struct. A variable of it can
    /// therefore be null, and == compares references rather than the target.
    /// </summary>
    public class GlobalTargetInfo
    {
        public static readonly GlobalTargetInfo Invalid = new GlobalTargetInfo(IntVec3.Invalid, null);
        private readonly Thing thing;
        private readonly IntVec3 cell;
        private readonly Map map;
        public GlobalTargetInfo(Thing thing) { this.thing = thing; cell = IntVec3.Invalid; }
        public GlobalTargetInfo(IntVec3 cell, Map map) { this.cell = cell; this.map = map; }
        public Thing Thing => thing;
        public Pawn Pawn => thing as Pawn;
        public IntVec3 Cell => thing != null ? thing.Position : cell;
        public Map Map => thing != null ? thing.Map : map;
        public bool IsValid => thing != null || cell.IsValid;
        public override string ToString() => thing != null ? thing.Label : cell + " " + map;
    }
}
