// Stand-in for the game's running state: the game and its components, the tick manager, maps,
// things and pawns, and the static entry points (Current, Find, Root) a host drives.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using RimWorld;
using RimWorld.Planet;
using Steamworks;
using UnityEngine;
using Verse.AI;

namespace Verse
{
    /// <summary>
    /// Current holds the one running Game and its ProgramState, and Find reaches into that game and
    /// into Root's window, screenshot and camera objects through it. Root.StartGame builds a game
    /// with a player faction and a hostile faction, fills its components, and generates one map on
    /// a new world tile. It then spawns the colonists in a row from the map centre and sets the
    /// state to Playing. Frame and Tick advance the game only when the host calls them. LoadGame
    /// keeps the old game's maps, factions and tick manager and rebuilds the components from the
    /// file. A map's ListerThings.AllThings is the one list that spawning fills and that pawn lists
    /// and reference lookup read.
    /// </summary>
    public enum ProgramState { Entry, MapInitializing, Playing }

    public static class Current
    {
        public static ProgramState ProgramState = ProgramState.Entry;
        public static Game Game;
    }

    public abstract class GameComponent : IExposable
    {
        public virtual void GameComponentUpdate() { }
        public virtual void GameComponentTick() { }
        public virtual void ExposeData() { }
    }

    public class TickManager
    {
        public int ticksGame;
        public int gameStartAbsTick;
        public int TicksGame => ticksGame;
        public int TicksAbs => gameStartAbsTick + ticksGame;
    }

    public class Scenario
    {
        /// <summary>
        /// These are fixed text here; in the game, a scenario's name and description come from the
        /// scenario chosen for that game.
        /// </summary>
        public string name = "Crashlanded";
        public string description = "Three survivors wake in their pods on an unknown world.";
    }

    public class Game : IExposable
    {
        public List<GameComponent> components = new List<GameComponent>();
        public TickManager tickManager = new TickManager();
        public List<Map> maps = new List<Map>();
        public Map currentMap;
        public List<Faction> factions = new List<Faction>();
        public WorldGrid worldGrid = new WorldGrid();
        public Scenario scenario = new Scenario();
        public LetterStack letterStack = new LetterStack();
        public QuestManager questManager = new QuestManager();
        public HistoryEventsManager historyEventsManager = new HistoryEventsManager();
        public int nextThingID = 1;

        public Map CurrentMap { get => currentMap; set => currentMap = value; }

        /// <summary>Creates each GameComponent subclass the game doesn't hold yet, through its (Game) constructor.</summary>
        public void FillComponents()
        {
            foreach (var t in GenTypes.AllTypes.Where(t => typeof(GameComponent).IsAssignableFrom(t) && !t.IsAbstract))
                if (!components.Any(c => c.GetType() == t))
                    components.Add((GameComponent)Activator.CreateInstance(t, this));
        }

        public T GetComponent<T>() where T : GameComponent => components.OfType<T>().FirstOrDefault();

        public IEnumerable<ILoadReferenceable> AllReferenceables() =>
            factions.Cast<ILoadReferenceable>().Concat(maps.SelectMany(m => m.listerThings.AllThings));

        /// <summary>Saves the tick count and the components; maps, factions and things stay in memory.</summary>
        public void ExposeData()
        {
            Scribe_Values.Look(ref tickManager.ticksGame, "ticksGame");
            Scribe_Collections.Look(ref components, "components", LookMode.Deep, this);
        }
    }

    public static class Find
    {
        public static WindowStack WindowStack => Root.windowStack;
        public static ScreenshotModeHandler ScreenshotModeHandler => Root.screenshotModeHandler;
        public static CameraDriver CameraDriver => Root.cameraDriver;
        public static Game Game => Current.Game;
        public static Map CurrentMap => Current.Game?.currentMap;
        public static List<Map> Maps => Current.Game?.maps;
        public static TickManager TickManager => Current.Game?.tickManager;
        public static WorldGrid WorldGrid => Current.Game?.worldGrid;
        public static Scenario Scenario => Current.Game?.scenario;
        public static LetterStack LetterStack => Current.Game?.letterStack;
        public static QuestManager QuestManager => Current.Game?.questManager;
        public static HistoryEventsManager HistoryEventsManager => Current.Game?.historyEventsManager;
        public static GameComponent_Anomaly Anomaly => Current.Game?.GetComponent<GameComponent_Anomaly>();
        public static Map RandomPlayerHomeMap => Maps?.Where(m => m.IsPlayerHome).RandomElement();
    }

    /// <summary>
    /// The host's handle on the game loop: load mods, start/save/load a game, and step frames
    /// (windows drawn, components updated) and ticks (components and pawns ticked).
    /// </summary>
    public static class Root
    {
        /// <summary>
        /// In the game, Root is a Unity MonoBehaviour that Unity calls every frame to drive play;
        /// here the host calls Frame and Tick itself, and StartGame replaces these three objects.
        /// </summary>
        public static WindowStack windowStack = new WindowStack();
        public static ScreenshotModeHandler screenshotModeHandler = new ScreenshotModeHandler();
        public static CameraDriver cameraDriver = new CameraDriver();

        public static ModContentPack LoadMod(string rootDir) => LoadedModManager.LoadMod(rootDir);

        /// <summary>Starts a playing game: a player faction, a home map of the given biome and some colonists.</summary>
        public static Game StartGame(int colonists = 3, string biome = "TemperateForest", int mapSize = 100)
        {
            LoadedModManager.LoadCore();
            windowStack = new WindowStack();
            screenshotModeHandler = new ScreenshotModeHandler();
            cameraDriver = new CameraDriver();
            Messages.Clear();
            var game = new Game();
            Current.Game = game;
            Current.ProgramState = ProgramState.MapInitializing;
            game.tickManager.gameStartAbsTick = 300000;
            var player = new Faction { name = "New Arrivals", isPlayer = true, loadID = 0 };
            game.factions.Add(player);
            game.factions.Add(new Faction { name = "Raiders", hostileToPlayer = true, loadID = 1 });
            game.FillComponents();
            var tile = game.worldGrid.AddTile(new Tile { biome = DefDatabase<BiomeDef>.GetNamed(biome), longitude = 0f, latitude = 10f });
            var settlement = new Settlement { Name = "New Hope", Tile = tile, faction = player, mapGenerator = DefDatabase<MapGeneratorDef>.GetNamed("Base_Player") };
            var map = MapGenerator.GenerateMap(new IntVec3(mapSize, 1, mapSize), settlement, settlement.mapGenerator);
            for (int i = 0; i < colonists; i++)
                GenSpawn.Spawn(PawnGenerator.GeneratePawn(DefDatabase<PawnKindDef>.GetNamed("Colonist"), player), map.Center + new IntVec3(i, 0, 0), map);
            cameraDriver.JumpToCurrentMapLoc(map.Center);
            Current.ProgramState = ProgramState.Playing;
            return game;
        }

        /// <summary>One rendered frame: screenshot key, Steam callbacks, windows, then the game's per-frame update.</summary>
        public static void Frame(int count = 1)
        {
            for (int n = 0; n < count; n++)
            {
                Time.frameCount++;
                LongEventHandler.RunQueued();
                ScreenshotTaker.Update();
                SteamScreenshots.RunCallbacks();
                windowStack.WindowStackOnGUI();
                UIScript.EndFrame();
                if (ScreenFader.framesLeft > 0) ScreenFader.framesLeft--;
                if (Current.ProgramState == ProgramState.Playing && Current.Game != null)
                    foreach (var c in Current.Game.components.ToList()) c.GameComponentUpdate();
            }
        }

        /// <summary>Game ticks: the tick count, the pawns and the components' tick.</summary>
        public static void Tick(int count = 1)
        {
            var game = Current.Game;
            for (int n = 0; n < count; n++)
            {
                game.tickManager.ticksGame++;
                foreach (var p in game.maps.SelectMany(m => m.mapPawns.AllPawnsSpawned).ToList()) p.Tick();
                foreach (var c in game.components.ToList()) c.GameComponentTick();
            }
        }

        public static void SaveGame(string path) => Scribe.SaveFile(path, "savegame", Current.Game);

        /// <summary>Loads a saved game over the current world: its components are built anew from the file.</summary>
        public static Game LoadGame(string path)
        {
            var old = Current.Game;
            var game = new Game
            {
                maps = old.maps, currentMap = old.currentMap, factions = old.factions, worldGrid = old.worldGrid,
                scenario = old.scenario, tickManager = old.tickManager, nextThingID = old.nextThingID,
            };
            game.components = null;
            Current.Game = game;
            Current.ProgramState = ProgramState.MapInitializing;
            Scribe.LoadFile(path, game);
            game.components = game.components ?? new List<GameComponent>();
            game.FillComponents();
            Current.ProgramState = ProgramState.Playing;
            return game;
        }
    }

    public struct IntVec3 : IEquatable<IntVec3>
    {
        public int x, y, z;
        public IntVec3(int x, int y, int z) { this.x = x; this.y = y; this.z = z; }
        public static readonly IntVec3 Invalid = new IntVec3(-1000, -1000, -1000);
        public bool IsValid => y >= 0;
        public bool InBounds(Map map) => x >= 0 && z >= 0 && x < map.Size.x && z < map.Size.z;
        public static IntVec3 operator +(IntVec3 a, IntVec3 b) => new IntVec3(a.x + b.x, a.y + b.y, a.z + b.z);
        public static bool operator ==(IntVec3 a, IntVec3 b) => a.x == b.x && a.y == b.y && a.z == b.z;
        public static bool operator !=(IntVec3 a, IntVec3 b) => !(a == b);
        public bool Equals(IntVec3 o) => this == o;
        public override bool Equals(object o) => o is IntVec3 v && this == v;
        public override int GetHashCode() => (x * 397 + y) * 397 + z;
        public override string ToString() => $"({x}, {y}, {z})";
    }

    public class ListerThings
    {
        public readonly List<Thing> AllThings = new List<Thing>();
        public List<Thing> ThingsOfDef(ThingDef def) => AllThings.Where(t => t.def == def).ToList();
    }

    public class MapPawns
    {
        private readonly Map map;
        public MapPawns(Map map) { this.map = map; }
        public List<Pawn> AllPawnsSpawned => map.listerThings.AllThings.OfType<Pawn>().ToList();
        public List<Pawn> FreeColonistsSpawned => AllPawnsSpawned.Where(p => p.IsColonist && !p.Dead).ToList();
    }

    public class Area_Home
    {
        private readonly HashSet<IntVec3> cells = new HashSet<IntVec3>();
        public void Set(IntVec3 c, bool val = true) { if (val) cells.Add(c); else cells.Remove(c); }
        public int TrueCount => cells.Count;
        public IEnumerable<IntVec3> ActiveCells => cells;
    }

    public class AreaManager
    {
        public Area_Home Home = new Area_Home();
    }

    public class Map
    {
        public int uniqueID;
        public IntVec3 Size;
        public PlanetTile Tile;
        public MapParent Parent;
        public MapGeneratorDef generatorDef;
        public ListerThings listerThings = new ListerThings();
        public MapPawns mapPawns;
        public AreaManager areaManager = new AreaManager();
        /// <summary>Cells the player can't see.</summary>
        public HashSet<IntVec3> fogGrid = new HashSet<IntVec3>();
        public Map() { mapPawns = new MapPawns(this); }
        public IntVec3 Center => new IntVec3(Size.x / 2, 0, Size.z / 2);
        public BiomeDef Biome => Tile.Tile?.biome;
        public bool IsPlayerHome => Parent is Settlement s && s.Faction == Faction.OfPlayer;
        public override string ToString() => "Map-" + uniqueID;
    }

    public static class MapGenerator
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Map GenerateMap(IntVec3 mapSize, MapParent parent, MapGeneratorDef mapGenerator)
        {
            var game = Current.Game;
            var map = new Map { uniqueID = game.maps.Count, Size = mapSize, Tile = parent.Tile, Parent = parent, generatorDef = mapGenerator };
            parent.Map = map;
            game.maps.Add(map);
            if (game.currentMap == null) game.currentMap = map;
            return map;
        }
    }

    public static class GenSpawn
    {
        public static Thing Spawn(Thing thing, IntVec3 loc, Map map)
        {
            thing.Position = loc;
            thing.SpawnSetup(map, false);
            return thing;
        }
    }

    public static class ThingMaker
    {
        public static Thing MakeThing(ThingDef def)
        {
            var thing = (Thing)Activator.CreateInstance(def.thingClass ?? typeof(ThingWithComps));
            thing.def = def;
            thing.thingIDNumber = Current.Game.nextThingID++;
            (thing as ThingWithComps)?.InitializeComps();
            return thing;
        }
    }

    public class Thing : ILoadReferenceable
    {
        public ThingDef def;
        public int thingIDNumber;
        public int spawnedTick = -1;
        public IntVec3 Position;
        public Map Map;
        protected Faction factionInt;
        public bool everSeenByPlayer;
        public Precept StyleSourcePrecept;

        public bool Spawned => Map != null;
        public Faction Faction => factionInt;
        public virtual string Label => def?.label ?? def?.defName;

        public virtual void SpawnSetup(Map map, bool respawningAfterLoad)
        {
            Map = map;
            spawnedTick = Current.Game.tickManager.TicksGame;
            if (!map.listerThings.AllThings.Contains(this)) map.listerThings.AllThings.Add(this);
        }

        public virtual void DeSpawn()
        {
            Map?.listerThings.AllThings.Remove(this);
            Map = null;
        }

        public virtual void SetFaction(Faction newFaction, Pawn recruiter = null) => factionInt = newFaction;

        /// <summary>
        /// Here killing a thing only despawns it; in the game, Thing.Kill destroys the thing with
        /// the KillFinalize destroy mode.
        /// </summary>
        public virtual void Kill(DamageInfo? dinfo = null, Hediff exactCulprit = null) => DeSpawn();

        public bool Fogged() => Spawned && Map.fogGrid.Contains(Position);

        public bool HostileTo(Faction fac) => Faction != null && fac != null && Faction.HostileTo(fac);

        public virtual T TryGetComp<T>() where T : ThingComp => null;

        public string GetUniqueLoadID() => "Thing_" + thingIDNumber;
        public override string ToString() => Label;
    }

    public class ThingWithComps : Thing
    {
        public List<ThingComp> comps = new List<ThingComp>();

        public void InitializeComps()
        {
            foreach (var props in def.comps)
            {
                var comp = (ThingComp)Activator.CreateInstance(props.compClass);
                comp.parent = this;
                comps.Add(comp);
            }
        }

        public T GetComp<T>() where T : ThingComp => comps.OfType<T>().FirstOrDefault();
        public override T TryGetComp<T>() => GetComp<T>();
    }

    public class Building : ThingWithComps { }

    public class ThingComp
    {
        public ThingWithComps parent;
    }

    public class CompProperties
    {
        public Type compClass = typeof(ThingComp);
    }

    public class Corpse : ThingWithComps
    {
        public Pawn InnerPawn;
        public override string Label => "corpse of " + InnerPawn?.Label;
    }

    public struct DamageInfo
    {
        public float amount;
        public DamageInfo(float amount) { this.amount = amount; }
    }

    public class Hediff
    {
        public Pawn pawn;
        public virtual void PostAdd(DamageInfo? dinfo) { }
    }

    public class Pawn_HealthTracker
    {
        private readonly Pawn pawn;
        public List<Hediff> hediffs = new List<Hediff>();
        public Pawn_HealthTracker(Pawn pawn) { this.pawn = pawn; }
        public void AddHediff(Hediff hediff, DamageInfo? dinfo = null)
        {
            hediff.pawn = pawn;
            hediffs.Add(hediff);
            hediff.PostAdd(dinfo);
        }
    }

    public class Pawn : ThingWithComps
    {
        public PawnKindDef kindDef;
        public string Name;
        public bool Dead;
        public Corpse Corpse;
        public Pawn_RecordsTracker records = new Pawn_RecordsTracker();
        public Pawn_GeneTracker genes = new Pawn_GeneTracker();
        public Pawn_HealthTracker health;
        public MentalStateHandler mentalStateHandler;
        public Pawn_IdeoTracker ideo;
        public Pawn_RoyaltyTracker royalty;

        public Pawn()
        {
            health = new Pawn_HealthTracker(this);
            mentalStateHandler = new MentalStateHandler(this);
            ideo = new Pawn_IdeoTracker(this);
            royalty = new Pawn_RoyaltyTracker(this);
        }

        public RaceProperties RaceProps => def.race;
        public bool IsAnimal => RaceProps.animal;
        public bool IsColonist => Faction != null && Faction.IsPlayer && RaceProps.Humanlike;
        public override string Label => Name ?? kindDef?.label ?? base.Label;

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void SpawnSetup(Map map, bool respawningAfterLoad)
        {
            base.SpawnSetup(map, respawningAfterLoad);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void SetFaction(Faction newFaction, Pawn recruiter = null)
        {
            base.SetFaction(newFaction, recruiter);
        }

        /// <summary>Marks the pawn dead and leaves its corpse where it stood.</summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void Kill(DamageInfo? dinfo, Hediff exactCulprit = null)
        {
            if (Dead) return;
            Dead = true;
            Map map = Map;
            IntVec3 pos = Position;
            DeSpawn();
            Corpse = new Corpse { def = def, InnerPawn = this, thingIDNumber = Current.Game.nextThingID++ };
            if (map != null) GenSpawn.Spawn(Corpse, pos, map);
        }

        /// <summary>
        /// Here a pawn's tick only adds one tick of colonist time to its records; in the game, a
        /// pawn's tick also runs its needs, jobs, health and other trackers.
        /// </summary>
        public void Tick()
        {
            if (IsColonist) records.AddTo(RecordDefOf.TimeAsColonistOrColonyAnimal, 1f);
        }
    }

    public static class PawnGenerator
    {
        public static Pawn GeneratePawn(PawnKindDef kind, Faction faction = null)
        {
            var pawn = (Pawn)ThingMaker.MakeThing(kind.race);
            pawn.kindDef = kind;
            pawn.Name = kind.label + " " + pawn.thingIDNumber;
            pawn.SetFaction(faction);
            return pawn;
        }
    }

    public class LookTargets
    {
        public List<GlobalTargetInfo> targets = new List<GlobalTargetInfo>();
        public LookTargets(Thing t) { if (t != null) targets.Add(new GlobalTargetInfo(t)); }
        public LookTargets(IntVec3 c, Map map) { targets.Add(new GlobalTargetInfo(c, map)); }
        public static implicit operator LookTargets(Thing t) => new LookTargets(t);
        public bool IsValid => targets.Any(t => t.IsValid);
        public GlobalTargetInfo TryGetPrimaryTarget() => targets.FirstOrDefault(t => t.IsValid) ?? GlobalTargetInfo.Invalid;
    }

    /// <summary>
    /// The game names its quadrums Aprimay, Jugust, Septober and Decembary and also has an
    /// Undefined value; with the names used here, Label falls back to them whenever no translation
    /// key exists.
    /// </summary>
    public enum Quadrum { Quadrum1, Quadrum2, Quadrum3, Quadrum4 }

    public static class GenDate
    {
        public const int TicksPerDay = 60000;
        public const int DaysPerQuadrum = 15;
        public const int TicksPerQuadrum = TicksPerDay * DaysPerQuadrum;
        public const int TicksPerYear = TicksPerQuadrum * 4;
        public const int StartYear = 5500;

        /// <summary>Ticks shifted by the local time zone: one hour (1/24 day) per 15 degrees.</summary>
        private static long Local(long absTicks, float longitude) => absTicks + (long)Math.Round(longitude / 15f) * (TicksPerDay / 24);
        public static int Year(long absTicks, float longitude) => StartYear + (int)(Local(absTicks, longitude) / TicksPerYear);
        public static Quadrum Quadrum(long absTicks, float longitude) => (Quadrum)(Local(absTicks, longitude) / TicksPerQuadrum % 4);
        public static int DayOfQuadrum(long absTicks, float longitude) => (int)(Local(absTicks, longitude) / TicksPerDay % DaysPerQuadrum);
        public static string Label(this Quadrum q) => ("Quadrum" + ((int)q + 1)).CanTranslate() ? ("Quadrum" + ((int)q + 1)).Translate() : q.ToString();
    }
}
