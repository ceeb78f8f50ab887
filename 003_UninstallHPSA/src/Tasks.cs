/*
 * Static helpers for the uninstaller. They find the install folders and the Uninstall registry
 * entries, and on a 64-bit system they use the Wow6432Node branch of the registry. They run
 * msiexec and other tools hidden and wait for them, stop a tray process, remove its Run entry and
 * delete files. Product codes from findProductCode are what remProduct and remOtherMSI pass to
 * msiexec. Most helpers catch every exception so that a missing product, key or tool does not stop
 * the caller. Neither deleteFiles overload catches anything.
 */
using System;
using System.IO;
using System.Diagnostics;
using System.Globalization;
using Microsoft.Win32;

namespace UninstallHPSA
{
    static class Tasks
    {
        internal static Boolean is64BitSystem()
        {
            return Environment.Is64BitOperatingSystem;
        }

        /// <summary>
        /// This returns the segment that goes after "SOFTWARE\". On a 64-bit system it gives
        /// "SOFTWARE\Wow6432Node\Microsoft\...", which is where the registry keeps 32-bit programs'
        /// keys.
        /// </summary>
        internal static string set64BitPath()
        {
            if (is64BitSystem())
            {
                return @"Wow6432Node\";
            }
            return "";
        }

        private static string getMellaDorPath()
        {
            // If the Program Files folder is "C:\Program Files", a 64-bit system gives "C:\Program
            // Files (x86)" followed by the fixed subfolder and a trailing backslash.
            string path = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles);
            if (is64BitSystem())
            {
                path = path + " (x86)";
            }
            // GetFullPath resolves a relative Program Files folder against the working folder.
            return Path.GetFullPath(path + @"\MellaDor") + @"\";
        }

        internal static string getHCPath()
        {
            return getMellaDorPath() + @"IXVEVO Health Check\";
        }

        internal static string getMainAppPath()
        {
            return getMellaDorPath() + @"IXVEVO Support Framework\";
        }

        /// <summary>
        /// Returns the product code (the Uninstall subkey's name) of the product with this
        /// display name, or "" when none is registered.
        /// </summary>
        private static string findProductCode(string strDisplayName)
        {
            try
            {
                // If the Uninstall key is missing, regkey is null and the exception this causes is
                // caught, so the result is "".
                using (RegistryKey regkey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\" + set64BitPath() + @"Microsoft\Windows\CurrentVersion\Uninstall"))
                {
                    foreach (string strCode in regkey.GetSubKeyNames())
                    {
                        using (RegistryKey product = regkey.OpenSubKey(strCode))
                        {
                            // String.Equals(object) is false for a missing or non-string
                            // DisplayName. The match is exact and case-sensitive, and the first
                            // matching subkey in enumeration order is returned.
                            if (product != null && strDisplayName.Equals(product.GetValue("DisplayName")))
                            {
                                return strCode;
                            }
                        }
                    }
                }
            }
            catch { }
            return "";
        }

        internal static string getProductGuid()
        {
            return findProductCode("IXVEVO Support Assistant");
        }

        internal static string getProductCode()
        {
            return findProductCode("IXVEVO Support Assistant");
        }

        /// <summary>
        /// This starts the program and blocks until it exits, then returns its exit code. If the
        /// file cannot be started, the exception goes up to the caller.
        /// </summary>
        private static int runHidden(string strFileName, string strArguments)
        {
            Process proc = new Process();
            ProcessStartInfo psi = new ProcessStartInfo();
            psi.FileName = strFileName;
            psi.Arguments = strArguments;
            psi.WindowStyle = ProcessWindowStyle.Hidden;
            psi.CreateNoWindow = true;
            proc.StartInfo = psi;
            proc.Start();
            proc.WaitForExit();
            return proc.ExitCode;
        }

        internal static int remProduct(string productCode)
        {
            try
            {
                string path = System.Environment.GetEnvironmentVariable("windir");
                // /x uninstalls the product with that code and /qn suppresses all installer UI.
                // The result is msiexec's exit code, or 1 if it could not be started. The windir
                // variable picks the msiexec used, which lets the tests point it elsewhere.
                return runHidden(path + @"\system32\msiexec.exe", "/x " + productCode + " /qn");
            }
            catch { return 1; }
        }

        internal static void remOtherMSI()
        {
            // A name with no registered product code is skipped. Exit codes are ignored, and
            // remProduct catches its own exceptions, so one failure does not stop the rest.
            string[] arrProducts = { "IXVEVO Health Check", "IXVEVO Active Support", "IXVEVO System Information", "IXVEVO Battery Check" };
            foreach (string strProduct in arrProducts)
            {
                string strCode = findProductCode(strProduct);
                if (strCode != "")
                {
                    remProduct(strCode);
                }
            }
        }

        internal static void uninstallResources()
        {
            try
            {
                // Any failure, including a missing executable, is ignored.
                runHidden(getMainAppPath() + @"Resources\Resource.exe", "/uninstall");
            }
            catch { }
        }

        internal static void UpdateTaskBar(Boolean removeSystemTray)
        {
            if (removeSystemTray)
            {
                // A process that has already exited or cannot be killed is skipped, and the rest
                // are still killed.
                foreach (Process proc in Process.GetProcessesByName("HPSFMessenger"))
                {
                    try
                    {
                        proc.Kill();
                    }
                    catch { }
                }
            }
        }

        internal static void UnregisterTaskbar(Boolean removeSystemTray)
        {
            try
            {
                if (removeSystemTray)
                {
                    using (RegistryKey regkey = Registry.LocalMachine.OpenSubKey("Software\\" + set64BitPath() + @"Microsoft\Windows\CurrentVersion\Run", true))
                    {
                        // Passing false means a missing value is not an error; a missing Run key
                        // or refused write access is caught below.
                        regkey.DeleteValue("HPSFMessenger", false);
                    }
                }
            }
            catch { }
        }

        /// <summary>
        /// Only files directly in the folder that match the pattern are removed, not files in
        /// subfolders. A missing folder does nothing, and a locked file throws to the caller.
        /// </summary>
        internal static void deleteFiles(string folder, string pattern)
        {
            folder = Path.GetFullPath(folder);
            if (Directory.Exists(folder))
            {
                foreach (string strFile in Directory.GetFiles(folder, pattern))
                {
                    File.Delete(strFile);
                }
            }
        }

        /// <summary>
        /// A folder is deleted with everything under it. A path that is neither a folder nor a file
        /// does nothing.
        /// </summary>
        internal static void deleteFiles(string path)
        {
            path = Path.GetFullPath(path);
            if (Directory.Exists(path))
            {
                Directory.Delete(path, true);
            }
            else if (File.Exists(path))
            {
                File.Delete(path);
            }
        }

        internal static string getAslLanguage()
        {
            // For an en-US UI culture this gives "en".
            return CultureInfo.CurrentUICulture.TwoLetterISOLanguageName;
        }
    }
}
