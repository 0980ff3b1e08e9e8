/*
 * Collects a name and a description for a photo in a modal window. On Confirm the name is trimmed
 * and an empty one is rejected with a message. If the window was built with SpecialAction, the
 * text goes there, as the album's edit button does. Otherwise it goes to
 * GameComponent_Photo.TakePhoto.
 */
using System;
using RimWorld;
using UnityEngine;
using Verse;

namespace Photo;

public class Dialog_TakePhotoMeta : Window
{
    public override Vector2 InitialSize => new Vector2(520f, 420f);

    public Action<string, string> SpecialAction;

    private string photoName = string.Empty;
    private string photoDesc = string.Empty;

    /// <summary>
    /// A null SpecialAction sends the confirmed text to GameComponent_Photo. Because closeOnAccept
    /// is false, the accept key does not close the window, so Confirm with its name check is the
    /// only way to finish with text.
    /// </summary>
    public Dialog_TakePhotoMeta(Action<string, string> SpecialAction = null)
    {
        this.SpecialAction = SpecialAction;
        doCloseX = true;
        absorbInputAroundWindow = true;
        closeOnAccept = false;
        closeOnCancel = true;
        closeOnClickedOutside = false;
        drawInScreenshotMode = false;
    }

    public override void DoWindowContents(Rect inRect)
    {
        float y = 0f;
        var labelRect = new Rect(0f, y, inRect.width, 24f);
        Widgets.Label(labelRect, "名称");
        y += 28f;

        var fieldRect = new Rect(0f, y, inRect.width, 30f);
        photoName = Widgets.TextField(fieldRect, photoName);
        y += 40f;

        var descLabelRect = new Rect(0f, y, inRect.width, 24f);
        Widgets.Label(descLabelRect, "描述");
        y += 28f;

        float buttonHeight = 35f;
        // The description area fills whatever is left between the labels above and the button row,
        // minus a 10 px gap. Here y is 96 (28 + 40 + 28), so an inRect 384 tall gives 384 - 96 -
        // 35 - 10 = 243.
        float descHeight = inRect.height - y - buttonHeight - 10f;
        var descRect = new Rect(0f, y, inRect.width, descHeight);
        photoDesc = Widgets.TextArea(descRect, photoDesc);

        var buttonRect = new Rect(0f, inRect.height - buttonHeight, inRect.width, buttonHeight);
        float buttonWidth = 120f;
        // Both buttons are right-aligned with a 10 px gap, Confirm on the left at width - 250 and
        // Cancel at width - 120.
        var confirmButtonRect = new Rect(buttonRect.width - buttonWidth * 2 - 10f, buttonRect.y, buttonWidth, buttonHeight);
        var cancelButtonRect = new Rect(buttonRect.width - buttonWidth, buttonRect.y, buttonWidth, buttonHeight);

        if (Widgets.ButtonText(confirmButtonRect, "Confirm".Translate()))
        {
            // Trimming before the check means a name of only spaces is rejected too, and the
            // window stays open for another try.
            photoName = photoName.Trim();
            if (photoName.NullOrEmpty())
            {
                Messages.Message("EmptyName".Translate(), MessageTypeDefOf.RejectInput, false);
                return;
            }
            if (SpecialAction != null)
            {
                SpecialAction(photoName, photoDesc);
            }
            else if (Current.Game != null)
            {
                GameComponent_Photo.Instance?.TakePhoto(photoName, photoDesc);
            }
            Close();
        }

        if (Widgets.ButtonText(cancelButtonRect, "Cancel".Translate()))
        {
            Close();
        }
    }
}
