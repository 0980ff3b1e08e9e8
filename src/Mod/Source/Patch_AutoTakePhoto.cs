/*
 * Hooks many game methods through Harmony prefixes and postfixes and turns selected moments into
 * queued commemorative screenshots: incident letters, quests, kills, map generation, rituals,
 * taming, ideology changes and power switches. Every hook first filters on Current.ProgramState
 * being Playing and on conditions tied to its event, such as def names, factions, quality or level
 * changes. It then builds LookTargets pointing at the pawn, thing or map cell to frame. Most paths
 * go through TryQueueIfMissing, which asks the shared GameComponent_Photo whether the milestone's
 * mark key is already recorded and skips it if so. Several patches pass a value from prefix to
 * postfix through Harmony's __state so they react to a change rather than to a plain call.
 */
using HarmonyLib;
using RimWorld;
using RimWorld.Planet;
using System;
using System.Collections.Generic;
using UnityEngine;
using Verse;
using Verse.AI.Group;

namespace Photo;

/// <summary>
/// The class-level attribute marks this type as a patch container, while each method's own
/// attribute names the game method it hooks.
/// </summary>
[HarmonyPatch]
public static class Patch_AutoTakePhoto
{
    /// <summary>
    /// 3,600,000 ticks. Pawn_Kill_Postfix compares a colonist's time-as-colonist record against
    /// this to decide whether the death counts as an old colonist's.
    /// </summary>
    private const int OneYearTicks = GenDate.TicksPerYear;

    /// <summary>
    /// Reads the static instance on every access instead of caching it, so hooks always see the
    /// currently loaded game's component. Every caller treats null as "do nothing".
    /// </summary>
    private static GameComponent_Photo? Component => GameComponent_Photo.Instance;

    /// <summary>
    /// Central gate: returns without queuing when there is no component or the mark key is already
    /// recorded. markKey is the deduplication key and eventLabelKey is passed on as the label key.
    /// The pawn argument is null here, so hooks that need a pawn attached call
    /// TryQueueAutoEventPhoto themselves.
    /// </summary>
    private static void TryQueueIfMissing(string markKey, string eventLabelKey, LookTargets? lookTargets)
    {
        GameComponent_Photo? component = Component;
        if (component == null || component.HasAutoTakePhotoMark(markKey))
        {
            return;
        }

        component.TryQueueAutoEventPhoto(markKey, eventLabelKey, lookTargets, true, null);
    }

    /// <summary>
    /// Records a mark without queuing any photo; does nothing when no component exists.
    /// </summary>
    private static void TryAddMark(string markKey)
    {
        Component?.TryAddAutoTakePhotoMark(markKey);
    }

    /// <summary>
    /// Comparing against true turns a missing component into "not marked" instead of a null bool.
    /// </summary>
    private static bool HasMark(string markKey)
    {
        return Component?.HasAutoTakePhotoMark(markKey) == true;
    }

    /// <summary>
    /// A null pawn, a pawn with no faction or a pawn of another faction all return false.
    /// </summary>
    private static bool IsPlayerPawn(Pawn pawn)
    {
        return pawn != null && pawn.Faction == Faction.OfPlayer;
    }

    /// <summary>
    /// Walks the quest's look targets in order and returns the first usable one. A valid entry
    /// holding a Thing is framed on that thing; a valid entry holding only a Map is framed on its
    /// cell. Example: [invalid, cell on map M, thing T] yields the cell on M, because that entry is
    /// reached first. If nothing qualifies, it falls back to the current map's center, or to
    /// IntVec3.Invalid with a null map when no map is open.
    /// </summary>
    private static LookTargets ResolveQuestTargets(Quest quest)
    {
        foreach (GlobalTargetInfo targetInfo in quest.QuestLookTargets)
        {
            if (!targetInfo.IsValid)
            {
                continue;
            }

            if (targetInfo.Thing != null)
            {
                return new LookTargets(targetInfo.Thing);
            }

            if (targetInfo.Map != null)
            {
                return new LookTargets(targetInfo.Cell, targetInfo.Map);
            }
        }

        return new LookTargets(Find.CurrentMap?.Center ?? IntVec3.Invalid, Find.CurrentMap);
    }

    /// <summary>
    /// Scans every MentalBreakDef for one that produces stateDef with Major or Extreme intensity. A
    /// state shared by a Minor and an Extreme break still returns true once the Extreme def is
    /// reached. A state that no break def produces returns false.
    /// </summary>
    private static bool IsMajorOrExtremeMentalBreak(MentalStateDef stateDef)
    {
        List<MentalBreakDef> breakDefs = DefDatabase<MentalBreakDef>.AllDefsListForReading;
        for (int i = 0; i < breakDefs.Count; i++)
        {
            MentalBreakDef def = breakDefs[i];
            if (def.mentalState == stateDef &&
                (def.intensity == MentalBreakIntensity.Major || def.intensity == MentalBreakIntensity.Extreme))
            {
                return true;
            }
        }

        return false;
    }

    /// <summary>
    /// Prefix, so it runs before the incident letter is posted. Maps a fixed set of incident def
    /// names to milestones and reuses the letter's own look targets. Unlisted names fall through
    /// the switch without effect, and a null def exits early.
    /// </summary>
    [HarmonyPatch(typeof(IncidentWorker), "SendIncidentLetter", new Type[]
    {
        typeof(TaggedString),
        typeof(TaggedString),
        typeof(LetterDef),
        typeof(IncidentParms),
        typeof(LookTargets),
        typeof(IncidentDef),
        typeof(NamedArgument[])
    })]
    [HarmonyPrefix]
    public static void IncidentWorker_SendIncidentLetter_Prefix(IncidentParms parms, LookTargets? lookTargets, IncidentDef? def)
    {
        if (def == null || Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        switch (def.defName)
        {
            case "FleshmassHeart":
                TryQueueIfMissing("AutoEvent.FleshmassHeartAttack", "Photo.AutoEvent.FleshmassHeartAttack", lookTargets);
                break;
            case "PitGate":
                TryQueueIfMissing("AutoEvent.PitGateAppeared", "Photo.AutoEvent.PitGateAppeared", lookTargets);
                break;
            case "GhoulAttack":
                TryQueueIfMissing("AutoEvent.GhoulAttack", "Photo.AutoEvent.GhoulAttack", lookTargets);
                break;
            case "GoldenCubeArrival":
                TryQueueIfMissing("AutoEvent.GoldenCubeArrival", "Photo.AutoEvent.GoldenCubeArrival", lookTargets);
                break;
            case "UnnaturalCorpseArrival":
                TryQueueIfMissing("AutoEvent.UnnaturalCorpseArrival", "Photo.AutoEvent.UnnaturalCorpseArrival", lookTargets);
                break;
            case "Nociosphere":
                TryQueueIfMissing("AutoEvent.NociosphereReleased", "Photo.AutoEvent.NociosphereReleased", lookTargets);
                break;
            case "RevenantEmergence":
                TryQueueIfMissing("AutoEvent.RevenantEmergence", "Photo.AutoEvent.RevenantEmergence", lookTargets);
                break;
        }
    }

    [HarmonyPatch(typeof(LetterStack), "ReceiveLetter", new Type[]
    {
        typeof(Letter),
        typeof(string),
        typeof(int),
        typeof(bool)
    })]
    [HarmonyPostfix]
    public static void LetterStack_ReceiveLetter_Postfix(Letter let)
    {
        if (let == null || Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        if (let is ChoiceLetter_BabyBirth)
        {
            TryQueueIfMissing("AutoEvent.FirstBabyBorn", "Photo.AutoEvent.FirstBabyBorn", let.lookTargets);
        }
    }

    [HarmonyPatch(typeof(QuestManager), "Add")]
    [HarmonyPostfix]
    public static void QuestManager_Add_Postfix(Quest quest)
    {
        if (quest == null || quest.root == null || Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        if (quest.root.defName == "EndGame_RoyalAscent")
        {
            TryQueueIfMissing("AutoEvent.RoyaltyHostingEndingStarted", 
                "Photo.AutoEvent.RoyaltyHostingEndingStarted", 
                ResolveQuestTargets(quest));
        }
    }

    [HarmonyPatch(typeof(HistoryEventsManager), "RecordEvent", new Type[]
    {
        typeof(HistoryEvent),
        typeof(bool)
    })]
    [HarmonyPostfix]
    public static void HistoryEventsManager_RecordEvent_Postfix(HistoryEvent historyEvent)
    {
        if (Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        if (historyEvent.def != null && historyEvent.def.defName.StartsWith("GotMarried", StringComparison.Ordinal))
        {

            if (!historyEvent.args.TryGetArg(HistoryEventArgsNames.Doer, out Pawn doer) || doer == null)
            {
                return;
            }

            TryQueueIfMissing("AutoEvent.FirstMarriage", "Photo.AutoEvent.FirstMarriage", new LookTargets(doer));
        }
    }

    [HarmonyPatch(typeof(Pawn), "Kill", new Type[]
    {
        typeof(DamageInfo?),
        typeof(Hediff)
    })]
    [HarmonyPostfix]
    public static void Pawn_Kill_Postfix(Pawn __instance)
    {
        if (__instance == null || Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        Thing corpseThing = __instance.Corpse ?? (Thing)__instance;
        LookTargets corpseTargets = new LookTargets(corpseThing);
        // An unspawned or fogged target cannot be framed, so every milestone below is skipped for
        // such deaths, colonists included.
        if (!corpseThing.Spawned || corpseThing.Fogged())
        {
            return;
        }

        // The HasMark pre-check avoids the hostility test once this milestone is recorded. The
        // combatPower comparison is lifted over a nullable, so a null kindDef gives false.
        // Example: a hostile kind with combatPower 1200 queues, and one with 800 does not.
        if (!HasMark("AutoEvent.FirstKilledEnemyOver1000") &&
            __instance.HostileTo(Faction.OfPlayer) &&
            __instance.kindDef?.combatPower >= 1000f)
        {
            TryQueueIfMissing("AutoEvent.FirstKilledEnemyOver1000", "Photo.AutoEvent.FirstKilledEnemyOver1000", corpseTargets);
        }

        // The kind's def name is preferred, and the thing def name is used only when kindDef is
        // null. Both Diabolus kinds share one mark, so whichever dies first takes it.
        switch (__instance.kindDef?.defName ?? __instance.def.defName)
        {
            case "Mech_Diabolus":
            case "Mech_UltraDiabolus":
                TryQueueIfMissing("AutoEvent.FirstDefeatedDiabolus", "Photo.AutoEvent.FirstDefeatedDiabolus", corpseTargets);
                break;
            case "Mech_Warqueen":
                TryQueueIfMissing("AutoEvent.FirstDefeatedWarQueen", "Photo.AutoEvent.FirstDefeatedWarQueen", corpseTargets);
                break;
            case "Mech_Apocriton":
                TryQueueIfMissing("AutoEvent.FirstDefeatedApocriton", "Photo.AutoEvent.FirstDefeatedApocriton", corpseTargets);
                break;
        }

        // Everything after this applies only to colonists.
        if (!__instance.IsColonist)
        {
            return;
        }

        GameComponent_Photo? component = Component;
        if (component == null)
        {
            return;
        }

        // The record read is wrapped in try/catch, so any failure counts as under a year instead
        // of aborting the postfix. A null records tracker reads as 0.
        bool survivedOverOneYear = false;
        try
        {
            // Example: 3,700,000 ticks is at least 3,600,000, so survivedOverOneYear is true;
            // 2,000,000 ticks gives false.
            int timeAsColony = __instance.records?.GetAsInt(RecordDefOf.TimeAsColonistOrColonyAnimal) ?? 0;
            survivedOverOneYear = timeAsColony >= OneYearTicks;
        }
        catch
        {
            survivedOverOneYear = false;
        }

        // The result is kept so that one death is not queued both as the first death and as an
        // old-colonist death.
        bool firstDeathQueued = false;
        if (!component.HasAutoTakePhotoMark("AutoEvent.FirstColonistDeath"))
        {
            // Called directly so the dead pawn is attached; the returned bool records whether the
            // photo was queued.
            firstDeathQueued = component.TryQueueAutoEventPhoto(
                "AutoEvent.FirstColonistDeath",
                "Photo.AutoEvent.FirstColonistDeath",
                corpseTargets,
                true,
                __instance);
        }

        if (!survivedOverOneYear)
        {
            return;
        }

        // Example: the first colonist ever to die, after two years, queues only
        // FirstColonistDeath. Once that mark exists, a later colonist with over a year of service
        // queues OldColonistDeath instead.
        if (!firstDeathQueued)
        {
            component.TryQueueAutoEventPhoto(
                "AutoEvent.OldColonistDeath",
                "Photo.AutoEvent.OldColonistDeath",
                corpseTargets,
                true,
                __instance);
        }
    }

    [HarmonyPatch(typeof(UnnaturalCorpseTracker), "Notify_AwokenAttackStarting")]
    [HarmonyPostfix]
    public static void UnnaturalCorpseTracker_Notify_AwokenAttackStarting_Postfix(UnnaturalCorpseTracker __instance)
    {
        if (__instance == null || Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        Pawn? awokenPawn = __instance.Haunted;
        if (awokenPawn == null)
        {
            return;
        }

        TryQueueIfMissing("AutoEvent.UnnaturalCorpseAwokenAttack",
            "Photo.AutoEvent.UnnaturalCorpseAwokenAttack",
            new LookTargets(awokenPawn));
    }

    [HarmonyPatch(typeof(RimWorld.QuestGen.QuestPart_MetalHell), "GenerateMetalHellAndSkipPawn")]
    [HarmonyPrefix]
    public static void QuestPart_MetalHell_GenerateMetalHellAndSkipPawn_Prefix()
    {
        TryQueueIfMissing("AutoEvent.EnteredVoidNodeMap", "Photo.AutoEvent.VoidEndingStarted", 
            new LookTargets(Find.Anomaly?.monolith));
    }

    [HarmonyPatch(typeof(QuestPart_Delay), "DelayFinished")]
    [HarmonyPostfix]
    public static void QuestPart_ShuttleDelay_DelayFinished_Postfix(QuestPart_Delay __instance)
    {
        QuestPart_ShuttleDelay? shuttleDelay = __instance as QuestPart_ShuttleDelay;

        if (shuttleDelay?.quest?.root == null || Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        if (shuttleDelay.quest.root.defName != "EndGame_RoyalAscent")
        {
            return;
        }

        // Frames the first lodger when there is one; an empty or null lodger list falls back to
        // the current map's center.
        LookTargets photoTargets = shuttleDelay.lodgers.NullOrEmpty()
            ? new LookTargets(Find.CurrentMap?.Center ?? IntVec3.Invalid, Find.CurrentMap)
            : new LookTargets(shuttleDelay.lodgers[0]);

        TryQueueIfMissing("AutoEvent.RoyaltyEndingShuttleArrived",
            "Photo.AutoEvent.RoyaltyEndingShuttleArrived",
            photoTargets);
    }

    [HarmonyPatch(typeof(MapGenerator), "GenerateMap")]
    [HarmonyPostfix]
    public static void MapGenerator_GenerateMap_Postfix(Map __result)
    {
        if (__result == null || Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        // 确保地图生成定义不为空
        MapGeneratorDef generatorDef = __result.generatorDef;
        if (generatorDef == null)
        {
            return;
        }

        // 第一次抵达飞船方块
        if (generatorDef.defName == "EscapeShip")
        {
            TryQueueIfMissing("AutoEvent.FirstShipMapReached",
                "Photo.AutoEvent.FirstShipMapReached",
                new LookTargets(__result.Center, __result));
        }
        // 进入机械体总脑地图
        else if (generatorDef == MapGeneratorDefOf.Mechhive)
        {
            TryQueueIfMissing("AutoEvent.ReachedMechOvermindMap",
                "Photo.AutoEvent.ReachedMechOvermindMap",
                new LookTargets(__result.Center, __result));
        }
        else
        {
            // 进入方舟基岩第2/3次的基地
            if (generatorDef.defName == "BasePlayer_SecondArchonexusCycle" || generatorDef.defName == "BasePlayer_ThirdArchonexusCycle")
            {
                // The second and third archonexus base maps share one mark, so only the first of
                // them to be generated queues.
                TryQueueIfMissing("AutoEvent.EnteredArchonexusMap",
                    "Photo.AutoEvent.EnteredArchonexusMap",
                    new LookTargets(__result.Center, __result));
            }

            // 抵达生物群落
            TakePhoto_Biomes(__result, MADefOf.ExtremeDesert, "Photo.AutoEvent.FirstReachedExtremeDesert");
            // Each call compares the map's single biome with one def. The photo key is used as
            // both mark and label.
            TakePhoto_Biomes(__result, BiomeDefOf.IceSheet, "Photo.AutoEvent.FirstReachedIceSheet");
            TakePhoto_Biomes(__result, BiomeDefOf.Space, "Photo.AutoEvent.FirstReachedSpace");
            TakePhoto_Biomes(__result, BiomeDefOf.Glowforest, "Photo.AutoEvent.FirstReachedFungalForest");
            TakePhoto_Biomes(__result, MADefOf.LavaField, "Photo.AutoEvent.FirstReachedLavaWasteland");
            TakePhoto_Biomes(__result, BiomeDefOf.Scarlands, "Photo.AutoEvent.FirstReachedScorchedWasteland");


            // 抵达地块变体
            TakePhoto_TileMutator(__result, MADefOf.AncientRuins_Frozen, "Photo.AutoEvent.FirstReachedFrozenRuins");

            // A tile can carry several mutators, so more than one of these calls can queue for the
            // same map.
            TakePhoto_TileMutator(__result, MADefOf.AncientToxVent, "Photo.AutoEvent.AncientToxVent");

            TakePhoto_TileMutator(__result, MADefOf.AncientSmokeVent, "Photo.AutoEvent.FirstReachedAncientSteamVent");

            // 中标准地块变体 
            TakePhoto_TileMutator(__result,MADefOf.AncientRuins_Frozen, "Photo.AutoEvent.FirstReachedFrozenRuins");

            // 独特地景（双Q地块）
            TakePhoto_Landmark(__result, MADefOf.LavaCrater, "Photo.AutoEvent.FirstReachedLavaCrater");
        }
    }

    /// <summary>
    /// Framing prefers a random spawned free colonist and falls back to the map center when none is
    /// spawned. HasMark is checked first so the colonist list is not touched once the milestone is
    /// recorded; TryQueueIfMissing repeats that check.
    /// </summary>
    public static void TakePhoto_Biomes(Map map, BiomeDef def, string key)
    {
        if ( map.Biome == def  && !HasMark(key))
        {
            LookTargets photoTargets = null;
            if (map.mapPawns.FreeColonistsSpawned.Any())
            {
                photoTargets = map.mapPawns.FreeColonistsSpawned.RandomElement();
            }
          
            if (photoTargets == null)
            {
                photoTargets = new LookTargets(map.Center, map);
            }
            TryQueueIfMissing(key, key, photoTargets);
        }
    }

    /// <summary>
    /// Uses the same framing rules as TakePhoto_Biomes, but matches against the landmark def on the
    /// map's tile. The null-conditional chain also covers a null map.
    /// </summary>
    public static void TakePhoto_Landmark(Map map, LandmarkDef def, string key)
    {
        if ( map?.Tile.Tile?.Landmark?.def == def && !HasMark(key))
        {
            LookTargets photoTargets = null;
            if (map.mapPawns.FreeColonistsSpawned.Any())
            {
                photoTargets = map.mapPawns.FreeColonistsSpawned.RandomElement();
            }

            if (photoTargets == null)
            {
                photoTargets = new LookTargets(map.Center, map);
            }
            TryQueueIfMissing(key, key, photoTargets);
        }
    }
    /// <summary>
    /// Matches when the tile's mutator list contains def; a null map, tile or list yields false
    /// through the == true comparison. For the two vent mutators, a random vent building of the
    /// matching def replaces the colonist or center framing when one exists on the map.
    /// </summary>
    public static void TakePhoto_TileMutator(Map map, TileMutatorDef def, string key)
    {
        if (map?.Tile.Tile?.Mutators?.Contains(def) == true && !HasMark(key))
        {
            LookTargets photoTargets = null;
            if (map.mapPawns.FreeColonistsSpawned.Any())
            {
                photoTargets = map.mapPawns.FreeColonistsSpawned.RandomElement();
            }

            if (photoTargets == null)
            {
                photoTargets = new LookTargets(map.Center, map);
            }
            if (def == MADefOf.AncientToxVent)
            {
                var things = map.listerThings.ThingsOfDef(ThingDefOf.AncientToxVent);
                if (things.Any())
                {
                    photoTargets = things.RandomElement();
                }
            }
            if (def == MADefOf.AncientSmokeVent)
            {
                var things = map.listerThings.ThingsOfDef(ThingDefOf.AncientSmokeVent);
                if (things.Any())
                {
                    photoTargets = things.RandomElement();
                }
            }
            TryQueueIfMissing(key, key, photoTargets);
        }
    }


    [HarmonyPatch(typeof(ShipCountdown), nameof(ShipCountdown.InitiateCountdown), new Type[] { typeof(Building) })]
    [HarmonyPostfix]
    public static void ShipCountdown_InitiateCountdown_Postfix(Building launchingShipRoot)
    {
        if (Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        TryQueueIfMissing("AutoEvent.ShipReactorCountdownStarted", 
            "Photo.AutoEvent.ShipReactorCountdownStarted", 
            new LookTargets(launchingShipRoot));
    }

    [HarmonyPatch(typeof(ShipCountdown), "CountdownEnded")]
    [HarmonyPrefix]
    public static void ShipCountdown_CountdownEnded_Prefix()
    {
        if (Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        TryQueueIfMissing("AutoEvent.ShipLaunched", "Photo.AutoEvent.ShipLaunched", 
            new LookTargets(Find.CurrentMap?.Center ?? IntVec3.Invalid, Find.CurrentMap));
    }

    [HarmonyPatch(typeof(ArchonexusCountdown), "EndGame")]
    [HarmonyPrefix]
    public static void ArchonexusCountdown_EndGame_Prefix()
    {
        if (Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        TryQueueIfMissing("AutoEvent.CompletedArchonexusAscension", 
            "Photo.AutoEvent.CompletedArchonexusAscension", 
            new LookTargets(Find.CurrentMap?.Center ?? IntVec3.Invalid, Find.CurrentMap));
    }

    [HarmonyPatch(typeof(QuestPart_NewColony), "InitMoveColony")]
    [HarmonyPostfix]
    public static void QuestPart_NewColony_InitMoveColony_Postfix()
    {
        if (Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        LookTargets photoTargets = new LookTargets(Find.CurrentMap?.Center ?? IntVec3.Invalid, Find.CurrentMap);
        if (!HasMark("AutoEvent.ObtainedArchonexusPiece"))
        {
            TryQueueIfMissing("AutoEvent.ObtainedArchonexusPiece", "Photo.AutoEvent.ObtainedArchonexusPiece",
                photoTargets);
        }
        else
        {
            TryQueueIfMissing("AutoEvent.ObtainedSecondArchonexusPiece", "Photo.AutoEvent.ObtainedSecondArchonexusPiece",
                photoTargets);
        }
    }

    [HarmonyPatch(typeof(CompBladelinkWeapon), nameof(CompBladelinkWeapon.Notify_Equipped))]
    [HarmonyPostfix]
    public static void CompBladelinkWeapon_Notify_Equipped_Postfix(Pawn pawn)
    {
        if (pawn == null || Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        if (!IsPlayerPawn(pawn))
        {
            return;
        }

        GameComponent_Photo? component = Component;
        if (component == null || component.HasAutoTakePhotoMark("AutoEvent.FirstEquippedPersonaWeapon"))
        {
            return;
        }

        component.TryQueueAutoEventPhoto(
            "AutoEvent.FirstEquippedPersonaWeapon",
            "Photo.AutoEvent.FirstEquippedPersonaWeapon",
            new LookTargets(pawn),
            true,
            pawn);
    }

    [HarmonyPatch(typeof(RecruitUtility), nameof(RecruitUtility.Recruit))]
    [HarmonyPostfix]
    public static void RecruitUtility_Recruit_Postfix(Pawn pawn, Faction faction, Pawn recruiter)
    {
        if (pawn == null || faction != Faction.OfPlayer || Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        if (!pawn.IsColonist || !pawn.RaceProps.Humanlike)
        {
            return;
        }

        if (recruiter != null && !IsPlayerPawn(recruiter))
        {
            return;
        }

        GameComponent_Photo? component = Component;
        if (component == null || component.HasAutoTakePhotoMark("AutoEvent.FirstRecruitedColonist"))
        {
            return;
        }

        component.TryQueueAutoEventPhoto(
            "AutoEvent.FirstRecruitedColonist",
            "Photo.AutoEvent.FirstRecruitedColonist",
            new LookTargets(pawn),
            true,
            pawn);
    }

    [HarmonyPatch(typeof(Hediff_Mechlink), nameof(Hediff_Mechlink.PostAdd))]
    [HarmonyPostfix]
    public static void Hediff_Mechlink_PostAdd_Postfix(Hediff_Mechlink __instance)
    {
        if (__instance?.pawn == null || Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        if (!IsPlayerPawn(__instance.pawn))
        {
            return;
        }

        TryQueueIfMissing("AutoEvent.FirstMechanitorCoreInstalled",
            "Photo.AutoEvent.FirstMechanitorCoreInstalled",
            new LookTargets(__instance.pawn));
    }

    [HarmonyPatch(typeof(ChoiceLetter_RansomDemand), "Choices", MethodType.Getter)]
    [HarmonyPostfix]
    public static void ChoiceLetter_RansomDemand_Choices_Postfix(ChoiceLetter_RansomDemand __instance, ref IEnumerable<DiaOption> __result)
    {
        if (__instance == null || __result == null || Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        List<DiaOption> patchedOptions = new List<DiaOption>();
        foreach (DiaOption option in __result)
        {
            string? text = option != null ? Traverse.Create(option).Field("text").GetValue<string>() : null;
            if (option != null && text == (string)"RansomDemand_Accept".Translate())
            {
                // The original action is captured in a local before it is replaced. If the
                // delegate read option.action instead, it would call itself.
                Action? originalAction = option.action;
                option.action = delegate
                {
                    originalAction?.Invoke();

                    // The kidnapped pawn is read when the option is chosen, not when the list is
                    // built.
                    TryQueueIfMissing("AutoEvent.FirstRansomRescue",
                        "Photo.AutoEvent.FirstRansomRescue",
                        new LookTargets(__instance.kidnapped));
                };
            }

            if (option != null)
            {
                patchedOptions.Add(option);
            }
        }

        __result = patchedOptions;
    }

    [HarmonyPatch(typeof(QualityUtility), nameof(QualityUtility.SendCraftNotification))]
    [HarmonyPostfix]
    public static void QualityUtility_SendCraftNotification_Postfix(Thing thing, Pawn worker)
    {
        if (thing == null || worker == null || Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        CompQuality? quality = thing.TryGetComp<CompQuality>();
        if (quality == null || quality.Quality != QualityCategory.Legendary)
        {
            return;
        }

        if (!IsPlayerPawn(worker))
        {
            return;
        }

        TryQueueIfMissing("AutoEvent.FirstLegendaryCrafted",
            "Photo.AutoEvent.FirstLegendaryCrafted",
            new LookTargets(thing));
    }

    [HarmonyPatch(typeof(Recipe_Surgery), "CheckSurgeryFail")]
    [HarmonyPostfix]
    public static void Recipe_Surgery_CheckSurgeryFail_Postfix(Pawn surgeon, Pawn patient, bool __result)
    {
        if (!__result || surgeon == null || patient == null || Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        if (surgeon.Faction != Faction.OfPlayer && patient.Faction != Faction.OfPlayer)
        {
            return;
        }

        TryQueueIfMissing("AutoEvent.FirstSurgeryCatastrophicFailure",
            "Photo.AutoEvent.FirstSurgeryCatastrophicFailure",
            new LookTargets(patient));
    }

    [HarmonyPatch(typeof(Verse.AI.MentalStateHandler), nameof(Verse.AI.MentalStateHandler.TryStartMentalState))]
    [HarmonyPostfix]
    public static void MentalStateHandler_TryStartMentalState_Postfix(MentalStateDef stateDef, bool causedByMood, bool __result, Verse.AI.MentalStateHandler __instance)
    {
        if (!__result || !causedByMood || stateDef == null || __instance == null || Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        Pawn? pawn = Traverse.Create(__instance).Field("pawn").GetValue<Pawn>();
        if (pawn == null || !pawn.IsColonist)
        {
            return;
        }

        if (IsMajorOrExtremeMentalBreak(stateDef))
        {
            TryQueueIfMissing("AutoEvent.FirstMajorBreakdown",
                "Photo.AutoEvent.FirstMajorBreakdown",
                new LookTargets(pawn));
        }
    }

    [HarmonyPatch(typeof(Pawn_IdeoTracker), nameof(Pawn_IdeoTracker.SetIdeo))]
    [HarmonyPrefix]
    public static void Pawn_IdeoTracker_SetIdeo_Prefix(Pawn_IdeoTracker __instance, Ideo ideo, ref Pawn? __state)
    {
        Pawn? pawn = Traverse.Create(__instance).Field("pawn").GetValue<Pawn>();
        if (pawn == null || Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        Ideo? currentIdeo = Traverse.Create(__instance).Field("ideo").GetValue<Ideo>();
        if (currentIdeo != null && currentIdeo != ideo && pawn.Faction == Faction.OfPlayer)
        {
            __state = pawn;
        }
    }

    [HarmonyPatch(typeof(Pawn_IdeoTracker), nameof(Pawn_IdeoTracker.SetIdeo))]
    [HarmonyPostfix]
    public static void Pawn_IdeoTracker_SetIdeo_Postfix(Pawn? __state)
    {
        if (__state != null)
        {
            TryQueueIfMissing("AutoEvent.FirstIdeologyReform",
                "Photo.AutoEvent.FirstIdeologyReform",
                new LookTargets(__state));
        }
    }

    [HarmonyPatch(typeof(HistoryEventsManager), "RecordEvent", new Type[]
    {
        typeof(HistoryEvent),
        typeof(bool)
    })]
    [HarmonyPostfix]
    public static void HistoryEventsManager_RecordEvent_Additional_Postfix(HistoryEvent historyEvent)
    {
        if (historyEvent.def == null || Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        string eventDefName = historyEvent.def.defName;
        if (eventDefName == "PlantedGauranlenTree")
        {
            if (historyEvent.args.TryGetArg(HistoryEventArgsNames.Doer, out Pawn planter) && planter != null)
            {
                TryQueueIfMissing("AutoEvent.FirstGauranlenPlanted",
                    "Photo.AutoEvent.FirstGauranlenPlanted",
                    new LookTargets(planter));
            }

            return;
        }

        if (eventDefName == "AbsorbedXenogerm")
        {
            if (historyEvent.args.TryGetArg(HistoryEventArgsNames.Doer, out Pawn implanter) && implanter != null)
            {
                TryQueueIfMissing("AutoEvent.FirstXenogermImplanted",
                    "Photo.AutoEvent.FirstXenogermImplanted",
                    new LookTargets(implanter));
            }

            return;
        }

        if (eventDefName == "RitualDone")
        {
            TryQueueIfMissing("AutoEvent.FirstIdeologyRitualCompleted",
                "Photo.AutoEvent.FirstIdeologyRitualCompleted",
                new LookTargets(Find.CurrentMap?.Center ?? IntVec3.Invalid, Find.CurrentMap));
        }
    }

    [HarmonyPatch(typeof(ThingStyleHelper), nameof(ThingStyleHelper.SetEverSeenByPlayer))]
    [HarmonyPostfix]
    public static void ThingStyleHelper_SetEverSeenByPlayer_Postfix(Thing thing, bool everSeenByPlayer)
    {
        if (!everSeenByPlayer || thing == null || Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        if (thing.StyleSourcePrecept is Precept_Relic)
        {
            TryQueueIfMissing("AutoEvent.ObtainedRelic",
                "Photo.AutoEvent.ObtainedRelic",
                new LookTargets(thing));
        }
    }

    [HarmonyPatch(typeof(CompCerebrexCore), "DeactivateCore")]
    [HarmonyPrefix]
    public static void CompCerebrexCore_DeactivateCore_Prefix(CompCerebrexCore __instance)
    {
        if (__instance == null || Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        Thing? coreThing = __instance.parent;
        if (coreThing == null)
        {
            return;
        }

        TryQueueIfMissing("AutoEvent.CompletedMechOvermindEnding",
            "Photo.AutoEvent.CompletedMechOvermindEnding",
            new LookTargets(coreThing));
    }

    [HarmonyPatch(typeof(Pawn_RoyaltyTracker), "TryUpdateTitle")]
    [HarmonyPostfix]
    public static void Pawn_RoyaltyTracker_TryUpdateTitle_Postfix(Pawn_RoyaltyTracker __instance, bool __result)
    {
        if (!__result || __instance == null || Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        Pawn? pawn = Traverse.Create(__instance).Field("pawn").GetValue<Pawn>();
        if (pawn != null && pawn.Faction == Faction.OfPlayer)
        {
            TryQueueIfMissing("AutoEvent.FirstRoyalHonor",
                "Photo.AutoEvent.FirstRoyalHonor",
                new LookTargets(pawn));
        }
    }


    [HarmonyPatch(typeof(RitualOutcomeEffectWorker_GravshipLaunch), "Apply")]
    [HarmonyPostfix]
    public static void RitualOutcomeEffectWorker_GravshipLaunch_Apply_Postfix(float progress, LordJob_Ritual jobRitual)
    {
        // Only a launch with progress of at least 1 counts. The ritual's selected target is passed
        // as the look targets.
        if (Current.ProgramState != ProgramState.Playing || progress < 1f)
        {
            return;
        }
        if (jobRitual == null)
        {
            return;
        }
        TryQueueIfMissing("AutoEvent.FirstOdysseyShipLaunch",
            "Photo.AutoEvent.FirstOdysseyShipLaunch",
            jobRitual.selectedTarget);
    }

    [HarmonyPatch(typeof(Pawn), nameof(Pawn.SpawnSetup))]
    [HarmonyPostfix]
    public static void Pawn_SpawnSetup_Postfix(Pawn __instance, Map map, bool respawningAfterLoad)
    {
        // Spawns that restore a saved game are ignored, so a loaded creature does not count as
        // newly seen. Any other spawn on any map counts, and the kind's def name is preferred over
        // the thing def name.
        if (respawningAfterLoad || __instance == null || map == null || Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        string? kindDefName = __instance.kindDef?.defName ?? __instance.def.defName;
        switch (kindDefName)
        {
            case "AlphaThrumbo":
                TryQueueIfMissing("AutoEvent.FirstAlphaThrumboSeen",
                    "Photo.AutoEvent.FirstAlphaThrumboSeen",
                    new LookTargets(__instance));
                break;
            case "HiveQueen":
                TryQueueIfMissing("AutoEvent.FirstInsectQueenSeen",
                    "Photo.AutoEvent.FirstInsectQueenSeen",
                    new LookTargets(__instance));
                break;
            case "Dreadmeld":
                TryQueueIfMissing("AutoEvent.FirstDreadMotherSeen",
                    "Photo.AutoEvent.FirstDreadMotherSeen",
                    new LookTargets(__instance));
                break;
        }
    }

    [HarmonyPatch(typeof(Pawn), nameof(Pawn.SetFaction))]
    [HarmonyPostfix]
    public static void Pawn_SetFaction_Postfix(Pawn __instance, Faction newFaction)
    {
        // Only changes into the player faction count. Animals are matched by kind and return
        // before the xenotype check. Non-animals qualify only with the Sanguophage xenotype.
        if (__instance == null || newFaction != Faction.OfPlayer || Current.ProgramState != ProgramState.Playing)
        {
            return;
        }

        if (__instance.IsAnimal)
        {
            string? animalDefName = __instance.kindDef?.defName ?? __instance.def.defName;
            switch (animalDefName)
            {
                case "HiveQueen":
                    TryQueueIfMissing("AutoEvent.FirstInsectQueenTamed",
                        "Photo.AutoEvent.FirstInsectQueenTamed",
                        new LookTargets(__instance));
                    break;
                case "Megaspider":
                    TryQueueIfMissing("AutoEvent.FirstGiantSpiderTamed",
                        "Photo.AutoEvent.FirstGiantSpiderTamed",
                        new LookTargets(__instance));
                    break;
                case "Thrumbo":
                    TryQueueIfMissing("AutoEvent.FirstThrumboTamed",
                        "Photo.AutoEvent.FirstThrumboTamed",
                        new LookTargets(__instance));
                    break;
                case "AlphaThrumbo":
                    TryQueueIfMissing("AutoEvent.FirstAlphaThrumboTamed",
                        "Photo.AutoEvent.FirstAlphaThrumboTamed",
                        new LookTargets(__instance));
                    break;
            }
            return;
        }

        if (__instance.genes?.Xenotype?.defName == "Sanguophage")
        {
            TryQueueIfMissing("AutoEvent.FirstSanguophageJoined",
                "Photo.AutoEvent.FirstSanguophageJoined",
                new LookTargets(__instance));
        }
    }

    [HarmonyPatch(typeof(WindowStack), nameof(WindowStack.Notify_GameStartDialogClosed))]
    [HarmonyPostfix]
    public static void WindowStack_Notify_GameStartDialogClosed_Postfix()
    {
        // Skips the mark system and writes directly into the component. The zoom comes from
        // settings, or 2 when settings are absent. Screenshot mode is switched on and the photo is
        // scheduled for the next frame. The translated label text and the scenario description are
        // stored for the photo.
        GameComponent_Photo component = GameComponent_Photo.Instance;

        // 开始游戏时候自动拍照
        GameComponent_Photo.ApplyColonyPhotoZoom(PhotoMod.Settings != null ? PhotoMod.Settings.eventPhotoZoom : 2f);
        Find.ScreenshotModeHandler.Active = true;
        component.pendingAutoEventPhotoFrame = Time.frameCount + 1;
        component.pendingAutoEventLabelKey = "Photo.AutoEvent.StartGame".Translate();
        component.customDesc = Find.Scenario.description;
    }

    // 被捕捉
    [HarmonyPatch(typeof(CompHoldingPlatformTarget), nameof(CompHoldingPlatformTarget.Notify_HeldOnPlatform))]
    [HarmonyPostfix]
    public static void CompHoldingPlatformTarget_Notify_HeldOnPlatform_Postfix(CompHoldingPlatformTarget __instance)
    {
        // No program-state check is made. The held entity's parent thing is framed.
        TryQueueIfMissing("AutoEvent.FirstContainedAnomalyEntity",
           "Photo.AutoEvent.FirstContainedAnomalyEntity",
           new LookTargets(__instance.parent));
    }

    // 棍状植物召唤
    [HarmonyPatch(typeof(CompTreeConnection), nameof(CompTreeConnection.ConnectToPawn))]
    [HarmonyPostfix]
    public static void CompTreeConnection_ConnectToPawn_Postfix(CompTreeConnection __instance)
    {
        // The two checks are independent, and a tree matching neither def queues nothing.
        if (__instance.parent.def == ThingDefOf.Plant_TreeGauranlen)
        {
            TryQueueIfMissing("AutoEvent.FirstCompletedGauranlenRitual",
                      "Photo.AutoEvent.FirstCompletedGauranlenRitual",
                      new LookTargets(__instance.parent));
        }
        if (__instance.parent.def == ThingDefOf.Plant_TreeAnima)
        {
            TryQueueIfMissing("AutoEvent.FirstAnimaTreeRitualCompleted",
                      "Photo.AutoEvent.FirstAnimaTreeRitualCompleted",
                      new LookTargets(__instance.parent));
        }
    }

    // 完成高质量的信仰角色转换仪式
    [HarmonyPatch(typeof(RitualOutcomeEffectWorker_FromQuality), "GetQuality")]
    [HarmonyPostfix]
    public static void RitualOutcomeEffectWorker_FromQuality_GetQuality_Postfix(RitualOutcomeEffectWorker_FromQuality __instance, float progress, LordJob_Ritual jobRitual, float __result)
    {
        // Reads the quality the patched method returned. Example: 0.95 passes and 0.9 does not,
        // because the comparison is strict. Only the ritual outcome def named Conversion
        // qualifies, framed at the ritual spot on its map.
        if (__result > 0.9f && __instance.def.defName == "Conversion")
        {
            TryQueueIfMissing("AutoEvent.FirstCompletedExcellentConversion",
                      "Photo.AutoEvent.FirstCompletedExcellentConversion",
                      new LookTargets(jobRitual.Spot, jobRitual.Map));
        }
    }

    // 晋升伯爵
    [HarmonyPatch(typeof(Pawn_RoyaltyTracker), nameof(Pawn_RoyaltyTracker.SetTitle))]
    [HarmonyPostfix]
    public static void Pawn_RoyaltyTracker_SetTitle_Postfix(RoyalTitleDef title, Pawn ___pawn)
    {
        // Harmony injects the tracker's private pawn field through the ___pawn parameter. Only the
        // title def named Count queues; a removed title (null) does not.
        if (title?.defName == "Count")
        {
            TryQueueIfMissing("AutoEvent.FirstPromotedToCount",
                      "Photo.AutoEvent.FirstPromotedToCount",
                      new LookTargets(___pawn));
        }
    }
    // 尝试复活
    [HarmonyPatch(typeof(ResurrectionUtility), "TryResurrect")]
    [HarmonyPostfix]
    public static void ResurrectionUtility_TryResurrect_Postfix(Pawn pawn, bool __result)
    {
        // Only a resurrection that reported success on a spawned pawn is photographed.
        if (__result && pawn.Spawned)
        {
            TryQueueIfMissing("AutoEvent.TryResurrect",
                          "Photo.AutoEvent.TryResurrect",
                          new LookTargets(pawn));
        }
    }

    /// <summary>
    /// Pairs a prefix and a postfix. The prefix stores the anomaly level in __state before
    /// activation, using -1 when no Anomaly component exists.
    /// </summary>
    [HarmonyPatch(typeof(Building_VoidMonolith), nameof(Building_VoidMonolith.Activate))]
    public static class Patch_Building_VoidMonolith_Activate
    {
        [HarmonyPrefix]
        public static void Prefix(ref int __state)
        {
            __state = Find.Anomaly?.Level ?? -1;
        }

        [HarmonyPostfix]
        public static void Postfix(Building_VoidMonolith __instance, int __state)
        {
            if (__instance == null || Current.ProgramState != ProgramState.Playing)
            {
                return;
            }

            int currentLevel = Find.Anomaly?.Level ?? -1;
            // An unknown level on either side, or a level that did not change, ends the check.
            if (__state < 0 || currentLevel < 0 || currentLevel == __state)
            {
                return;
            }

            // Example: level 0 to 2 sets both flags, 1 to 2 sets only reachedSecondLevel, and 0 to
            // 1 sets only reachedFirstLevel.
            bool reachedFirstLevel = __state < 1 && currentLevel >= 1;
            bool reachedSecondLevel = __state < 2 && currentLevel >= 2;

            LookTargets lookTargets = new LookTargets(__instance);
            if (reachedSecondLevel)
            {
                TryQueueIfMissing("AutoEvent.MonolithSecondForm",
                    "Photo.AutoEvent.MonolithSecondForm",
                    lookTargets);
                // When both levels are crossed at once, only the second-form photo is queued. The
                // awakened mark is recorded without a photo, so TryQueueIfMissing skips the
                // awakened milestone from then on.
                if (reachedFirstLevel )
                {
                    Component?.TryAddAutoTakePhotoMark("AutoEvent.MonolithAwakened");
                }
            }
            else if (reachedFirstLevel)
            {
                TryQueueIfMissing("AutoEvent.MonolithAwakened",
                    "Photo.AutoEvent.MonolithAwakened",
                    lookTargets);
            }
        }
    }

    /// <summary>
    /// Patches the PowerOn setter. The prefix records the value before assignment so the postfix
    /// can detect a change.
    /// </summary>
    [HarmonyPatch(typeof(CompPowerTrader), nameof(CompPowerTrader.PowerOn), MethodType.Setter)]
    public static class Patch_CompPowerTrader_set_PowerOn
    {
        [HarmonyPrefix]
        public static void Prefix(CompPowerTrader __instance, ref bool __state)
        {
            __state = __instance != null && __instance.PowerOn;
        }

        [HarmonyPostfix]
        public static void Postfix(CompPowerTrader __instance, bool __state, bool value)
        {
            // Proceeds only on an off-to-on change. Example: false to true passes; true to true,
            // or any assignment of false, returns.
            if (__instance == null || !value || __state || Current.ProgramState != ProgramState.Playing)
            {
                return;
            }

            ThingWithComps parent = __instance.parent;
            if (parent == null || parent.def != ThingDefOf.PsychicEmanator || parent.Faction != Faction.OfPlayer)
            {
                return;
            }

            GameComponent_Photo? component = Component;
            if (component == null || component.HasAutoTakePhotoMark("AutoEvent.FirstPsychicEmitterPowered"))
            {
                return;
            }

            // A random spawned free colonist is attached as the pawn when one exists; otherwise
            // the pawn stays null. The photo is still framed on the emanator itself.
            Pawn? pawn = null;
            List<Pawn>? colonists = parent.Map?.mapPawns?.FreeColonistsSpawned;
            if (colonists != null && colonists.Count > 0)
            {
                pawn = colonists.RandomElement();
            }

            component.TryQueueAutoEventPhoto(
                "AutoEvent.FirstPsychicEmitterPowered",
                "Photo.AutoEvent.FirstPsychicEmitterPowered",
                new LookTargets(parent),
                true,
                pawn);
        }
    }

    /// <summary>
    /// Joins the game's screenshot key to the naming dialog: after the key's shot, tells
    /// PhotoScreenshotCoordinator whether Steam took it and on which frame.
    /// </summary>
    [HarmonyPatch(typeof(ScreenshotTaker), "TakeShot")]
    public static class Patch_ScreenshotTaker_TakeShot
    {
        [HarmonyPostfix]
        public static void Postfix(int ___lastShotFrame)
        {
            PhotoScreenshotCoordinator.NotifyAfterTakeShot(Steamworks.SteamManager.Initialized, ___lastShotFrame);
        }
    }
}
