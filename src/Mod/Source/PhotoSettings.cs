/*
 * Holds the add-on's user settings as public fields and saves or loads each one by key in
 * ExposeData, except the interval text buffer.
 */
using RimWorld;
using RimWorld.Planet;
using UnityEngine;
using Verse;
using Verse.AI;
using Verse.AI.Group;
using Verse.Sound;
using HarmonyLib;

namespace Photo
{
    public class PhotoSettings : ModSettings
    {
        // Patch
        public bool autoJumpAndShootOnMajorThreat = true;
        public bool showSavedToPathMessage = true;

        // Colony
        public float colonyPhotoIntervalDays = 1f;
        /// <summary>
        /// Never saved, so it starts empty each session.
        /// </summary>
        public string colonyPhotoIntervalDaysBuffer = string.Empty;

        // General
        public float colonyPhotoZoom = 5f;
        public float eventPhotoZoom = 5f;

        public override void ExposeData() {
            Scribe_Values.Look(ref autoJumpAndShootOnMajorThreat, "autoJumpAndShootOnMajorThreat", true);
            Scribe_Values.Look(ref showSavedToPathMessage, "showSavedToPathMessage", true);
            Scribe_Values.Look(ref colonyPhotoIntervalDays, "colonyPhotoIntervalDays", 1f);
            // A missing key loads this default, so zooms become 2 and 1.5, not the initializers'
            // 5.
            Scribe_Values.Look(ref colonyPhotoZoom, "colonyPhotoZoom", 2f);
            Scribe_Values.Look(ref eventPhotoZoom, "eventPhotoZoom", 1.5f);
        }
    }
}
