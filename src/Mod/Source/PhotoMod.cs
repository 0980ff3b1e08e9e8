/*
 * Loads PhotoSettings once, when the mod is constructed, into the static Settings that
 * GameComponent_Photo reads. It also draws the settings page: two checkboxes, a numeric field for
 * the colony photo interval, and two zoom sliders from 0 to 10, which ApplyColonyPhotoZoom turns
 * into camera sizes.
 */
using UnityEngine;
using Verse;

namespace Photo;

public class PhotoMod : Mod
{
    public static PhotoSettings Settings { get; private set; }

    public PhotoMod(ModContentPack content) : base(content)
    {
        Settings = GetSettings<PhotoSettings>();
    }

    public override string SettingsCategory()
    {
        return "Photo.ModName".Translate();
    }

    public override void DoSettingsWindowContents(Rect inRect)
    {
        var listing = new Listing_Standard();
        listing.Begin(inRect);
        listing.CheckboxLabeled("Photo.Settings.AutoJumpShoot".Translate(),
            ref Settings.autoJumpAndShootOnMajorThreat);
        listing.Gap();
        listing.CheckboxLabeled("Photo.Settings.ShowSavedToPathMessage".Translate(), ref Settings.showSavedToPathMessage);

        listing.Gap();
        // Seeds the text buffer from the stored value, so the field shows it with one decimal the
        // first time the page is drawn.
        if (Settings.colonyPhotoIntervalDaysBuffer.NullOrEmpty())
        {
            Settings.colonyPhotoIntervalDaysBuffer = Settings.colonyPhotoIntervalDays.ToString("0.0");
        }
        Rect intervalRect = listing.GetRect(Text.LineHeight);
        var colonyIntervalTipStr = "Photo.Settings.ColonyInterval".Translate();
        intervalRect.width = colonyIntervalTipStr.GetWidthCached() + 300f;
        // Accepts 0 to 9999 days. A value of 0 turns the periodic colony photo off.
        Widgets.TextFieldNumericLabeled(intervalRect, colonyIntervalTipStr,
            ref Settings.colonyPhotoIntervalDays, ref Settings.colonyPhotoIntervalDaysBuffer, 0f, 9999f);
        listing.Gap();
        listing.Label("Photo.Settings.ColonyZoom".Translate(Settings.colonyPhotoZoom.ToString()));
        // The slider result is written straight back, so changes apply to the next automatic photo
        // without any separate save step here.
        Settings.colonyPhotoZoom = listing.Slider(Settings.colonyPhotoZoom, 0f, 10f);

        listing.Gap();
        listing.Label("Photo.Settings.EventZoom".Translate(Settings.eventPhotoZoom.ToString()));
        Settings.eventPhotoZoom = listing.Slider(Settings.eventPhotoZoom, 0f, 10f);
        listing.End();
    }
}
