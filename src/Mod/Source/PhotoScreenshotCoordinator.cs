/*
 * Decides when the naming dialog opens after a screenshot. NotifyAfterTakeShot records whether
 * Steam took the shot. Steam shots wait for Steam's ScreenshotReady callback, while other shots
 * open the dialog one frame after the reported frame through Update, which GameComponent_Photo
 * calls every frame. SuppressNextMetaDialog makes the next opening attempt do nothing, until a
 * key shot is announced (automatic photos never announce theirs, so the flag must not eat it).
 */
using Steamworks;
using UnityEngine;
using Verse;

namespace Photo;

public static class PhotoScreenshotCoordinator
{
    private static bool waitingSteamShot;
    private static int waitingNonSteamOpenFrame = -1;
    private static Callback<ScreenshotReady_t> screenshotReadyCallback;
    private static bool suppressNextDialog;

    public static void SuppressNextMetaDialog()
    {
        suppressNextDialog = true;
    }

    public static void NotifyAfterTakeShot(bool usedSteamShot, int lastShotFrameAfter)
    {
        suppressNextDialog = false;
        if (usedSteamShot)
        {
            waitingSteamShot = true;
            waitingNonSteamOpenFrame = -1;
        }
        else
        {
            waitingSteamShot = false;
            waitingNonSteamOpenFrame = lastShotFrameAfter + 1;
        }
    }

    public static void Update()
    {
        if (waitingNonSteamOpenFrame >= 0 && Time.frameCount >= waitingNonSteamOpenFrame)
        {
            waitingNonSteamOpenFrame = -1;
            TryOpenDialog();
        }
    }

    /// <summary>
    /// Keeping the Callback in a static field holds a reference to it for as long as the class
    /// lives.
    /// </summary>
    static PhotoScreenshotCoordinator()
    {
        screenshotReadyCallback = Callback<ScreenshotReady_t>.Create(OnScreenshotReady);
    }

    private static void OnScreenshotReady(ScreenshotReady_t param)
    {
        // Callbacks for screenshots that weren't announced through NotifyAfterTakeShot are
        // ignored.
        if (!waitingSteamShot)
        {
            return;
        }

        waitingSteamShot = false;
        TryOpenDialog();
    }

    private static void TryOpenDialog()
    {
        // The suppress flag is used up by the first attempt, before the other checks, so a skipped
        // attempt still clears it.
        if (suppressNextDialog)
        {
            suppressNextDialog = false;
            return;
        }
        if (LongEventHandler.ShouldWaitForEvent)
        {
            return;
        }

        if (Current.ProgramState != ProgramState.Playing || Current.Game == null)
        {
            return;
        }

        // At most one naming dialog is open at a time.
        if (Find.WindowStack.IsOpen(typeof(Dialog_TakePhotoMeta)))
        {
            return;
        }

        Find.WindowStack.Add(new Dialog_TakePhotoMeta());
    }
}
