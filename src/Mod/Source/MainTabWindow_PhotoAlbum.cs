/*
 * Main tab showing the selected photo large on the left, with its name, place and time, a
 * scrollable description, and Delete and Edit buttons. A scrolling column of thumbnails on the
 * right selects photos. Textures come through GameComponent_Photo's cache on every frame. A record
 * whose image can't be loaded loses the selection and is left out of the column. The column's
 * height is measured while drawing and used for the next frame's scroll view.
 */
using System.Linq;
using RimWorld;
using UnityEngine;
using Verse;


namespace Photo;

public class MainTabWindow_PhotoAlbum : MainTabWindow
{
    /// <summary>
    /// Height of the thumbnail column measured on the previous frame; it is 0 before the first
    /// draw.
    /// </summary>
    public float height;
    public PhotoData curData;

    private Vector2 scrollPosition;

    public override Vector2 RequestedTabSize => new Vector2(1610f, 720f);

    public override MainTabWindowAnchor Anchor => MainTabWindowAnchor.Left;

    public Texture2D Frame;
    public Color FrameColor;

    public MainTabWindow_PhotoAlbum()
    {

        Frame = SolidColorMaterials.NewSolidColorTexture(new Color(0.11764706f, 0.13333334f, 0.14901961f));
        FrameColor = new Color(0.11764706f, 0.13333334f, 0.14901961f);
        preventCameraMotion = false;
    }

    public override void PostOpen()
    {
        base.PostOpen();
        var comp = GameComponent_Photo.Instance;
        if (comp.Datas.Any())
        {
            curData = comp.Datas.Last();
        }
    }
    public override void DoWindowContents(Rect inRect)
    {
        float columnWidth = 250;
        var comp = GameComponent_Photo.Instance;
        // Leaves the right-hand 265 px for the thumbnail column and 75 px at the bottom for the
        // info box and buttons.
        var photoPosRect = new Rect(5, 0, inRect.width - columnWidth - 15, inRect.height - 65 - 10);
        if (curData == null)
        {
            Text.Font = GameFont.Medium;
            Text.Anchor = TextAnchor.MiddleCenter;
            Widgets.Label(photoPosRect, "NoCurPhotoData".Translate());
            Text.Font = GameFont.Small;
            Text.Anchor = TextAnchor.UpperLeft;

        }
        else
        {
            Text.Font = GameFont.Small;
            if (comp.TryGetPhotoTexture(curData, out var texture))
            {
                Widgets.DrawTextureFitted(photoPosRect, texture, 1f, 1f);


                var photoDataPos = new Rect(photoPosRect.x, photoPosRect.yMax + 10f,
                    photoPosRect.width - 150, inRect.height - photoPosRect.height);
                var changeRect = new Rect(photoDataPos.xMax + 5, photoDataPos.y, 140, photoDataPos.height / 2 - 5);
                Widgets.DrawBoxSolid(photoDataPos, FrameColor);
                Widgets.DrawBox(photoDataPos, 1, Frame);
                photoDataPos.height /= 2;
                photoDataPos.x += 5;
                photoDataPos.width -= 10;
                Widgets.Label(photoDataPos, curData.name);
                Text.Anchor = TextAnchor.UpperRight;
                Widgets.Label(photoDataPos, "PhotoDataTimeAndLocation".Translate(curData.location, curData.time));
                Text.Anchor = TextAnchor.UpperLeft;
                photoDataPos.y += photoDataPos.height;
                Text.Font = GameFont.Tiny;
                float descHeight = Text.CalcHeight(curData.desc, photoDataPos.width - 16);
                Widgets.BeginScrollView(photoDataPos, ref descPos, new Rect(0, 0, photoDataPos.width - 16, descHeight));
                Widgets.Label(new Rect(0, 0, photoDataPos.width - 16, descHeight), curData.desc);
                Widgets.EndScrollView();
                Text.Font = GameFont.Small;
                if (Widgets.ButtonText(changeRect, "DeletePhoto".Translate()))
                {
                    // Only the record is removed from the list; the PNG stays in the screenshot
                    // folder.
                    comp.Datas.Remove(curData);
                    curData = null;
                }

                changeRect.y += changeRect.height + 5;
                if (Widgets.ButtonText(changeRect, "EditPhoto".Translate()) && curData != null)
                {
                    // The delegate reads curData when Confirm is pressed, not when the dialog
                    // opens, so the edit goes to whatever is selected at that moment.
                    Find.WindowStack.Add(new Dialog_TakePhotoMeta(delegate (string n, string d)
                    {
                        curData.Rename(n);
                        curData.desc = d;
                    }));
                }
            }
            else
            {
                // An unreadable image clears the selection, so the next frame shows the
                // empty-state label.
                curData = null;
            }
        }

        var scrollPos = new Rect(inRect.xMax - columnWidth - 10, 5, columnWidth + 20, inRect.height - 10);

        Widgets.BeginScrollView(scrollPos, ref scrollPosition, new Rect(0f, 0f, scrollPos.width - 18f, height));
        var panelRect = new Rect(5f, 5f, scrollPos.width - 20, 0);
        Text.Font = GameFont.Small;
        Text.Anchor = TextAnchor.MiddleCenter;

        foreach (var data in comp.Datas)
        {
            if (comp.TryGetPhotoTexture(data, out var texture))
            {
                // Keeps the aspect ratio. With a column width of 250, a 1920×1080 image gets a
                // height of 250 × 1080 / 1920 ≈ 140.6.
                panelRect.height = panelRect.width * texture.height / texture.width;
                if (Widgets.ButtonImage(panelRect, texture, true))
                {
                    curData = data;
                }

                panelRect.y += panelRect.height + 5;
                panelRect.height = Text.CalcHeight(data.name, panelRect.width);
                Widgets.Label(panelRect, data.name);
                panelRect.y += panelRect.height + 10;
            }
        }

        Widgets.EndScrollView();
        // Stored after the loop so the next frame's scroll view knows the full height of the list.
        height = panelRect.y;

        Text.Font = GameFont.Small;
        Text.Anchor = TextAnchor.UpperLeft;
    }

    private Vector2 descPos;
}
