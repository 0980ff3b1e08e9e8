/*
 * Keeps the album's list of photo records and takes photos in three ways: manually through
 * TakePhoto, as queued event photos, and as periodic colony photos. GameComponentUpdate runs every
 * frame and drives the deferred steps. It turns screenshot mode off a few frames after a shot,
 * fires a queued event photo once its frame arrives and no fade is running, and advances the
 * colony-photo timer. Event and colony photos first move and zoom the camera, then wait some
 * frames before calling TakePhoto. Loaded textures are cached by file path, and paths that failed
 * to load are remembered so the disk isn't read again. Records whose file has vanished are pruned
 * before each save.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using HarmonyLib;
using RimWorld;
using RimWorld.Planet;
using UnityEngine;
using Verse;
using Verse.Sound;

namespace Photo;

public class GameComponent_Photo : GameComponent
{
    /// <summary>
    /// Set by the constructor, so it points at the most recently constructed component.
    /// </summary>
    public static GameComponent_Photo Instance;

    /// <summary>
    /// Records in the order they were added; the album selects the last one when it opens.
    /// </summary>
    private List<PhotoData> datas = new List<PhotoData>();
    /// <summary>
    /// Keys of events that already produced an event photo. The list is saved, so each key triggers
    /// at most one queued photo per game.
    /// </summary>
    private List<string> autoTakePhotoMarks = new List<string>();

    public List<PhotoData> Datas => datas;

    /// <summary>
    /// Both collections are keyed by the full PNG path. A path in missingPhotoPaths makes
    /// TryGetPhotoTexture fail at once, until TakePhoto with the same name removes it.
    /// </summary>
    private Dictionary<string, Texture2D> photoTextureCache = new Dictionary<string, Texture2D>();
    private HashSet<string> missingPhotoPaths = new HashSet<string>();

    /// <summary>
    /// -1 means no pending switch-off; otherwise this is the frame at which screenshot mode is
    /// turned off.
    /// </summary>
    private int disableScreenshotModeAtFrame = -1;

    /// <summary>
    /// Reflection handle to ScreenshotTaker's static suppressMessage field. The null-conditional
    /// set below is skipped if the field isn't found.
    /// </summary>
    private static readonly FieldInfo suppressMessageField = AccessTools.Field(typeof(ScreenshotTaker), "suppressMessage");

    /// <summary>
    /// -1 means the timer has not started yet; the first timer check then only schedules the first
    /// shot.
    /// </summary>
    private int nextAutoTakeColonyPhotoTick = -1;
    /// <summary>
    /// Not saved. It is set one frame after the camera jump, so the shot is taken from the new
    /// view.
    /// </summary>
    private int pendingAutoColonyPhotoFrame = -1;

    /// <summary>
    /// Saved with default 0. A value loaded as 0 has already passed, so the next update clears it,
    /// and it returns early if the loaded label key is empty.
    /// </summary>
    public int pendingAutoEventPhotoFrame = -1;
    public string pendingAutoEventLabelKey = string.Empty;

    /// <summary>
    /// Argument for the event description translations. It is cleared after each event photo, and
    /// customDesc is appended once and then set to null.
    /// </summary>
    public Pawn target;
    public string customDesc = string.Empty;

    public GameComponent_Photo(Game game)
    {
        Instance = this;
    }

    public override void GameComponentUpdate()
    {
        if (disableScreenshotModeAtFrame >= 0 && Time.frameCount >= disableScreenshotModeAtFrame)
        {
            Find.ScreenshotModeHandler.Active = false;
            disableScreenshotModeAtFrame = -1;
        }
        TryTakePendingAutoEventPhoto();
        PhotoScreenshotCoordinator.Update();
        TryAutoTakeColonyPhoto();


    }
    public void TakePhoto(string name, string desc)
    {
       // 音效
       MADefOf.AM_Sound.PlayOneShotOnCamera();

        // The shutter sound plays even when an empty name stops the shot here.
        if (name.NullOrEmpty()) return;

        // The sanitized name is used both for the record and as the screenshot file name. If
        // sanitizing leaves nothing, a tick-based name keeps the shot going.
        string safeName = GenText.SanitizeFilename(name);
        if (safeName.NullOrEmpty())
        {
            safeName = $"photo_{DateTime.Now.Ticks}";
        }

        // Screenshot mode is left on for the capture and switched off 10 frames later by
        // GameComponentUpdate.
        Find.ScreenshotModeHandler.Active = true;

        datas.Add(new PhotoData(safeName, desc, GetGameDateString(Find.CurrentMap), GetColonyName(Find.CurrentMap)));

        // Reusing a name points at the same file. Dropping its missing mark and its cached
        // texture makes the album reload the new image instead of showing the old one.
        string path = GetPhotoPath(safeName);
        missingPhotoPaths.Remove(path);
        if (photoTextureCache.TryGetValue(path, out Texture2D cached) && cached != null)
        {
            UnityEngine.Object.Destroy(cached);
            photoTextureCache.Remove(path);
        }
        // The game's saved-to-path message is suppressed only when the setting explicitly
        // turns it off.
        if (PhotoMod.Settings != null && !PhotoMod.Settings.showSavedToPathMessage)
        {
            suppressMessageField?.SetValue(null, true);
        }
        ScreenshotTaker.TakeNonSteamShot(safeName);
        disableScreenshotModeAtFrame = Time.frameCount + 10;
    }

    public void TakePhoto_NoMetaDialog(string name, string desc)
    {
        PhotoScreenshotCoordinator.SuppressNextMetaDialog();
        TakePhoto(name, desc);
    }

    /// <summary>
    /// Returns false, and queues nothing, when either key is empty, when an event photo is already
    /// waiting, or when markKey was used before. The mark is recorded before the map checks, so a
    /// key that fails later in this method is still spent.
    /// </summary>
    public bool TryQueueAutoEventPhoto(string markKey, string eventLabelKey, LookTargets lookTargets, bool jumpToTargetMap = true, Pawn targetPawn = null)
    {
        if (markKey.NullOrEmpty() || eventLabelKey.NullOrEmpty())
        {
            return false;
        }

        if (pendingAutoEventPhotoFrame >= 0)
        {
            return false;
        }

        if (!TryAddAutoTakePhotoMark(markKey))
        {
            return false;
        }
        if (Prefs.DevMode)
        {
            Log.Message(lookTargets?.TryGetPrimaryTarget().ToString() + "," + targetPawn?.Label);
        }

        Map targetMap = Find.CurrentMap;
        IntVec3 targetCell = IntVec3.Invalid;
        if (lookTargets != null && lookTargets.IsValid)
        {
            var target = lookTargets.TryGetPrimaryTarget();
            if (Prefs.DevMode)
            {
                Log.Message(target.Thing?.spawnedTick.ToString() + "," + target.Cell.ToString() + "," + target.Map?.ToString());
            }
            if (target.IsValid)
            {
                // A target without a map keeps the current map, and an invalid or out-of-bounds
                // cell below falls back to the map centre.
                targetMap = target.Map ?? targetMap;
                targetCell = target.Cell;
            }
        }

        if (targetMap == null)
        {
            return false;
        }
        Find.ScreenshotModeHandler.Active = true;

        if (!targetCell.IsValid || !targetCell.InBounds(targetMap))
        {
            targetCell = targetMap.Center;
        }
        if (Prefs.DevMode)
        {
            Log.Message(targetCell + "," + targetMap);
        }
        if (jumpToTargetMap)
        {
            CameraJumper.TryJump(targetCell, targetMap, CameraJumper.MovementMode.Cut);
        }

        var settings = PhotoMod.Settings;
        // Without settings the zoom is 2. The 5-frame delay lets the camera cut and zoom take
        // effect before the shot.
        ApplyColonyPhotoZoom(settings?.eventPhotoZoom ?? 2f);
        pendingAutoEventPhotoFrame = Time.frameCount + 5;
        pendingAutoEventLabelKey = eventLabelKey;
        // A pawn under the look target takes precedence; targetPawn is used only when there is
        // none.
        target = lookTargets?.TryGetPrimaryTarget().Pawn;
        if (target == null)
        {
            target = targetPawn;
        }

        return true;
    }

    public bool HasAutoTakePhotoMark(string markKey)
    {
        return !markKey.NullOrEmpty() && autoTakePhotoMarks.Contains(markKey);
    }

    public bool TryAddAutoTakePhotoMark(string markKey)
    {
        if (markKey.NullOrEmpty())
        {
            return false;
        }

        if (autoTakePhotoMarks.Contains(markKey))
        {
            return false;
        }

        autoTakePhotoMarks.Add(markKey);
        return true;
    }

    /// <summary>
    /// Fires once the queued frame has passed and no screen fade is running. The queue is cleared
    /// before anything else, so each queued event gets exactly one attempt, even when a check below
    /// bails out.
    /// </summary>
    private void TryTakePendingAutoEventPhoto()
    {
        if (pendingAutoEventPhotoFrame < 0 || Time.frameCount < pendingAutoEventPhotoFrame || ScreenFader.IsFading())
        {
            return;
        }

        pendingAutoEventPhotoFrame = -1;
        string labelKey = pendingAutoEventLabelKey;
        pendingAutoEventLabelKey = string.Empty;
        if (labelKey.NullOrEmpty())
        {
            return;
        }
        var targetMap = Find.CurrentMap;
        if (targetMap == null)
        {
            return;
        }
        List<string> randomDescs = new List<string>();
        // Looks for labelKey_1 to labelKey_3 and picks a random one among those that have
        // translations. For example, if only _1 and _3 exist, it chooses between those two. With
        // none, the description starts empty.
        for (int i = 1; i < 4; i++)
        {
            var key = labelKey + "_" + i;
            if (key.CanTranslate())
            {
                randomDescs.Add(key.Translate(target));
            }
        }
        var desc = "";
        if (randomDescs.Any())
        {
            desc = randomDescs.RandomElement();
        }

        if (customDesc != null)
        {
            desc += customDesc;
            customDesc = null;
        }

        target = null;

        var name = labelKey.Translate().ToString();

        // The NoMetaDialog path stops the naming dialog from opening after an automatic event
        // shot.
        TakePhoto_NoMetaDialog(name, desc);
    }

    /// <summary>
    /// Checks in order: the missing set, then the cache, then whether the file exists, then decodes
    /// it. Any failure adds the path to the missing set so later frames skip the disk.
    /// </summary>
    public bool TryGetPhotoTexture(PhotoData data, out Texture2D texture)
    {
        texture = null;
        if (data == null || data.PathName.NullOrEmpty())
        {
            return false;
        }

        string safeName = GenText.SanitizeFilename(data.PathName);
        if (safeName.NullOrEmpty())
        {
            return false;
        }

        string path = GetPhotoPath(safeName);
        if (missingPhotoPaths.Contains(path))
        {
            return false;
        }

        if (photoTextureCache.TryGetValue(path, out texture) && texture != null)
        {
            return true;
        }

        if (!File.Exists(path))
        {
            missingPhotoPaths.Add(path);
            return false;
        }

        try
        {
            byte[] fileData = File.ReadAllBytes(path);
            // The 2x2 size is only a placeholder; LoadImage replaces it with the PNG's real size.
            var newTexture = new Texture2D(2, 2, TextureFormat.ARGB32, false);
            if (!newTexture.LoadImage(fileData))
            {
                UnityEngine.Object.Destroy(newTexture);
                missingPhotoPaths.Add(path);
                return false;
            }

            photoTextureCache[path] = newTexture;
            texture = newTexture;
            return true;
        }
        catch (Exception)
        {
            missingPhotoPaths.Add(path);
            return false;
        }
    }

    /// <summary>
    /// Looking up a photo relies on its file being stored in the game's screenshot folder under
    /// this name.
    /// </summary>
    private static string GetPhotoPath(string safeName)
    {
        return Path.Combine(GenFilePaths.ScreenshotFolderPath, $"{safeName}.png");
    }

    /// <summary>
    /// Works in two phases. One call moves the camera and sets pendingAutoColonyPhotoFrame, and a
    /// later call takes the shot. Nothing happens while an event photo label is pending, or when
    /// the interval is 0 or less.
    /// </summary>
    private void TryAutoTakeColonyPhoto()
    {
        if (Current.ProgramState != ProgramState.Playing || Current.Game == null || Find.TickManager == null)
        {
            return;
        }

        if (!pendingAutoEventLabelKey.NullOrEmpty())
        {
            return;
        }

        var settings = PhotoMod.Settings;
        if (settings == null || settings.colonyPhotoIntervalDays <= 0f)
        {
            return;
        }

        if (pendingAutoColonyPhotoFrame >= 0)
        {
            if (Time.frameCount >= pendingAutoColonyPhotoFrame)
            {
                pendingAutoColonyPhotoFrame = -1;
                var map = Find.CurrentMap;
                if (map == null || !map.IsPlayerHome)
                {
                    map = Find.RandomPlayerHomeMap;
                }

                if (map != null)
                {
                    string colonyPhotoTitle = GetAutoColonyPhotoTitle(map);
                    // The generated title serves as both the name and the description.
                    TakePhoto(colonyPhotoTitle, colonyPhotoTitle);
                }
            }
            return;
        }

        // Days are converted to ticks with a floor of 60. For example, 1.5 days × 60000 ticks =
        // 90000 ticks, while 0.0005 days would give 30 ticks and is raised to 60.
        int intervalTicks = Mathf.RoundToInt(settings.colonyPhotoIntervalDays * GenDate.TicksPerDay);
        intervalTicks = Mathf.Max(60, intervalTicks);
        int currentTick = Find.TickManager.TicksGame;
        if (nextAutoTakeColonyPhotoTick < 0)
        {
            nextAutoTakeColonyPhotoTick = currentTick + intervalTicks;
            return;
        }
        if (currentTick < nextAutoTakeColonyPhotoTick)
        {
            return;
        }

        nextAutoTakeColonyPhotoTick = currentTick + intervalTicks;

        var targetMap = Find.CurrentMap;
        if (targetMap == null || !targetMap.IsPlayerHome)
        {
            targetMap = Find.RandomPlayerHomeMap;
        }

        if (targetMap == null)
        {
            return;
        }

        IntVec3 targetCell;
        if (!TryGetColonyPhotoCell(targetMap, out targetCell))
        {
            targetCell = targetMap.Center;
        }

        CameraJumper.TryJump(targetCell, targetMap, CameraJumper.MovementMode.Cut);
        ApplyColonyPhotoZoom(settings.colonyPhotoZoom);
        Find.ScreenshotModeHandler.Active = true;

        pendingAutoColonyPhotoFrame = Time.frameCount + 1;
    }

    private static string GetAutoColonyPhotoTitle(Map map)
    {
        string colonyName = GetColonyName(map);
        string dateString = GetGameDateString(map);
        return "Photo.AutoColonyPhotoNameFormat".Translate(colonyName, dateString);
    }

    /// <summary>
    /// Uses the settlement name, then the map generator's label, then a translated fallback.
    /// </summary>
    private static string GetColonyName(Map map)
    {
        string colonyName = null;
        Settlement settlement = map?.Parent as Settlement;
        if (settlement != null)
        {
            colonyName = settlement.Name;
        }

        if (colonyName.NullOrEmpty())
        {
            colonyName = map?.Parent?.MapGeneratorDef?.label;
        }

        return colonyName ?? "Photo.AutoColonyFallbackName".Translate();
    }

    /// <summary>
    /// The date is local to the map's longitude. Days of the quadrum are 0-based in GenDate, so 1
    /// is added to start at 1.
    /// </summary>
    private static string GetGameDateString(Map map)
    {
        if (Find.TickManager == null || Find.WorldGrid == null || map == null)
        {
            return "Photo.AutoColonyDateFormat".Translate(0, "?", "?", 0);
        }

        var absTicks = Find.TickManager.TicksAbs;
        Vector2 longLat = Find.WorldGrid.LongLatOf(map.Tile);
        float longitude = longLat.x;
        int year = GenDate.Year(absTicks, longitude);
        string quadrum = GenDate.Quadrum(absTicks, longitude).Label();
        int dayOfQuadrum = GenDate.DayOfQuadrum(absTicks, longitude) + 1;
        return "Photo.AutoColonyDateFormat".Translate(year, quadrum, dayOfQuadrum);
    }

    public static void ApplyColonyPhotoZoom(float zoomValue)
    {
        if (Find.CameraDriver == null)
        {
            return;
        }

        // Maps the 0–10 setting onto camera sizes 11–60. For example, 2 gives 11 + 49 × 0.2 =
        // 20.8. Mathf.Lerp clamps, so values above 10 stay at 60.
        float rootSize = Mathf.Lerp(11f, 60f, zoomValue / 10f);
        Find.CameraDriver.SetRootSize(rootSize);
    }

    /// <summary>
    /// Picks a random colony centre spot when the map has any. Otherwise it uses the centre of the
    /// home area, and false leaves the caller to use the map centre.
    /// </summary>
    private bool TryGetColonyPhotoCell(Map map, out IntVec3 cell)
    {
        var centerDef = MADefOf.MA_ColonyCenterSpot;
        if (centerDef != null)
        {
            var spots = map.listerThings.ThingsOfDef(centerDef);
            if (!spots.NullOrEmpty())
            {
                var spot = spots[Rand.Range(0, spots.Count)];
                cell = spot.Position;
                return true;
            }
        }

        return TryGetHomeAreaCenter(map, out cell);
    }

    /// <summary>
    /// Averages the home area cells. For example, (10,20) and (12,24) give (11,22). The average can
    /// fall outside the home area, as with a ring shape, and only out-of-bounds results fall back
    /// to the map centre. Sums use long so large areas cannot overflow int.
    /// </summary>
    private static bool TryGetHomeAreaCenter(Map map, out IntVec3 cell)
    {
        cell = IntVec3.Invalid;
        var homeArea = map.areaManager?.Home;
        if (homeArea == null || homeArea.TrueCount <= 0)
        {
            return false;
        }

        int count = 0;
        long sumX = 0L;
        long sumZ = 0L;
        foreach (var homeCell in homeArea.ActiveCells)
        {
            sumX += homeCell.x;
            sumZ += homeCell.z;
            count++;
        }

        if (count <= 0)
        {
            return false;
        }

        cell = new IntVec3(Mathf.RoundToInt(sumX / (float)count), 0, Mathf.RoundToInt(sumZ / (float)count));
        if (!cell.InBounds(map))
        {
            cell = map.Center;
        }

        return true;
    }

    public override void ExposeData()
    {
        base.ExposeData();
        // Prunes only when saving, walking backwards so RemoveAt doesn't skip the following
        // record. A dropped record's texture is destroyed and its path marked missing.
        if (Scribe.mode == LoadSaveMode.Saving && datas != null)
        {
            for (int i = datas.Count - 1; i >= 0; i--)
            {
                var data = datas[i];
                if (data == null || data.PathName.NullOrEmpty())
                {
                    datas.RemoveAt(i);
                    continue;
                }

                string safeName = GenText.SanitizeFilename(data.PathName);
                if (safeName.NullOrEmpty())
                {
                    datas.RemoveAt(i);
                    continue;
                }

                string path = GetPhotoPath(safeName);
                if (!File.Exists(path))
                {
                    datas.RemoveAt(i);
                    missingPhotoPaths.Add(path);
                    if (photoTextureCache.TryGetValue(path, out Texture2D cached) && cached != null)
                    {
                        UnityEngine.Object.Destroy(cached);
                    }
                    photoTextureCache.Remove(path);
                }
            }
        }

        Scribe_Collections.Look(ref datas, "datas", LookMode.Deep);
        Scribe_Collections.Look(ref autoTakePhotoMarks, "autoTakePhotoMarks", LookMode.Value);
        Scribe_Values.Look(ref nextAutoTakeColonyPhotoTick, "nextAutoTakeColonyPhotoTick", -1);
        Scribe_Values.Look(ref pendingAutoEventPhotoFrame, "pendingAutoEventPhotoFrame", 0);
        // Frame numbers restart with each session, so a photo pending in the save is due at once.
        if (Scribe.mode == LoadSaveMode.LoadingVars) pendingAutoEventPhotoFrame = Math.Min(pendingAutoEventPhotoFrame, Time.frameCount);
        Scribe_Values.Look(ref pendingAutoEventLabelKey, "pendingAutoEventLabelKey");
        Scribe_Values.Look( ref customDesc, "customDesc");
        Scribe_References.Look(ref target, "target");
    }
}
