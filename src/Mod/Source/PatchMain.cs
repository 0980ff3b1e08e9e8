/*
 * Applies every Harmony patch declared in this assembly once, when the game runs static
 * constructors marked for startup.
 */
using System.Reflection;
using HarmonyLib;
using RimWorld;
using RimWorld.Planet;
using UnityEngine;
using Verse;
using Verse.AI;
using Verse.AI.Group;
using Verse.Sound;

namespace Photo
{
    [StaticConstructorOnStartup]
    public static class PatchMain
    {
        static PatchMain() {
            Harmony harmony = new Harmony("Photo_Patch");
            harmony.PatchAll(Assembly.GetExecutingAssembly());
        }
    }
}
