using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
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

        /// <summary>Runs action, closing each message box it shows; returns their captions.</summary>
        internal static List<string> ClosingMessageBoxes(Action action)
        {
            List<string> captions = new List<string>();
            Timer closer = new Timer { Interval = 100 };
            closer.Tick += (s, e) =>
            {
                foreach (Form open in Application.OpenForms.Cast<Form>().ToList())
                    if (open.GetType().Name == "MessageBoxForm") { captions.Add(open.Text); open.Close(); }
            };
            closer.Start();
            try { action(); }
            finally { closer.Stop(); }
            return captions;
        }
    }
}
