/*
 * Entry point of an uninstaller that stops and unregisters the assistant's services, deletes its
 * scheduled tasks, registry keys, shortcuts and folders, and returns an exit code. "/silent"
 * (optionally followed by a product code) skips product removal, and "/Services" only stops
 * services and writes temp.bat before returning. An upgrade.txt file in temp switches on upgrade
 * mode, which keeps some keys and folders and keeps the system tray parts when the file contains
 * "KeepSystemTray". Most helpers swallow their own exceptions so one failed step does not stop the
 * next, while anything escaping to Main returns 1.
 */
using System;
using System.IO;
using System.Diagnostics;
using Microsoft.Win32;
using System.Text;
using System.Windows.Forms;

namespace UninstallHPSA
{
    class Program
    {
        /// <summary>
        /// Filled from the second "/silent" argument or, during an upgrade, from
        /// Tasks.getProductGuid; when left null, Main falls back to Tasks.getProductGuid for the
        /// InstallShield cleanup.
        /// </summary>
        private static string strProductCode;
        /// <summary>
        /// Stays 0 unless removeHPSA stores the result of Tasks.remProduct, and removeHPSA runs
        /// only in non-silent mode; Main returns this value on a run that completes.
        /// </summary>
        private static int ExitCode;

        /// <summary>
        /// The single-threaded apartment is needed because this process may show the PostInstall
        /// Windows Forms window.
        /// </summary>
        [STAThread]
        static int Main(string[] args)
        {
            try {
                Boolean bIsSilent = false;
                Boolean bIsUpgrade = false;
                Boolean removeSystemTray = true;
                ExitCode = 0;

                // Only args[0] is treated as a switch; any other first argument is ignored and the
                // run continues as a normal interactive uninstall.
                if ((args != null) && (args.Length > 0))
                {
                    if (args[0] == "/silent")
                    {
                        bIsSilent = true;
                        if (args.Length > 1)
                        {
                            strProductCode = args[1];
                        }
                    }
                    else if (args[0] == "/Services")
                    {
                        // In "/Services" mode, the tray is updated with removeSystemTray still
                        // true, and three services are stopped but not unregistered.
                        Tasks.UpdateTaskBar(removeSystemTray);
                        stopService("TrustedInstaller");
                        stopService("IXVEVO Support Assistant Service");
                        stopService("IXVEVO Health Check Service");

                        //Create a temp.bat file to copy the HPHC Uninstaller to Temp for self deletion of uninstaller.
                        StringBuilder sb = new StringBuilder();
                        sb.AppendLine("@ECHO OFF");
                        // The xcopy flags overwrite read-only files (/r), suppress prompts (/y),
                        // copy only newer files (/d), include subfolders (/s) and stay quiet (/q).
                        // The batch file is only written here; this program does not run it.
                        sb.AppendLine("xcopy \"" + Tasks.getHCPath() + @"tools\UninstallHPSA.exe"+"\" \"" + Environment.GetEnvironmentVariable("temp") + "\\\" /r /y /d /s /q");
                        sb.AppendLine("xcopy \"" + Tasks.getMainAppPath() + @"Resources\Resource.exe" + "\" \"" + Environment.GetEnvironmentVariable("temp") + "\\\" /r /y /d /s /q");
                        File.WriteAllText(Environment.GetEnvironmentVariable("temp") + "\\temp.bat", sb.ToString());
                        // Returns before any of the removal below, so this mode deletes nothing.
                        return 0;
                    }
                }
                //Upgrade is in progress
                if (File.Exists(Environment.GetEnvironmentVariable("temp") + "\\upgrade.txt"))
                {

                    // A marker file containing "KeepSystemTray" makes every later step that takes
                    // removeSystemTray keep the tray-related parts.
                    if (File.ReadAllText(Environment.GetEnvironmentVariable("temp") + "\\upgrade.txt").Contains("KeepSystemTray"))
                    {
                        removeSystemTray = false;
                    }

                    // During an upgrade, the product code from Tasks.getProductGuid replaces any
                    // code given after "/silent".
                    strProductCode = Tasks.getProductGuid();
                    bIsUpgrade = true;
                }

                if (bIsUpgrade)
                {
                    // A silent run during an upgrade exits with 0 at once. For example, "/silent
                    // {code}" with upgrade.txt present removes nothing.
                    if (bIsSilent)
                    {
                        return 0;
                    }
                }

                Console.WriteLine("Uninstalling IXVEVO Support Assistant");
                // The ?? operator uses the stored code when there is one; otherwise it asks
                // Tasks.getProductGuid.
                remInstallShieldMess(strProductCode ?? Tasks.getProductGuid());
                if (!bIsUpgrade)
                {
                    // The utility is copied to temp, overwriting any older copy, because the
                    // PostInstall worker runs it from there. Upgrades skip the copy, and they
                    // never show that window.
                    if (File.Exists(Tasks.getHCPath() + @"tools\HPHASUtil.exe"))
                    {
                        File.Copy(Tasks.getHCPath() + @"tools\HPHASUtil.exe", Environment.GetEnvironmentVariable("temp") + "\\HPHASUtil.exe", true);
                    }
                }
                //Ending HPHC and Removing HPHC Service
		Tasks.UpdateTaskBar(removeSystemTray);
                remService("IXVEVO Support Assistant Service");
                remService("IXVEVO Health Check Service");
                Tasks.uninstallResources();
                // Silent runs skip product removal, so ExitCode keeps its initial 0.
                if (!bIsSilent)
                {
                    Tasks.remOtherMSI();
                    removeHPSA();
                }
                // The result of removeWindowsTask is ignored, so failed task deletion does not
                // change the exit code.
                removeWindowsTask();
                deleteRegKeys(bIsUpgrade);
                removeASL.deleteRunOnceKeys();
                removeASL.deleteShortCuts();
                // The update scheduler values are reset only on a real uninstall, not during an
                // upgrade.
                if (!bIsUpgrade)
                {
                    enableHPUScheduler();
                }
                // Application.Run blocks until the PostInstall worker finishes and closes the
                // window. Only after that do the tray unregistration and file removal below run.
                if (!bIsUpgrade && String.IsNullOrEmpty(Tasks.getProductCode()))
                {
                    Application.Run(new PostInstall(false));
                }
		Tasks.UnregisterTaskbar(removeSystemTray);
                // Files and folders are removed last, after services are unregistered and the
                // cleanup window has finished.
                removeSupportFiles(bIsUpgrade, removeSystemTray);
                removeAppsDirs(bIsUpgrade, removeSystemTray);

                return ExitCode;
            }
            catch {
                // Any exception reaching here skips the remaining steps and reports failure as
                // exit code 1.
                return 1;
            }
        }

        private static void removeHPSA()
        {
            // Stores the result of Tasks.remProduct for the current product GUID; Main then
            // returns it as the process exit code.
            ExitCode = Tasks.remProduct(Tasks.getProductGuid());

        }

        /// <summary>
        /// Works in two phases: "net stop" on the service, then installutil "/u" on its executable.
        /// Exit codes are not checked, so a failed stop still leads to the unregister attempt. An
        /// exception at any point silently skips the rest of this service.
        /// </summary>
        private static void remService(String serviceName)
        {
            try
            {
                //stop service
                Process stServ = new Process();
                ProcessStartInfo stopServiceProcess = new ProcessStartInfo();
                stopServiceProcess.FileName = Environment.GetFolderPath(Environment.SpecialFolder.System) + "\\net.exe";
                stopServiceProcess.Arguments = "stop \"" + serviceName + "\"";
                stopServiceProcess.WindowStyle = ProcessWindowStyle.Hidden;
                stopServiceProcess.CreateNoWindow = true;
                stServ.StartInfo = stopServiceProcess;
                stServ.Start();
                stServ.WaitForExit();

                //remove service
                string path = System.Environment.GetEnvironmentVariable("windir");
                // installutil is taken from the .NET Framework v2.0.50727 folder under %windir%.
                string frameworkPath = path + "\\Microsoft.NET" + "\\Framework" + "\\v2.0.50727";
                Process remServ = new Process();
                ProcessStartInfo remServicectl = new ProcessStartInfo();
                remServicectl.FileName = frameworkPath + "\\installutil.exe";
                // Only the exact name "IXVEVO Support Assistant Service" maps to hpsa_service.exe
                // under the main app path; any other name unregisters hphc_service.exe under the
                // Health Check path.
                if(serviceName=="IXVEVO Support Assistant Service")
                    remServicectl.Arguments = "/u \"" + Tasks.getMainAppPath() + "hpsa_service.exe\"";
                else
                    remServicectl.Arguments = "/u \"" + Tasks.getHCPath() + "hphc_service.exe\"";
                remServicectl.WindowStyle = ProcessWindowStyle.Hidden;
                remServicectl.CreateNoWindow = true;
                remServ.StartInfo = remServicectl;
                remServ.Start();
                remServ.WaitForExit();
            }
            catch { }
        }


        /// <summary>
        /// Up to five HKLM keys are deleted under the prefix from Tasks.set64BitPath. Slots 3 and 4
        /// are filled only when not upgrading, and the null slots are skipped, so an upgrade
        /// deletes three keys. The per-user HPSF key is then removed on every run that gets this
        /// far.
        /// </summary>
        private static void deleteRegKeys(Boolean isUpgrade)
        {
            try
            {                
                string[] stregKeys = new string[5];
                stregKeys[0] = "Software\\" + Tasks.set64BitPath() + @"MellaDor\HPActiveSupport\HPSF\Tune-up";
                stregKeys[1] = "Software\\" + Tasks.set64BitPath() + @"MellaDor\HPActiveSupport\HPHC";
                stregKeys[2] = "Software\\" + Tasks.set64BitPath() + @"MellaDor\HPActiveSupport\HPBC";
                if (!isUpgrade)
                {
                    stregKeys[3] = "Software\\" + Tasks.set64BitPath() + @"MellaDor\HPSFUpdater";
		    stregKeys[4] = "Software\\" + Tasks.set64BitPath() + @"MellaDor\CPSS";
                }
                foreach (String strReg in stregKeys)
                {
                    if (strReg != null)
                    {
                        // Opening the key read-only checks that it exists, because
                        // DeleteSubKeyTree throws for a missing key. The handle is closed before
                        // the tree is deleted.
                        RegistryKey regkey = Registry.LocalMachine.OpenSubKey(strReg);
                        if (regkey != null)
                        {
                            regkey.Close();
                            Registry.LocalMachine.DeleteSubKeyTree(strReg);
                        }                        
                    }
                }
                RegistryKey userKey = Registry.CurrentUser.OpenSubKey(@"Software\MellaDor\HPSF");
                if (userKey!=null)
                {
                    userKey.Close();
                    Registry.CurrentUser.DeleteSubKeyTree(@"Software\MellaDor\HPSF");
                }                
            }
            catch { }
        }

        /// <summary>
        /// Removes the product's InstallShield uninstall registry entry and its InstallShield
        /// Installation Information folder. An empty code skips both, and a null code ends in the
        /// catch.
        /// </summary>
        private static void remInstallShieldMess(string strProductCode)
        {

            try
            {
                if (strProductCode.Length > 0)
                {
                    RegistryKey productKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\" + Tasks.set64BitPath() + @"Microsoft\Windows\CurrentVersion\Uninstall\InstallShield Uninstall Information\" + strProductCode);
                    if (productKey != null)
                    {
                        productKey.Close();
                        // The parent key is reopened writable so the product subkey can be
                        // deleted. DeleteSubKey throws if that subkey has child keys, and the
                        // catch then also skips the folder removal below.
                        RegistryKey regkey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\" + Tasks.set64BitPath() + @"Microsoft\Windows\CurrentVersion\Uninstall\InstallShield Uninstall Information", true);
                        regkey.DeleteSubKey(strProductCode);
                        regkey.Close();
                    }

		    string pathx86 = Environment.GetEnvironmentVariable("programfiles");
                    // A non-empty prefix from Tasks.set64BitPath selects the "programfiles(x86)"
                    // environment variable instead of "programfiles".
                    if (Tasks.set64BitPath()!="")
                    {
                        pathx86 = Environment.GetEnvironmentVariable("programfiles(x86)");
                    }
		    string strInstallShieldReg86 = pathx86 + @"\Installshield Installation Information\" + strProductCode;
                    if (Directory.Exists(strInstallShieldReg86))
                    {
                        Directory.Delete(strInstallShieldReg86, true);
                    }
                }
            }
            catch { }
        }

        

        /// <summary>
        /// Runs in two passes: first pattern-based deletion of leftover files inside specific
        /// folders, then whole-path deletion for the entries in strFiles. The path is ProgramFiles
        /// with " (x86)" appended on 64-bit systems.
        /// </summary>
        private static void removeSupportFiles(Boolean bIsUpgrade,Boolean removeSystemTray)
        {
            try
            {                
                string path = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles);
                string progrData = System.Environment.GetEnvironmentVariable("programdata");
                string appData = System.Environment.GetEnvironmentVariable("localAppdata");

                if (Tasks.is64BitSystem())
                {
                    path = path + " (x86)";
                }
                Tasks.deleteFiles(path + @"\MellaDor\IXVEVO System Information", "*.xml");
                Tasks.deleteFiles(path + @"\MellaDor\IXVEVO Active Support\HPDOM", "*.xml");
                Tasks.deleteFiles(path + @"\MellaDor\IXVEVO Support Framework\HPDOM", "*.xml");
                Tasks.deleteFiles(path + @"\MellaDor\IXVEVO Health Check\ActiveCheck\\resources", "*");
                Tasks.deleteFiles(path + @"\MellaDor\IXVEVO Health Check\ActiveCheck", "runAssetAgent.wsf");
                Tasks.deleteFiles(path + @"\MellaDor\IXVEVO Health Check\HPAsset", "SIAssetExt.exe");
                // Slots 0, 1 and 5 are always set. Slots 2 and 3 hold the per-user Reg folder and
                // the shared Support Framework folder on uninstall, while an upgrade fills only
                // slot 2 with the HPSFMessenger folder. Slot 4 is set only when the tray is being
                // removed, and the loop skips null slots.
                string[] strFiles = new string[6];
                strFiles[0] = path + @"\MellaDor\IXVEVO Active Support";
                strFiles[1] = progrData + @"\MellaDor\IXVEVO Active Support";
                if (!bIsUpgrade)
                {                    
                    strFiles[2] = appData + @"\MellaDor\IXVEVO Support Framework\Reg";
                    strFiles[3] = progrData + @"\MellaDor\IXVEVO Support Framework";
                }
                else
                {
                    strFiles[2] = progrData + @"\MellaDor\IXVEVO Support Framework\Resources\HPSFMessenger";
                }
                if (removeSystemTray)
                {
		    strFiles[4] = appData + @"\MellaDor\IXVEVO Support Framework\Resources";
                }
                strFiles[5] = path + @"\MellaDor\IXVEVO Health Check\guid";                
                foreach (string strFile in strFiles)
                {
                    if (strFile != null)
                    {
                        Tasks.deleteFiles(strFile);
                    }
                }

         }
            catch (Exception e) {
                // A failure is only printed to the console, and the remaining paths in this method
                // are skipped.
                Console.WriteLine(e.Message);
            }
        }

        /// <summary>
        /// Slots 0–3 are always deleted; slots 4–7 are added only when not upgrading. Subfolders
        /// are listed before the Support Framework parent folder.
        /// </summary>
        private static void removeAppsDirs(Boolean isUpgrade, Boolean RemoveSystemTray)
        {
            string path = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles);
            if(Tasks.is64BitSystem())
            {
                path = path + " (x86)";
            }
            string[] strDir = new string[8];
            strDir[0] = path + @"\MellaDor\IXVEVO Health Check";
            strDir[1] = path + @"\MellaDor\IXVEVO Active Support";
            strDir[2] = path + @"\MellaDor\IXVEVO System Information";
            strDir[3] = path + @"\MellaDor\IXVEVO Battery Check";
            if (!isUpgrade)
            {
                    strDir[4] = path + @"\MellaDor\IXVEVO Support Framework\Resources";
                strDir[5] = path + @"\MellaDor\IXVEVO Support Framework\Warranty";
                strDir[6] = path + @"\MellaDor\IXVEVO Support Framework\Logs";
                strDir[7] = path + @"\MellaDor\IXVEVO Support Framework";                
            }
            // This loop is outside any try block, so an exception from Tasks.deleteFiles
            // propagates to Main, which then returns 1.
            foreach (string strdir in strDir)
            {
                if (strdir != null)
                {
                    Tasks.deleteFiles(strdir);
                }
            }
            try
            {
                 if (!isUpgrade)
                 {
                     // On uninstall, the whole HPActiveSupport tree is removed, including any keys
                     // deleteRegKeys left behind. A missing key throws and is ignored.
                     Registry.LocalMachine.DeleteSubKeyTree("Software\\"+Tasks.set64BitPath()+@"MellaDor\HPActiveSupport");
                 }
            }
            catch
            {
            }
        }

       

        /// <summary>
        /// Performs only the "net stop" half of remService and leaves the service registered. The
        /// "/Services" mode uses it, including for TrustedInstaller.
        /// </summary>
        private static void stopService(String strName)
        {
            try
            {
                //stop service
                Process stServ = new Process();
                ProcessStartInfo stopServiceProcess = new ProcessStartInfo();
                stopServiceProcess.FileName = Environment.GetFolderPath(Environment.SpecialFolder.System) + "\\net.exe";
                stopServiceProcess.Arguments = "stop \"" + strName + "\"";
                stopServiceProcess.WindowStyle = ProcessWindowStyle.Hidden;
                stopServiceProcess.CreateNoWindow = true;
                stServ.StartInfo = stopServiceProcess;
                stServ.Start();
                stServ.WaitForExit();
            }
            catch { }
        }

        /// <summary>
        /// Each of the 19 paths is passed to schtasks "/Delete /F", which deletes without
        /// prompting. Entries 13 and 14 are the task folders themselves. Exit codes are ignored, so
        /// a missing task does not stop the loop. Returns 1 only if starting schtasks throws, in
        /// which case the remaining tasks are skipped.
        /// </summary>
        private static int removeWindowsTask()
        {
            try
            {
                string[] arrTaskName = new string[19];
                arrTaskName[0] = @"\MellaDor\IXVEVO Assistant\PC Tuneup";
                arrTaskName[1] = @"\MellaDor\IXVEVO Assistant\PC Health Analysis";
                arrTaskName[2] = @"\MellaDor\IXVEVO Assistant\IXVEVO SoftPaq Installer";
                arrTaskName[3] = @"\MellaDor\IXVEVO Assistant\IXVEVO Assistant Restart";
                arrTaskName[4] = @"\MellaDor\IXVEVO Assistant\First Boot";
                arrTaskName[5] = @"\MellaDor\IXVEVO Assistant\IXVEVO Total Care Tune-Up";
                arrTaskName[6] = @"\MellaDor\IXVEVO Support Assistant\PC Tuneup";
                arrTaskName[7] = @"\MellaDor\IXVEVO Support Assistant\PC Health Analysis";
                arrTaskName[8] = @"\MellaDor\IXVEVO Support Assistant\IXVEVO SoftPaq Installer";
                arrTaskName[9] = @"\MellaDor\IXVEVO Support Assistant\IXVEVO Assistant Restart";
                arrTaskName[10] = @"\MellaDor\IXVEVO Support Assistant\First Boot";
                arrTaskName[11] = @"\MellaDor\IXVEVO Support Assistant\IXVEVO Total Care Tune-Up";
                arrTaskName[12] = @"\MellaDor\IXVEVO Support Assistant\GetAssistance Maintenance Events";
                arrTaskName[13] = @"\MellaDor\IXVEVO Assistant";
                arrTaskName[14] = @"\MellaDor\IXVEVO Support Assistant";
                arrTaskName[15] = @"\MellaDor\IXVEVO Support Assistant\IXVEVO Support Assistant Quick Start";
                arrTaskName[16] = @"\MellaDor\IXVEVO Support Assistant\Update Check";
                arrTaskName[17] = @"\MellaDor\IXVEVO Support Assistant\Opt-in For IXVEVO Support Assistant Quick Start";
                arrTaskName[18] = @"\MellaDor\IXVEVO Support Assistant\HPSARestartPending";
                foreach(string strTask in arrTaskName)
                {
                    Process schtask = new Process();
                    ProcessStartInfo sts = new ProcessStartInfo();
                    string path= System.Environment.GetEnvironmentVariable("windir");            
                    sts.FileName = path+@"\system32\schtasks.exe";
                    sts.Arguments = "/Delete /TN \"" + strTask + "\" /F";
                    sts.WindowStyle = ProcessWindowStyle.Hidden;
                    sts.CreateNoWindow = true;
                    schtask.StartInfo = sts;
                    schtask.Start();
                    schtask.WaitForExit();
                }
                
                return 0;
            }
            catch { return 1; }
        }



        /// <summary>
        /// If the Software Update key exists, it is opened writable and never=0, NDays=7 and
        /// Notify=0 are written as DWORD values. A missing key leaves everything unchanged.
        /// </summary>
        private static void enableHPUScheduler()
        {
            try
            {
                RegistryKey regKey = Registry.LocalMachine.OpenSubKey("Software\\" + Tasks.set64BitPath() + "MellaDor\\IXVEVO Software Update", true);

                if (regKey != null)
                {
                    regKey.SetValue("never", 0);
                    regKey.SetValue("NDays", 7);
                    regKey.SetValue("Notify", 0);
                    regKey.Close();
                }
            }
            catch { }
        }
    }
}
