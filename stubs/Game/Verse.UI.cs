// Stand-in for the game's interface: windows drawn each frame, widgets that record what they draw
// and answer input a host scripts (UIScript), messages, the camera, screenshot mode and the
// screenshot key (ScreenshotTaker).
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Runtime.CompilerServices;
using RimWorld;
using Steamworks;
using UnityEngine;

namespace Verse
{
    /// <summary>
    /// Scripted input for the next frame, applied to the top window (the one with focus), and the
    /// record of what every window drew in the last frame. Input not taken in a frame is dropped.
    /// </summary>
    public static class UIScript
    {
        public static readonly List<string> drawn = new List<string>();
        private static readonly List<string> clicks = new List<string>();
        private static readonly List<string> toggles = new List<string>();
        private static readonly Dictionary<int, float> sliders = new Dictionary<int, float>();
        private static readonly Dictionary<int, string> typed = new Dictionary<int, string>();
        private static int imageClick = -1;
        private static bool screenshotKey;
        private static bool focus;
        private static int fieldIndex, sliderIndex, imageIndex;

        public static void Click(string label) => clicks.Add(label);
        public static void ClickImage(int index) => imageClick = index;
        /// <summary>Replaces the text of the top window's field number `field` (in drawing order).</summary>
        public static void Type(string text, int field = 0) => typed[field] = text;
        public static void Toggle(string label) => toggles.Add(label);
        public static void SetSlider(float value, int index = 0) => sliders[index] = value;
        public static void PressScreenshotKey() => screenshotKey = true;

        internal static bool TakeScreenshotKey() { bool k = screenshotKey; screenshotKey = false; return k; }

        internal static void BeginWindow(Window w, bool top)
        {
            focus = top;
            fieldIndex = sliderIndex = imageIndex = 0;
            drawn.Add("Window: " + w.GetType().Name);
        }

        internal static void EndFrame()
        {
            clicks.Clear(); toggles.Clear(); sliders.Clear(); typed.Clear();
            imageClick = -1;
            focus = false;
        }

        internal static bool Clicked(string label) => focus && clicks.Remove(label);
        internal static bool Toggled(string label) => focus && toggles.Remove(label);
        internal static bool ImageClicked() => focus && imageIndex++ == imageClick;
        internal static string Typed(string current)
        {
            int i = fieldIndex++;
            if (!focus || !typed.TryGetValue(i, out string text)) return current;
            typed.Remove(i);
            return text;
        }
        internal static float Slid(float current)
        {
            int i = sliderIndex++;
            if (!focus || !sliders.TryGetValue(i, out float v)) return current;
            sliders.Remove(i);
            return v;
        }
    }

    public enum GameFont { Tiny, Small, Medium }

    public static class Text
    {
        public static GameFont Font = GameFont.Small;
        public static TextAnchor Anchor = TextAnchor.UpperLeft;
        public static float LineHeight => Font == GameFont.Tiny ? 18f : Font == GameFont.Small ? 22f : 29f;
        private static float CharWidth => Font == GameFont.Tiny ? 6f : Font == GameFont.Small ? 7f : 10f;
        /// <summary>
        /// Width is the character count times a fixed width for each font and height is one line,
        /// where the game measures text with the font itself; for example, "Confirm" in Small gives
        /// 7 × 7 = 49 by 22 here.
        /// </summary>
        public static Vector2 CalcSize(string text) => new Vector2((text ?? "").Length * CharWidth, LineHeight);
        public static float CalcHeight(string text, float width)
        {
            int lines = 0;
            foreach (var part in (text ?? "").Split('\n'))
                lines += Math.Max(1, (int)Math.Ceiling(part.Length * CharWidth / Math.Max(1f, width)));
            return lines * LineHeight;
        }
    }

    public static class Widgets
    {
        public static void Label(Rect rect, string label) => UIScript.drawn.Add("Label: " + label);

        public static bool ButtonText(Rect rect, string label, bool drawBackground = true)
        {
            UIScript.drawn.Add("Button: " + label);
            return UIScript.Clicked(label);
        }

        public static bool ButtonImage(Rect butRect, Texture2D tex, bool doMouseoverSound = true)
        {
            UIScript.drawn.Add($"ImageButton: {tex?.width}x{tex?.height}");
            return UIScript.ImageClicked();
        }

        public static string TextField(Rect rect, string text)
        {
            text = UIScript.Typed(text);
            UIScript.drawn.Add("Field: " + text);
            return text;
        }

        public static string TextArea(Rect rect, string text, bool readOnly = false) => TextField(rect, text);

        public static void TextFieldNumericLabeled(Rect rect, string label, ref float val, ref string buffer, float min = 0f, float max = 1E+09f)
        {
            Label(rect, label);
            buffer = TextField(rect, buffer);
            if (float.TryParse(buffer, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out float v))
                val = Math.Min(max, Math.Max(min, v));
        }

        public static void CheckboxLabeled(Rect rect, string label, ref bool checkOn)
        {
            if (UIScript.Toggled(label)) checkOn = !checkOn;
            UIScript.drawn.Add($"Checkbox: {label} = {checkOn}");
        }

        public static float HorizontalSlider(Rect rect, float value, float min, float max)
        {
            value = Math.Min(max, Math.Max(min, UIScript.Slid(value)));
            UIScript.drawn.Add("Slider: " + value);
            return value;
        }

        public static void DrawTextureFitted(Rect outerRect, Texture tex, float scale, float alpha) =>
            UIScript.drawn.Add($"Texture: {tex?.width}x{tex?.height}");
        /// <summary>
        /// DrawBoxSolid and DrawBox draw nothing here, where the game paints the rectangle; the
        /// scroll view calls likewise neither clip nor offset their contents, so every widget
        /// inside is recorded and answers input whatever the scroll position.
        /// </summary>
        public static void DrawBoxSolid(Rect rect, Color color) { }
        public static void DrawBox(Rect rect, int thickness = 1, Texture2D lineTexture = null) { }
        public static void BeginScrollView(Rect outRect, ref Vector2 scrollPosition, Rect viewRect, bool showScrollbars = true) { }
        public static void EndScrollView() { }
    }

    public class Listing_Standard
    {
        private Rect rect;
        private float curY;

        public void Begin(Rect rect) { this.rect = rect; curY = 0f; }
        public void End() { }
        public void Gap(float gapHeight = 12f) => curY += gapHeight;

        public Rect GetRect(float height)
        {
            var r = new Rect(rect.x, rect.y + curY, rect.width, height);
            curY += height;
            return r;
        }

        public void Label(string label) => Widgets.Label(GetRect(Text.CalcHeight(label, rect.width)), label);
        public void CheckboxLabeled(string label, ref bool checkOn) => Widgets.CheckboxLabeled(GetRect(Text.LineHeight), label, ref checkOn);
        public float Slider(float val, float min, float max) => Widgets.HorizontalSlider(GetRect(22f), val, min, max);
    }

    public static class SolidColorMaterials
    {
        public static Texture2D NewSolidColorTexture(Color color) => new Texture2D(1, 1) { color = color };
    }

    public abstract class Window
    {
        public bool doCloseX, absorbInputAroundWindow, closeOnClickedOutside, forcePause;
        public bool closeOnAccept = true, closeOnCancel = true, drawInScreenshotMode = true, preventCameraMotion = true;
        public Rect windowRect;
        public virtual Vector2 InitialSize => new Vector2(500f, 500f);
        protected virtual float Margin => 18f;
        public abstract void DoWindowContents(Rect inRect);
        public virtual void PreOpen() { }
        public virtual void PostOpen() { }
        public virtual void PreClose() { }
        public virtual void PostClose() { }
        public virtual void Close(bool doCloseSound = true) => Find.WindowStack.TryRemove(this, doCloseSound);
        internal Rect InnerRect => new Rect(0f, 0f, windowRect.width - Margin * 2, windowRect.height - Margin * 2);
    }

    public class WindowStack
    {
        private readonly List<Window> windows = new List<Window>();
        public bool gameStartDialogOpen;
        public IList<Window> Windows => windows.AsReadOnly();
        public int Count => windows.Count;
        public Window Top => windows.LastOrDefault();

        public void Add(Window window)
        {
            window.PreOpen();
            var size = window.InitialSize;
            window.windowRect = new Rect((Screen.width - size.x) / 2f, (Screen.height - size.y) / 2f, size.x, size.y);
            windows.Add(window);
            window.PostOpen();
        }

        public bool IsOpen(Window window) => windows.Contains(window);
        public bool IsOpen(Type type) => windows.Any(w => type.IsInstanceOfType(w));
        public bool IsOpen<T>() => IsOpen(typeof(T));

        /// <summary>
        /// doCloseSound is ignored, so no sound is played on removal, while the game plays the
        /// window's close sound when it is true.
        /// </summary>
        public bool TryRemove(Window window, bool doCloseSound = true)
        {
            if (!windows.Contains(window)) return false;
            window.PreClose();
            windows.Remove(window);
            window.PostClose();
            return true;
        }

        public bool TryRemove(Type type, bool doCloseSound = true)
        {
            var w = windows.FirstOrDefault(x => type.IsInstanceOfType(x));
            return w != null && TryRemove(w, doCloseSound);
        }

        /// <summary>Draws every open window, bottom to top; the top one gets the scripted input.</summary>
        public void WindowStackOnGUI()
        {
            UIScript.drawn.Clear();
            foreach (var w in windows.ToList())
            {
                if (!windows.Contains(w) || (!w.drawInScreenshotMode && Find.ScreenshotModeHandler.Active)) continue;
                UIScript.BeginWindow(w, w == Top);
                w.DoWindowContents(w.InnerRect);
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Notify_GameStartDialogClosed()
        {
            gameStartDialogOpen = false;
        }
    }

    /// <summary>The mod's settings page, as the game's mod options open it; closing it writes the settings.</summary>
    public class Dialog_ModSettings : Window
    {
        private readonly Mod mod;
        public Dialog_ModSettings(Mod mod) { this.mod = mod; doCloseX = true; }
        public override Vector2 InitialSize => new Vector2(900f, 700f);
        public override void DoWindowContents(Rect inRect)
        {
            Widgets.Label(new Rect(0f, 0f, inRect.width, 35f), mod.SettingsCategory());
            mod.DoSettingsWindowContents(new Rect(0f, 40f, inRect.width, inRect.height - 40f));
        }
        public override void PreClose() => mod.WriteSettings();
    }

    public class Message
    {
        public string text;
        public MessageTypeDef def;
        public LookTargets lookTargets;
        public override string ToString() => text;
    }

    public static class Messages
    {
        public static readonly List<Message> live = new List<Message>();
        /// <summary>
        /// historical is ignored in this stub, so nothing goes to a message archive as it does in
        /// the game; the message is only kept in live until Clear.
        /// </summary>
        public static void Message(string text, MessageTypeDef def, bool historical = true) =>
            live.Add(new Message { text = text, def = def });
        public static void Message(string text, LookTargets lookTargets, MessageTypeDef def, bool historical = true) =>
            live.Add(new Message { text = text, def = def, lookTargets = lookTargets });
        public static void Clear() => live.Clear();
    }

    public class ScreenshotModeHandler
    {
        public bool Active { get; set; }
    }

    public static class ScreenFader
    {
        public static int framesLeft;
        public static void StartFade(int frames) => framesLeft = frames;
        public static bool IsFading() => framesLeft > 0;
    }

    public static class LongEventHandler
    {
        private static readonly Queue<Action> queue = new Queue<Action>();
        public static bool ShouldWaitForEvent => queue.Count > 0;
        public static void QueueLongEvent(Action action) => queue.Enqueue(action);
        internal static void RunQueued() { while (queue.Count > 0) queue.Dequeue()(); }
    }

    public class CameraDriver
    {
        public IntVec3 position;
        public float rootSize = 24f;
        public void SetRootSize(float size) => rootSize = Math.Min(60f, Math.Max(11f, size));
        public void JumpToCurrentMapLoc(IntVec3 cell) => position = cell;
    }

    public static class CameraJumper
    {
        public enum MovementMode { Pan, Cut }
        public static MovementMode lastMode;

        /// <summary>
        /// The camera moves to the cell at once whatever the mode, where the game's Pan moves it
        /// gradually; the mode is only stored in lastMode so callers can check which one was asked
        /// for.
        /// </summary>
        public static void TryJump(IntVec3 cell, Map map, MovementMode mode = MovementMode.Pan)
        {
            if (map == null) return;
            Current.Game.currentMap = map;
            Find.CameraDriver.JumpToCurrentMapLoc(cell);
            lastMode = mode;
        }
    }

    /// <summary>The screenshot key: a Steam shot when Steam runs, else a PNG in the screenshot folder.</summary>
    public static class ScreenshotTaker
    {
        private static int lastShotFrame = -999;
        private static bool suppressMessage;

        public static void Update()
        {
            if (UIScript.TakeScreenshotKey()) TakeShot();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static void TakeShot()
        {
            lastShotFrame = Time.frameCount;
            if (SteamManager.Initialized) SteamScreenshots.TriggerScreenshot();
            else TakeNonSteamShot("screenshot_" + DateTime.Now.ToString("yyyyMMdd_HHmmss_fff"));
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void TakeNonSteamShot(string fileName)
        {
            // The file written is an image the size of the screen with every pixel zero, not a
            // capture of what the screen shows as in the game.
            string path = Path.Combine(GenFilePaths.ScreenshotFolderPath, fileName + ".png");
            Directory.CreateDirectory(GenFilePaths.ScreenshotFolderPath);
            File.WriteAllBytes(path, BlankPng(Screen.width, Screen.height));
            if (!suppressMessage) Messages.Message("Screenshot saved to " + path, MessageTypeDefOf.SilentInput, false);
            suppressMessage = false;
        }

        private static byte[] BlankPng(int w, int h)
        {
            var raw = new byte[(w * 3 + 1) * h];
            var body = new MemoryStream();
            using (var z = new DeflateStream(body, CompressionMode.Compress, true)) z.Write(raw, 0, raw.Length);
            uint a = 1, b = 0;
            foreach (byte x in raw) { a = (a + x) % 65521; b = (b + a) % 65521; }
            var idat = new MemoryStream();
            idat.WriteByte(0x78); idat.WriteByte(0x9C);
            body.WriteTo(idat);
            idat.Write(BE((b << 16) | a), 0, 4);
            var png = new MemoryStream();
            png.Write(new byte[] { 137, 80, 78, 71, 13, 10, 26, 10 }, 0, 8);
            Chunk(png, "IHDR", BE((uint)w).Concat(BE((uint)h)).Concat(new byte[] { 8, 2, 0, 0, 0 }).ToArray());
            Chunk(png, "IDAT", idat.ToArray());
            Chunk(png, "IEND", new byte[0]);
            return png.ToArray();
        }

        private static byte[] BE(uint v) => new[] { (byte)(v >> 24), (byte)(v >> 16), (byte)(v >> 8), (byte)v };

        private static void Chunk(Stream s, string type, byte[] data)
        {
            var td = System.Text.Encoding.ASCII.GetBytes(type).Concat(data).ToArray();
            uint crc = 0xFFFFFFFF;
            foreach (byte x in td)
            {
                crc ^= x;
                for (int k = 0; k < 8; k++) crc = (crc & 1) != 0 ? 0xEDB88320 ^ (crc >> 1) : crc >> 1;
            }
            s.Write(BE((uint)data.Length), 0, 4);
            s.Write(td, 0, td.Length);
            s.Write(BE(~crc), 0, 4);
        }
    }
}
