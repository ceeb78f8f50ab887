/*
 * Builds a throwaway machine layout for end-to-end uninstaller tests. Each instance makes its own
 * random folder under temp with the folders the uninstaller reads. It writes registry values and
 * records each key so that Dispose can delete it and any parent left empty. Run starts the built
 * uninstaller under mono with its working folder and environment variables pointed into this
 * folder. Calls reads back the log that the programs run by the uninstaller leave in temp.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using Microsoft.Win32;
using Xunit;

// The tests share the registry, so none run in parallel.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace UninstallHPSA.Tests
{
    /// <summary>
    /// A scratch folder that stands in for the machine the uninstaller runs on: its Program Files
    /// folder (relative to the working folder under Mono), programdata, localAppdata and temp, and
    /// the registry keys it holds. Dispose removes what it made.
    /// </summary>
    public class Scratch : IDisposable
    {
        /// <summary>
        /// This is the same segment Tasks.set64BitPath returns, so the keys written here are the
        /// ones the uninstaller reads.
        /// </summary>
        public static readonly string Wow = Environment.Is64BitOperatingSystem ? @"Wow6432Node\" : "";
        // Lower case, as Mono's registry gives key names back.
        public const string SupportAssistantCode = "{5e5d7a1c-0000-4000-8000-00000000a551}";
        public const string HealthCheckCode = "{5e5d7a1c-0000-4000-8000-0000000000ac}";
        /// <summary>
        /// The trailing backslash lets a product code be appended directly to form its Uninstall
        /// subkey.
        /// </summary>
        public static readonly string UninstallPath = @"SOFTWARE\" + Wow + @"Microsoft\Windows\CurrentVersion\Uninstall\";

        /// <summary>
        /// A random name gives each test its own folder, so leftovers from one test cannot reach
        /// another.
        /// </summary>
        public readonly string Root = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        public readonly string ProgramFiles;
        public readonly string Temp;
        /// <summary>
        /// Each entry pairs the hive with the subkey path written to it. A key written twice is
        /// recorded twice, which is harmless because the delete in Dispose ignores a missing key.
        /// </summary>
        private readonly List<Tuple<RegistryKey, string>> madeKeys = new List<Tuple<RegistryKey, string>>();

        public Scratch()
        {
            // This matches where getMellaDorPath lands when the Program Files path is empty and
            // the working folder is Root. " (x86)" and the subfolder are then resolved under Root.
            ProgramFiles = Path.Combine(Root, Environment.Is64BitOperatingSystem ? " (x86)" : "", "MellaDor");
            Temp = Path.Combine(Root, "temp");
            Directory.CreateDirectory(Temp);
        }

        /// <summary>
        /// A relative path maps under Root; for example, this["programdata"] gives
        /// Root\programdata. Run uses this for its environment variables.
        /// </summary>
        public string this[string relativePath]
        {
            get { return Path.Combine(Root, relativePath); }
        }

        public void AddFile(string path)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllText(path, "");
        }

        /// <summary>Copies the tool stand-in to path, as the product's own tool.</summary>
        public void AddTool(string path)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.Copy(Path.Combine(Windir, "system32", "msiexec.exe"), path);
        }

        public static string Windir
        {
            get
            {
                string dir = AppDomain.CurrentDomain.BaseDirectory;
                // This walks up from the test binaries' folder through each parent until one holds
                // stubs\windows\system32.
                while (!Directory.Exists(Path.Combine(dir, "stubs", "windows", "system32")))
                {
                    dir = Path.GetDirectoryName(dir);
                }
                return Path.Combine(dir, "stubs", "windows");
            }
        }

        public void SetValue(RegistryKey hive, string path, string name, object value)
        {
            madeKeys.Add(Tuple.Create(hive, path));
            using (RegistryKey key = hive.CreateSubKey(path))
            {
                key.SetValue(name, value);
            }
        }

        /// <summary>
        /// The result is null when the key is missing, instead of an exception.
        /// </summary>
        public static object GetValue(RegistryKey hive, string path, string name)
        {
            using (RegistryKey key = hive.OpenSubKey(path))
            {
                return key == null ? null : key.GetValue(name);
            }
        }

        public static bool KeyExists(RegistryKey hive, string path)
        {
            using (RegistryKey key = hive.OpenSubKey(path))
            {
                return key != null;
            }
        }

        /// <summary>Registers a product in the Uninstall key as its installer would.</summary>
        public void Register(string code, string displayName)
        {
            SetValue(Registry.LocalMachine, UninstallPath + code, "DisplayName", displayName);
        }

        /// <summary>Runs the built uninstaller as a user starts it, in the scratch folder.</summary>
        public int Run(string arguments)
        {
            // The path to the executable is quoted so that spaces in it survive, and the arguments
            // are passed through unchanged.
            ProcessStartInfo info = new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UninstallHPSA.exe") + "\" " + arguments);
            info.UseShellExecute = false;
            // The working folder is Root so that a relative Program Files path in Tasks resolves
            // into this scratch folder.
            info.WorkingDirectory = Root;
            info.EnvironmentVariables["temp"] = Temp;
            // remProduct builds msiexec's path from windir, so the uninstaller runs the msiexec
            // found under the stubs folder.
            info.EnvironmentVariables["windir"] = Windir;
            info.EnvironmentVariables["programdata"] = this["programdata"];
            info.EnvironmentVariables["localAppdata"] = this["localappdata"];
            info.EnvironmentVariables["programfiles"] = this["pf"];
            info.EnvironmentVariables["programfiles(x86)"] = this["pf86"];
            // MONO_IOMAP=all lets Mono resolve the uninstaller's backslash paths and mixed-case
            // names on a case-sensitive file system.
            info.EnvironmentVariables["MONO_IOMAP"] = "all";
            // The en_US locale gives the uninstaller an English UI culture.
            info.EnvironmentVariables["LANG"] = "en_US.UTF-8";
            using (Process uninstaller = Process.Start(info))
            {
                uninstaller.WaitForExit();
                return uninstaller.ExitCode;
            }
        }

        public string Calls
        {
            get
            {
                string log = Path.Combine(Temp, "calls.log");
                // An empty string means nothing wrote to the log in the temp folder.
                return File.Exists(log) ? File.ReadAllText(log) : "";
            }
        }

        public void Dispose()
        {
            foreach (Tuple<RegistryKey, string> made in madeKeys)
            {
                string path = made.Item2;
                // Passing false means a key that is already gone, or recorded twice, does not
                // throw.
                made.Item1.DeleteSubKeyTree(path, false);
                // Then each parent left empty, up to Software.
                while ((path = path.Substring(0, path.LastIndexOf('\\'))).Contains("\\"))
                {
                    using (RegistryKey key = made.Item1.OpenSubKey(path))
                    {
                        if (key != null && (key.SubKeyCount > 0 || key.ValueCount > 0))
                        {
                            break;
                        }
                    }
                    made.Item1.DeleteSubKey(path, false);
                }
            }
            // The scratch folder is removed last, together with everything in it.
            Directory.Delete(Root, true);
        }
    }
}
