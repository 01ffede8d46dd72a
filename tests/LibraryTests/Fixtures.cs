using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.ExceptionServices;
using System.Threading;
using System.Collections.Concurrent;
using System.Windows.Forms;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace LibraryTests
{
    /// <summary>
    /// What the library tests share: a copy of the stub registry and a timer that closes the
    /// message boxes a test's path shows.
    /// </summary>
    internal static class Fixtures
    {
        private static bool registryReady;
        private static readonly BlockingCollection<Action> uiWork = new BlockingCollection<Action>();

        /// <summary>
        /// Runs action on the one thread that makes every control of the tests: Mono's X11 driver
        /// must not be entered from two threads.
        /// </summary>
        internal static void OnUiThread(Action action)
        {
            lock (uiWork)
            {
                if (uiThread == null)
                {
                    uiThread = new Thread(() => { foreach (Action work in uiWork.GetConsumingEnumerable()) work(); }) { IsBackground = true };
                    uiThread.SetApartmentState(ApartmentState.STA);
                    uiThread.Start();
                }
            }
            ExceptionDispatchInfo error = null;
            using (ManualResetEventSlim done = new ManualResetEventSlim())
            {
                uiWork.Add(() => { try { ClosingMessageBoxes(action, 2000); } catch (Exception e) { error = ExceptionDispatchInfo.Capture(e); } finally { done.Set(); } });
                done.Wait();
            }
            if (error != null) error.Throw();
        }

        private static Thread uiThread;
        private static int closerDepth;

        /// <summary>The games' registry: a copy of stubs/registry, so the tracked files stay as they are.</summary>
        internal static void UseStubRegistry()
        {
            if (registryReady) return;
            DirectoryInfo dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (!Directory.Exists(Path.Combine(dir.FullName, "stubs", "registry"))) dir = dir.Parent;
            string source = Path.Combine(dir.FullName, "stubs", "registry");
            string target = Path.Combine(Path.GetTempPath(), "registry-" + Guid.NewGuid().ToString("N"));
            foreach (string file in Directory.GetFiles(source, "*", SearchOption.AllDirectories))
            {
                string copy = target + file.Substring(source.Length);
                Directory.CreateDirectory(Path.GetDirectoryName(copy));
                File.Copy(file, copy);
            }
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", target);
            registryReady = true;
        }

        internal static string NewFolder()
        {
            string folder = Path.Combine(Path.GetTempPath(), "pkgs-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            return folder;
        }

        /// <summary>
        /// Runs action, closing each message box it shows; returns their captions. Every test on
        /// the UI thread runs under a slower one, so a box no test expects cannot hang the run.
        /// </summary>
        internal static List<string> ClosingMessageBoxes(Action action, int interval = 100)
        {
            List<string> captions = new List<string>();
            int depth = ++closerDepth;
            System.Windows.Forms.Timer closer = new System.Windows.Forms.Timer { Interval = interval };
            closer.Tick += (s, e) =>
            {
                if (depth != closerDepth) return;
                foreach (Form open in Application.OpenForms.Cast<Form>().ToList())
                    if (open.GetType().Name == "MessageBoxForm") { captions.Add(open.Text); open.Close(); }
            };
            closer.Start();
            try { action(); }
            finally { closer.Stop(); closerDepth--; }
            return captions;
        }
    }
}
