/*
 * Removes leftover Start-menu shortcuts and a Health Check scheduler autorun entry.
 * deleteShortCuts reads the ASLInstallLoc XML resource and, for each child of its HPBC, HPHC, HPSI
 * and HPWARR groups, deletes "<Common Programs>\IXVEVO\<text>.lnk" if that file exists.
 * deleteRunOnceKeys removes the "IXVEVO Health Check Scheduler" value from the native and
 * Wow6432Node Run keys. Main calls deleteRunOnceKeys first and then deleteShortCuts, and both
 * swallow their own exceptions.
 */
using System.Xml;
using Microsoft.Win32;
using System.IO;
using System.Windows.Forms;

namespace UninstallHPSA
{
    static class removeASL
    {


        internal static int deleteShortCuts()
        {
            try
            {
                XmlDocument xmlDocument = new XmlDocument();
                xmlDocument.LoadXml(UninstallHPSA.Properties.Resources.ASLInstallLoc);
                string strCurrentLanguage = Tasks.getAslLanguage();               
                // If getStartUpPath fails, it returns "", and the shortcut paths then begin at the
                // root of the current drive.
                string startupPath = getStartUpPath() + "\\IXVEVO\\";
                // If a group node is missing, SelectSingleNode returns null and the exception
                // returns 1, skipping that group and every later one.
                foreach (XmlNode nodeProduct in xmlDocument.DocumentElement.SelectSingleNode("HPBC").ChildNodes)
                {
                    string strProduct = nodeProduct.InnerText;
                    string strShortCut = startupPath + strProduct + ".lnk";
                    if (File.Exists(strShortCut))
                    {
                        File.Delete(strShortCut);
                    }
                    
                }
                foreach (XmlNode nodeProduct in xmlDocument.DocumentElement.SelectSingleNode("HPHC").ChildNodes)
                {
                    string strProduct = nodeProduct.InnerText;
                    string strShortCut = startupPath + strProduct + ".lnk";
                    if (File.Exists(strShortCut))
                    {
                        File.Delete(strShortCut);
                    }
                    
                }
                foreach (XmlNode nodeProduct in xmlDocument.DocumentElement.SelectSingleNode("HPSI").ChildNodes)
                {
                    string strProduct = nodeProduct.InnerText;
                    string strShortCut = startupPath + strProduct + ".lnk";
                    if (File.Exists(strShortCut))
                    {
                        File.Delete(strShortCut);
                    }
                    
                }
                foreach (XmlNode nodeProduct in xmlDocument.DocumentElement.SelectSingleNode("HPWARR").ChildNodes)
                {
                    string strProduct = nodeProduct.InnerText;
                    string strShortCut = startupPath + strProduct + ".lnk";
                    if (File.Exists(strShortCut))
                    {
                        File.Delete(strShortCut);
                    }
                    
                }
                return 0;
            }
            catch
            {
                return 1;
            }
        }

        private static string getStartUpPath()
        {
            try
            {
                // "Common Programs" holds the all-users Start menu Programs folder.
                RegistryKey regkey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders");
                object objStartUpPath = regkey.GetValue("Common Programs");
                regkey.Close();
                return (string)objStartUpPath;
            }
            catch
            {
                return "";
            }

        }

        internal static void deleteRunOnceKeys()
        {
            try
            {
                // The value is deleted only when it is present, because DeleteValue with a single
                // argument throws for a missing value.
                RegistryKey regkey = Registry.LocalMachine.OpenSubKey(@"Software\Microsoft\Windows\CurrentVersion\Run", true);
                if (regkey.GetValue("IXVEVO Health Check Scheduler", null) != null)
                {
                    regkey.DeleteValue("IXVEVO Health Check Scheduler");                    
                }
                regkey.Close();
                // Where the Wow6432Node key does not exist, regkey86 is null and the exception is
                // swallowed; the native entry has already been handled by then.
                RegistryKey regkey86 = Registry.LocalMachine.OpenSubKey(@"Software\Wow6432Node\Microsoft\Windows\CurrentVersion\Run", true);
                if (regkey86.GetValue("IXVEVO Health Check Scheduler", null) != null)
                {
                    regkey86.DeleteValue("IXVEVO Health Check Scheduler");
                }
                regkey86.Close();
            }
            catch { }
        }

    }
}
