/*
 * Defs the mod names, bound by the game from the loaded defs by field name.
 */
using RimWorld;
using Verse;

namespace Photo;

[DefOf]
public static class MADefOf
{
    public static SoundDef AM_Sound;
    public static ThingDef MA_ColonyCenterSpot;

    public static BiomeDef ExtremeDesert;
    public static BiomeDef LavaField;

    public static TileMutatorDef AncientRuins_Frozen;
    public static TileMutatorDef AncientToxVent;
    public static TileMutatorDef AncientSmokeVent;

    public static LandmarkDef LavaCrater;
}
