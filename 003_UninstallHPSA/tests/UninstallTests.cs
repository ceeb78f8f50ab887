/*
 * Runs the uninstaller against a laid-out installation and checks what it leaves behind. Each test
 * first seeds folders, files, shortcuts, registry values and registered product codes through
 * install() and the base-class helpers. It then calls Run with a command line and expects exit
 * code 0. Finally it asserts on the disk, the registry and the Calls text, using substring checks
 * for the commands the program started. The command lines cover an empty one for a full uninstall,
 * /silent with a product code, and /Services, with an upgrade.txt marker in Temp changing what is
 * kept.
 */
using System.IO;
using Microsoft.Win32;
using Xunit;

namespace UninstallHPSA.Tests
{
    public class UninstallTests : Scratch
    {
        /// <summary>
        /// HKLM paths built with Wow shift under it when Wow is non-empty, while the HKCU path at
        /// Software\MellaDor\HPSF never does.
        /// </summary>
        private static readonly string MellaDor = "Software\\" + Wow + @"MellaDor\";
        private static readonly string RunPath = @"Software\Microsoft\Windows\CurrentVersion\Run";
        /// <summary>
        /// Always points at the 32-bit view, so together with RunPath both scheduler entries are
        /// seeded and both must be cleared.
        /// </summary>
        private static readonly string Run86Path = @"Software\Wow6432Node\Microsoft\Windows\CurrentVersion\Run";
        /// <summary>
        /// When Wow is "", this names the same key as RunPath: "Software\\" + "" +
        /// "Microsoft\Windows\CurrentVersion\Run". The scheduler and messenger values then sit side
        /// by side under different names.
        /// </summary>
        private static readonly string TrayRunPath = "Software\\" + Wow + @"Microsoft\Windows\CurrentVersion\Run";

        /// <summary>Lays out an installed product: its folders, files, shortcut and keys.</summary>
        private void install()
        {
            AddTool(Path.Combine(ProgramFiles, @"IXVEVO Health Check/tools/HPHASUtil.exe"));
            AddFile(Path.Combine(ProgramFiles, "IXVEVO Health Check/guid"));
            AddTool(Path.Combine(ProgramFiles, "IXVEVO Support Framework/Resources/Resource.exe"));
            AddFile(Path.Combine(ProgramFiles, "IXVEVO Active Support/HPDOM/dom.xml"));
            AddFile(this["programdata/MellaDor/IXVEVO Active Support/data.txt"]);
            AddFile(this["programdata/MellaDor/IXVEVO Support Framework/data.txt"]);
            AddFile(this["localappdata/MellaDor/IXVEVO Support Framework/Reg/reg.txt"]);
            AddFile(this["localappdata/MellaDor/IXVEVO Support Framework/Resources/tray.txt"]);
            AddFile(this["programs/IXVEVO/IXVEVO Support Assistant.lnk"]);
            AddFile(this["programs/IXVEVO/IXVEVO Warranty.lnk"]);
            // Points Common Programs at the test's own programs folder, which is where the two
            // shortcuts below are placed and later expected to be gone.
            SetValue(Registry.LocalMachine, @"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders", "Common Programs", this["programs"]);
            // HPHC is nested under HPActiveSupport; the full-uninstall test expects the whole
            // parent key removed.
            SetValue(Registry.LocalMachine, MellaDor + @"HPActiveSupport\HPHC", "x", 1);
            SetValue(Registry.LocalMachine, MellaDor + "HPSFUpdater", "x", 1);
            SetValue(Registry.LocalMachine, MellaDor + "CPSS", "x", 1);
            // Seeded as 0 so the full uninstall can be seen resetting it to 7 instead of deleting
            // the key.
            SetValue(Registry.LocalMachine, MellaDor + "IXVEVO Software Update", "NDays", 0);
            SetValue(Registry.CurrentUser, @"Software\MellaDor\HPSF", "x", 1);
            SetValue(Registry.LocalMachine, RunPath, "IXVEVO Health Check Scheduler", "hc.exe");
            SetValue(Registry.LocalMachine, Run86Path, "IXVEVO Health Check Scheduler", "hc.exe");
            SetValue(Registry.LocalMachine, TrayRunPath, "HPSFMessenger", "tray.exe");
            // Only the Support Assistant is registered here; the full-uninstall test registers
            // Health Check as well, so that both msiexec removals are expected.
            Register(SupportAssistantCode, "IXVEVO Support Assistant");
        }

        [Fact]
        public void FullUninstallRemovesTheProductAndCleansUpOnceItIsGone()
        {
            install();
            Register(HealthCheckCode, "IXVEVO Health Check");

            // An empty command line is the full, non-silent uninstall.
            Assert.Equal(0, Run(""));

            Assert.False(Directory.Exists(ProgramFiles + "/IXVEVO Health Check"));
            Assert.False(Directory.Exists(ProgramFiles + "/IXVEVO Support Framework"));
            Assert.False(Directory.Exists(ProgramFiles + "/IXVEVO Active Support"));
            Assert.False(Directory.Exists(this["programdata/MellaDor/IXVEVO Active Support"]));
            Assert.False(Directory.Exists(this["programdata/MellaDor/IXVEVO Support Framework"]));
            Assert.False(Directory.Exists(this["localappdata/MellaDor/IXVEVO Support Framework/Reg"]));
            Assert.False(Directory.Exists(this["localappdata/MellaDor/IXVEVO Support Framework/Resources"]));
            Assert.False(File.Exists(this["programs/IXVEVO/IXVEVO Support Assistant.lnk"]));
            Assert.False(File.Exists(this["programs/IXVEVO/IXVEVO Warranty.lnk"]));
            Assert.False(KeyExists(Registry.LocalMachine, MellaDor + "HPActiveSupport"));
            Assert.False(KeyExists(Registry.LocalMachine, MellaDor + "HPSFUpdater"));
            Assert.False(KeyExists(Registry.LocalMachine, MellaDor + "CPSS"));
            Assert.False(KeyExists(Registry.CurrentUser, @"Software\MellaDor\HPSF"));
            Assert.Null(GetValue(Registry.LocalMachine, RunPath, "IXVEVO Health Check Scheduler"));
            Assert.Null(GetValue(Registry.LocalMachine, Run86Path, "IXVEVO Health Check Scheduler"));
            Assert.Null(GetValue(Registry.LocalMachine, TrayRunPath, "HPSFMessenger"));
            Assert.Equal(7, GetValue(Registry.LocalMachine, MellaDor + "IXVEVO Software Update", "NDays"));
            Assert.Contains("Resource.exe /uninstall", Calls);
            Assert.Contains(@"schtasks.exe /Delete /TN \MellaDor\IXVEVO Support Assistant\Update Check /F", Calls);
            Assert.Contains("msiexec.exe /x " + SupportAssistantCode + " /qn", Calls);
            Assert.Contains("msiexec.exe /x " + HealthCheckCode + " /qn", Calls);
            // The products are still registered during the first run, so the cleanup tool must not
            // run yet.
            Assert.DoesNotContain("/hascleanup", Calls);

            // With the product gone from the registry, the progress window runs the cleanup tool.
            Registry.LocalMachine.DeleteSubKeyTree(UninstallPath + SupportAssistantCode);
            Registry.LocalMachine.DeleteSubKeyTree(UninstallPath + HealthCheckCode);
            // Same empty command line as before; the only difference is that both uninstall keys
            // are now gone.
            Assert.Equal(0, Run(""));
            Assert.Contains("HPHASUtil.exe /hascleanup", Calls);
        }

        [Fact]
        public void SilentUninstallLeavesTheInstallersToTheCaller()
        {
            install();
            // Seeds the InstallShield leftovers that a silent run must delete even though it skips
            // msiexec.
            SetValue(Registry.LocalMachine, UninstallPath + @"InstallShield Uninstall Information\" + SupportAssistantCode, "x", 1);
            AddFile(this[(Wow == "" ? "pf" : "pf86") + "/Installshield Installation Information/" + SupportAssistantCode + "/setup.ini"]);

            // Silent mode takes the product code as its second argument.
            Assert.Equal(0, Run("/silent " + SupportAssistantCode));

            Assert.False(KeyExists(Registry.LocalMachine, UninstallPath + @"InstallShield Uninstall Information\" + SupportAssistantCode));
            Assert.False(Directory.Exists(this["pf86/Installshield Installation Information/" + SupportAssistantCode]));
            Assert.False(Directory.Exists(ProgramFiles + "/IXVEVO Health Check"));
            Assert.Contains("schtasks.exe", Calls);
            // The scheduled task is still deleted, but no msiexec call is made; removing the
            // packages is left to whoever started the silent run.
            Assert.DoesNotContain("msiexec.exe", Calls);
        }

        [Fact]
        public void UpgradeKeepingTheSystemTrayKeepsItsFilesAndTheUpdaterKey()
        {
            install();
            // The marker's text KeepSystemTray spares the tray folder, the HPSFUpdater key, the
            // messenger Run value and the Support Framework program folder. The Health Check parts
            // are still removed.
            File.WriteAllText(Path.Combine(Temp, "upgrade.txt"), "KeepSystemTray");

            Assert.Equal(0, Run(""));

            Assert.True(Directory.Exists(this["localappdata/MellaDor/IXVEVO Support Framework/Resources"]));
            Assert.True(KeyExists(Registry.LocalMachine, MellaDor + "HPSFUpdater"));
            Assert.Equal("tray.exe", GetValue(Registry.LocalMachine, TrayRunPath, "HPSFMessenger"));
            Assert.True(Directory.Exists(ProgramFiles + "/IXVEVO Support Framework"));
            Assert.False(Directory.Exists(ProgramFiles + "/IXVEVO Health Check"));
            Assert.False(KeyExists(Registry.LocalMachine, MellaDor + @"HPActiveSupport\HPHC"));
        }

        [Fact]
        public void SilentRunDuringAnUpgradeRemovesNothing()
        {
            install();
            // An empty marker combined with /silent makes the run a no-op: files and keys stay and
            // Calls remains "".
            File.WriteAllText(Path.Combine(Temp, "upgrade.txt"), "");

            Assert.Equal(0, Run("/silent " + SupportAssistantCode));

            Assert.True(Directory.Exists(ProgramFiles + "/IXVEVO Health Check"));
            Assert.True(KeyExists(Registry.LocalMachine, MellaDor + @"HPActiveSupport\HPHC"));
            Assert.Equal("", Calls);
        }

        [Fact]
        public void ServicesWritesTheBatchThatCopiesTheUninstallersToTemp()
        {
            // Needs no installation; only the batch file written to Temp is checked.
            Assert.Equal(0, Run("/Services"));

            string[] lines = File.ReadAllLines(Path.Combine(Temp, "temp.bat"));
            // Only lines[1] and lines[2] are inspected, one xcopy per uninstaller to copy.
            Assert.Equal(3, lines.Length);
            // Standard xcopy switches are expected: /r overwrites read-only files, /y skips
            // prompts, /d copies only newer files, /s includes subfolders and /q is quiet. The
            // destination ends in a backslash so it is taken as a folder.
            Assert.EndsWith(@"IXVEVO Health Check\tools\UninstallHPSA.exe"" """ + Temp + @"\"" /r /y /d /s /q", lines[1]);
            Assert.EndsWith(@"IXVEVO Support Framework\Resources\Resource.exe"" """ + Temp + @"\"" /r /y /d /s /q", lines[2]);
            // The source path must begin under Root, right after the quoted xcopy.
            Assert.StartsWith(@"xcopy """ + Root, lines[1]);
        }
    }
}
