// Stand-in for Steam and its callbacks: a screenshot request made through SteamScreenshots is
// answered by a ScreenshotReady_t callback on the next frame, and a host may raise one itself.
using System;
using System.Collections.Generic;

namespace Steamworks
{
    public struct ScreenshotReady_t
    {
        public uint m_hLocal;
    }

    public class Callback<T>
    {
        public delegate void DispatchDelegate(T param);

        private static readonly List<Callback<T>> registered = new List<Callback<T>>();
        private readonly DispatchDelegate func;

        private Callback(DispatchDelegate func) { this.func = func; }

        public static Callback<T> Create(DispatchDelegate func)
        {
            var cb = new Callback<T>(func);
            registered.Add(cb);
            return cb;
        }

        /// <summary>Delivers a callback to every handler created for T, as Steam does.</summary>
        public static void Raise(T param)
        {
            foreach (var cb in registered.ToArray()) cb.func(param);
        }
    }

    public static class SteamManager
    {
        /// <summary>Off unless a host turns Steam on.</summary>
        public static bool Initialized;
    }

    public static class SteamScreenshots
    {
        private static readonly Queue<uint> pending = new Queue<uint>();
        public static int triggered;

        public static void TriggerScreenshot()
        {
            triggered++;
            pending.Enqueue((uint)triggered);
        }

        /// <summary>Called once per frame: reports the shots requested since the last call.</summary>
        public static void RunCallbacks()
        {
            while (pending.Count > 0) Callback<ScreenshotReady_t>.Raise(new ScreenshotReady_t { m_hLocal = pending.Dequeue() });
        }
    }
}
