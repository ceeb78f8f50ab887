// Stand-in for the host framework's usage reporting (HP.SupportFramework), which can't be had
// here: only what TelteVel calls. The opt-in value lives in the user's registry; a report is
// written to a file in the temp folder instead of being sent.
using System;
using System.Collections.Generic;
using System.IO;
using Microsoft.Win32;

namespace HP.SupportFramework.HPSFReporting
{
    public struct _Property
    {
        public string Value;
        public int Index;
        public string Type;
    }

    public class ApplicationData
    {
        internal readonly List<_Property> properties = new List<_Property>();

        public void addProperty(_Property property)
        {
            properties.Add(property);
        }
    }

    public class Reporting
    {
        private const string settingsKeyPath = @"Software\MellaDor\HPSF";
        private string sendError = "";

        /// <summary>The opt-in value: 1 shares usage data, 2 does not, 0 was never asked.</summary>
        public int getCIP()
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(settingsKeyPath))
            {
                return key == null ? 0 : Convert.ToInt32(key.GetValue("CIP", 0));
            }
        }

        public void setCIP(int value)
        {
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(settingsKeyPath))
            {
                key.SetValue("CIP", value);
            }
        }

        public void sendReport(ApplicationData data, int sendMode)
        {
            try
            {
                List<string> lines = new List<string>();
                foreach (_Property property in data.properties)
                {
                    lines.Add(property.Type + property.Index + "=" + property.Value);
                }
                File.WriteAllLines(Path.Combine(Path.GetTempPath(), "HPSFReport.txt"), lines);
                sendError = "";
            }
            catch (Exception e)
            {
                sendError = e.Message;
            }
        }

        public string getSendError()
        {
            return sendError;
        }
    }
}
