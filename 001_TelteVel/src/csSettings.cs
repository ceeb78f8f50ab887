/*
 * Provides per-session helpers shared by the diagnostic pages: loading a test-result XML file into
 * string properties, translated UI text and text direction, usage reporting, and locating and
 * starting an external executable. Translation lookups rely on setTranslationFiles having stored
 * the localized document in Application.Current.Properties; until then they return empty strings.
 * Reporting collects _Property entries in one ApplicationData object, from addTracking and then
 * from sendReportData, which adds fixed session entries and a diagnostic bit mask read from the
 * shared csAudioCheck before sending.
 */
using System;
using System.IO;
using System.Xml;
using System.Windows;
using System.Reflection;
using System.Management;

using HP.SupportFramework.HPSFReporting;
using HP.SupportFramework.HPSFCustomResource;


namespace TelteVel
{
    class csSettings
    {
        public const int MAX_PHYSICAL_DRIVES = 4;       // no more than this number for now

        private string diagModuleName;
        private string diagModuleDescription;
        private string diagModuleVersion;
        private string diagModuleWebAddress;
        private string diagModuleCLSid;
        private string diagModulePriority;

        private string testStartTime;
        private string testCompletionTime;
        private string testState;
        private string percentComplete;
        private string estimatedTimeofPerforming;

        private string hpdomExecutionTime;
        private string hpdomDiagnosticName;
        private string hpdomResultCode;
        private string hpdomStatus;
        private string hpdomNumDevices;
        private string hpdomDeviceTested;


        private string deviceProperties;
        private string debugProperties;
        /// <summary>
        /// Running counter for addTracking; each call takes the next index, starting at 0.
        /// </summary>
        private int propertyCount;
        internal const int OK = 0;

        public string[] DeviceProperties
        {
            // deviceProperties is null until loadTestResultsXml has run and found node _80, and
            // Split on null throws. An empty value yields a single empty element.
            get { return deviceProperties.Split(','); }

        }
        public string[] DebugProperties
        {
            // Same rules as DeviceProperties, applied to node _90.
            get { return debugProperties.Split(','); }

        }
        public string DiagModuleName
        {
            get { return diagModuleName; }

        }
        public string DiagModuleDescription
        {
            get { return diagModuleDescription; }

        }
        public string DiagModuleVersion
        {
            get { return diagModuleVersion; }

        }
        public string DiagModuleWebAddress
        {
            get { return diagModuleWebAddress; }

        }
        public string DiagModuleCLSid
        {
            get { return diagModuleCLSid; }

        }
        public string DiagModulePriority
        {
            get { return diagModulePriority; }

        }
        public string TestStartTime
        {
            get { return testStartTime; }

        }
        public string TestCompletionTime
        {
            get { return testCompletionTime; }

        }
        public string TestState
        {
            get { return testState; }

        }
        public string PercentComplete
        {
            get { return percentComplete; }

        }
        public string EstimatedTimeofPerforming
        {
            get { return estimatedTimeofPerforming; }

        }
        public string HpdomExecutionTime
        {
            get { return hpdomExecutionTime; }

        }
        public string HpdomDiagnosticName
        {
            get { return hpdomDiagnosticName; }

        }
        public int HpdomResultCode
        {
            // Parses the stored text as hexadecimal, e.g. "1A" gives 26. A null value gives 0, and
            // non-hex text throws FormatException.
            get { return Convert.ToInt32(hpdomResultCode, 16); }

        }
        public string HpdomStatus
        {
            get { return hpdomStatus; }

        }
        public string HpdomNumDevices
        {
            get { return hpdomNumDevices; }

        }
        public string HpdomDeviceTested
        {
            get { return hpdomDeviceTested; }

        }


        private void loadStandardProperties(XmlDocument xdoc)
        {
            var xRoot = xdoc.DocumentElement;
            // Expects the path root, diagModule, _1, TestResult. A missing element on that path
            // throws NullReferenceException, while a missing leaf attribute or node only yields
            // null through getValue.
            var xModule = xRoot.SelectSingleNode("diagModule");
            var att = xModule.Attributes;

            diagModuleName          = getValue(att["name"]);
            diagModuleDescription   = getValue(att["description"]);
            diagModuleVersion       = getValue(att["version"]);
            diagModuleWebAddress    = getValue(att["Web_address"]);
            diagModulePriority      = getValue(att["Priority"]);
            diagModuleCLSid         = getValue(att["CLS_ID"]);

            var xItem1 = xModule.SelectSingleNode("_1");
            testStartTime             = getValue(xItem1.SelectSingleNode("TestStartTime"));
            testCompletionTime        = getValue(xItem1.SelectSingleNode("TestCompletionOfTime"));
            testState                 = getValue(xItem1.SelectSingleNode("TestState"));
            percentComplete           = getValue(xItem1.SelectSingleNode("PercentComplete"));
            estimatedTimeofPerforming = getValue(xItem1.SelectSingleNode("EstimatedTimeOfPerforming"));

            var xTestResult            = xItem1.SelectSingleNode("TestResult");
            hpdomExecutionTime        = getValue(xTestResult.SelectSingleNode("_1"));
            hpdomDiagnosticName       = getValue(xTestResult.SelectSingleNode("_2"));
            hpdomResultCode           = getValue(xTestResult.SelectSingleNode("_3"));
            hpdomStatus               = getValue(xTestResult.SelectSingleNode("_4"));
            
            hpdomNumDevices           = getValue(xTestResult.SelectSingleNode("_6"));
            hpdomDeviceTested         = getValue(xTestResult.SelectSingleNode("_7"));

        }
        private void loadCustomProperties(XmlDocument xdoc)
        {
            var xRoot      = xdoc.DocumentElement;
            var xModule    = xRoot.SelectSingleNode("diagModule");

            var xItem1     = xModule.SelectSingleNode("_1");

            var xTestResult = xItem1.SelectSingleNode("TestResult");

            // Kept as comma-separated text and split on every read by DeviceProperties and
            // DebugProperties.
            deviceProperties = getValue(xTestResult.SelectSingleNode("_80"));
            debugProperties = getValue(xTestResult.SelectSingleNode("_90"));
        }

        internal void loadTestResultsXml(String filename)
        {
            var xmldocument = new XmlDocument();
            // With a null resolver, Load does not fetch external DTDs or entities that the file
            // refers to.
            xmldocument.XmlResolver = null;
            
            xmldocument.Load(filename);

            // Both loaders walk the same element path from the root, so the second can only fail
            // where the first already would.
            loadStandardProperties(xmldocument);
            loadCustomProperties(xmldocument);

            return;
        }

        private string getValue(XmlAttribute att)
        {
            // A missing attribute maps to null instead of throwing, so optional attributes simply
            // read as null.
            if (att != null)
                return att.Value;
            else
                return null;
        }

        private string getValue(XmlNode node)
        {
            // A missing node likewise maps to null; for a present node, InnerText joins all of its
            // descendant text.
            if (node != null)
                return node.InnerText;
            else
                return null;
        }

        internal void setTranslationFiles()
        {
            // pull translation strings both languages
            System.Windows.Data.XmlDataProvider provider = Application.Current.FindResource("TelteVel_Trans") as System.Windows.Data.XmlDataProvider;
            // Points the provider at the element for the current language, e.g. if getLanguage
            // returns "fr" the XPath becomes TelteVel_Trans/fr. The whole provider Document is
            // then stored for getResourceTranslation.
            provider.XPath = "TelteVel_Trans/" + HPSAfcs.getLanguage();

            // Store translations in application
            Application.Current.Properties["TelteVel_Loc"] = provider.Document;
        }

        internal String getResourceTranslation(String strKey)
        {   
            // Any failure, such as no stored document or no element for the key in the current
            // language, returns an empty string, so the control shows blank text.
            try
	        {	        
                XmlDocument xmlDoc = (XmlDocument)Application.Current.Properties["TelteVel_Loc"];
                // The lookup path is language/key under the document element, e.g. fr/COMMON_Yes.
                return xmlDoc.DocumentElement.SelectSingleNode(HPSAfcs.getLanguage() + "/" + strKey).InnerText;
	        }
	        catch
	        {
	            return "";
	        }
        }

        internal System.Windows.FlowDirection flowDirection()
        {
            string language = HPSAfcs.getLanguage();
            // Prefix match, so any language value beginning with ar or he gives right-to-left;
            // everything else is left-to-right.
            if (language.StartsWith("ar")||language.StartsWith("he"))
            {
                return System.Windows.FlowDirection.RightToLeft;
            }
            else
            {
                return System.Windows.FlowDirection.LeftToRight;
            }
        }

        /// <summary>
        /// Source of the current language for translations and text direction, and of the 64-bit
        /// check used when locating the executable.
        /// </summary>
        HPSACustomResourceFuncLib HPSAfcs = new HPSACustomResourceFuncLib();

        /// <summary>
        /// Captured when this csSettings is constructed, so the elapsed time in sendReportData
        /// covers the life of this instance.
        /// </summary>
        DateTime sessionStartTime = System.DateTime.Now;
        Reporting sessionReporting = new Reporting();
        ApplicationData sessionReportingData = new ApplicationData();
        System.Collections.Generic.List<_Property> properties = new System.Collections.Generic.List<_Property>();
        public void addTracking(int uiIndex)
        {
            // _Property is a struct assigned field by field, so all three fields must be set
            // before it is passed on.
            _Property p;
            p.Value = uiIndex.ToString();
            // Tracking entries take indexes 0, 1, 2 and so on with type b, separate from the fixed
            // type a and d entries added by sendReportData.
            p.Index = propertyCount++;
            p.Type = "b";

            this.sessionReportingData.addProperty(p);
        }

        public String sendReportData(String appName, String resultString)
        {
            // check for tracking data collection is enabled
            if (this.sessionReporting.getCIP() != 1)
            {
                // Any getCIP value other than 1 skips collection and sending and returns an empty
                // string.
                return "";
            }

            // Any exception while building or sending is swallowed; the method still returns
            // getSendError afterwards.
            try
            {
                // collect some information for the call
                // collect application name (technically reported but it is not passed from the command line
                _Property appNameProperty;
                appNameProperty.Value = appName;
                appNameProperty.Index = 0;
                appNameProperty.Type = "a";

                // collect application version
                _Property appVersionProperty;
                // Four-part version of the executing assembly, e.g. 1.2.3.4.
                appVersionProperty.Value = Assembly.GetExecutingAssembly().GetName().Version.ToString();
                appVersionProperty.Index = 1;
                appVersionProperty.Type = "a";

                // collect launch mode
                _Property appLaunchModeProperty;
                appLaunchModeProperty.Value = "0";
                appLaunchModeProperty.Index = 2;
                appLaunchModeProperty.Type = "a";

                // collect launch point if given, else use 0
                _Property appLaunchPointProperty;
                // Taken from the /p command-line argument, or 0 when it is absent or invalid.
                appLaunchPointProperty.Value = getLaunchPoint();
                appLaunchPointProperty.Index = 3;
                appLaunchPointProperty.Type = "a";

                // collect ellapsed time for the session.  it should be fairly accurate
                TimeSpan ellapsed = System.DateTime.Now - sessionStartTime;
                // Two-digit days.hours.minutes.seconds, e.g. 1 hour 5 minutes 9 seconds gives
                // 00.01.05.09. Days above 99 print three digits.
                string ellapsedString = String.Format("{0:00}.{1:00}.{2:00}.{3:00}", ellapsed.Days, ellapsed.Hours, ellapsed.Minutes, ellapsed.Seconds);
                _Property appEllapsedProperty;
                appEllapsedProperty.Value = ellapsedString;
                appEllapsedProperty.Index = 4;
                appEllapsedProperty.Type = "a";

                // send result string for backwards compatibility
                _Property appResultProperty;
                appResultProperty.Value = resultString;
                appResultProperty.Index = 5;
                appResultProperty.Type = "a";

                // collect diagnostic result bits
                _Property diagReturnProperty;
                UInt32 appResultBits = 0;
                csAudioCheck myAudioCheck = (csAudioCheck)System.Windows.Application.Current.Properties["AudioDiags"];

                // When the general check has completed, the mask is all ones (FFFFFFFF) and the
                // individual flags are ignored.
                if (myAudioCheck.bGeneraCheckComplete == true)
                {
                    appResultBits = UInt32.MaxValue;
                }
                else
                {
                    // Otherwise each false flag ORs in its bit; e.g. device and driver both false
                    // give 0x18, formatted as 00000018.
                    if (myAudioCheck.serviceWinAudioStatus == false) appResultBits |= csAudioCheck.WIN_AUDIO_SERVICE_ERROR;
                    if (myAudioCheck.serviceWinAudioEndpointBuilderStatus == false) appResultBits |= csAudioCheck.WIN_AUDIO_ENDPOINT_BUILDER_SERVICE_ERROR;
                    if (myAudioCheck.serviceWinMultiMediaClassStatus == false) appResultBits |= csAudioCheck.MULTIMEDIA_CLASS_SCHEDULER_SERVICE_ERROR;

                    if (myAudioCheck.audioDeviceStatus == false) appResultBits |= csAudioCheck.WINDOWS_AUDIO_DEVICE_ERROR;
                    if (myAudioCheck.audioDriverStatus == false) appResultBits |= csAudioCheck.WINDOWS_AUDIO_DRIVER_ERROR;
                }
                
                // Index 0 is used here with type d, while the type a entries above use indexes 0
                // through 5.
                diagReturnProperty.Index = 0;
                diagReturnProperty.Type = "d";
                diagReturnProperty.Value = appResultBits.ToString("X8");

                this.sessionReportingData.addProperty(appNameProperty);
                this.sessionReportingData.addProperty(appVersionProperty);
                this.sessionReportingData.addProperty(appLaunchModeProperty);
                this.sessionReportingData.addProperty(appLaunchPointProperty);
                this.sessionReportingData.addProperty(appEllapsedProperty);
                this.sessionReportingData.addProperty(appResultProperty);
                this.sessionReportingData.addProperty(diagReturnProperty);

                // Sends the whole accumulated data object, including any entries added earlier by
                // addTracking.
                sessionReporting.sendReport(this.sessionReportingData, 0);
                // we can't check for errors here because the call itself is async backend server could be down.
            }
            catch (System.Exception)
            {

            }

            // Returned after the try block, whether or not building or sending threw.
            return sessionReporting.getSendError();
        }


       
        /// <summary>
        /// Tries the ProgramFiles path first, and falls back to ProgramFiles(x86) only when
        /// is64BitMachine is true.
        /// </summary>
        internal Boolean isPowerAssistantAvailable()
        {
            string poweassistEXE;
            Boolean returnValue = false;

            string programFilesPath     = System.Environment.GetEnvironmentVariable("ProgramFiles");
            string programFilesX86Path  = System.Environment.GetEnvironmentVariable("ProgramFiles(x86)"); 

            // Relative suffix starting with a backslash, appended directly to the folder path.
            poweassistEXE = @"\MellaDor\HP Power Assistant\HPPA_Main.exe";

            //try decent executable file first
            if (System.IO.File.Exists(programFilesPath + poweassistEXE))
            {
                returnValue = true;
            }
            else
            {
                //check 64 bit applications in 64 bit machine
                if (HPSAfcs.is64BitMachine() && System.IO.File.Exists(programFilesX86Path + poweassistEXE))
                {
                    returnValue = true;
                }
            }

            return returnValue;
        }

        internal void launchPowerAssistant()
        {
            string poweassistEXE;
            // Uses the same lookup as isPowerAssistantAvailable, but also keeps the full path that
            // matched.
            Boolean executableFileExist = false;
            
            string programFilesPath = System.Environment.GetEnvironmentVariable("ProgramFiles");
            string programFilesX86Path = System.Environment.GetEnvironmentVariable("ProgramFiles(x86)"); 
            
            poweassistEXE = @"\MellaDor\HP Power Assistant\HPPA_Main.exe";

            //try decent executable file first
            if (System.IO.File.Exists(programFilesPath + poweassistEXE))
            {
                executableFileExist = true;
                poweassistEXE = programFilesPath + poweassistEXE;
            }
            else
            {
                //check 64 bit applications in 64 bit machine
                if (HPSAfcs.is64BitMachine() && System.IO.File.Exists(programFilesX86Path + poweassistEXE))
                {
                    executableFileExist = true;
                    poweassistEXE = programFilesX86Path + poweassistEXE;
                }
            }
        	
            // If neither location exists, the method returns without starting anything.
            if( executableFileExist == false)
            {
                //File not exist!!
                return;
            }
	        // Start failures are swallowed, so callers get no sign that launching failed.
	        try
	        {		
                System.Diagnostics.Process proc = new System.Diagnostics.Process();
                proc.StartInfo = new System.Diagnostics.ProcessStartInfo
                {
                    FileName = poweassistEXE,
                };

                proc.Start();
	        }
	        catch
	        {

	        }
        }

        /// <summary>
        /// Returns the path of the OEM scripts folder under the Windows directory
        /// </summary>
        /// <returns></returns>
        internal string getScriptsDir()
        {
            // Built by plain concatenation, so the result always ends with a backslash.
            return System.Environment.GetEnvironmentVariable("windir") + "\\help\\oem\\scripts\\";
        }

        /// <summary>
        /// Returns the executing path of the application
        /// </summary>
        /// <returns></returns>
        internal string getAppPath()
        {
            // Folder that holds the file of the currently executing assembly.
            return Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
        }

        /// <summary>
        /// look at the command line and retrieve the launch point for data collection.
        /// </summary>
        /// <returns></returns>
        private string getLaunchPoint()
        {
            // Stays 0 when /p is absent, has no following value, or its value is not a whole
            // number from 0 to 99.
            string result = "0";
            string[] args = System.Environment.GetCommandLineArgs();
            for (int i = 0; i < args.Length; i++)
            {
                string arg = args[i];
                // ToLower makes the match case-insensitive, so /P also works. The first /p that
                // has a following value ends the loop, whichever way it is parsed.
                if (arg.ToLower().Equals("/p"))
                {
                    if (args.Length > i + 1)
                    {
                        result = args[i + 1];
                        uint temp;
                        // uint.TryParse rejects negatives and text, so /p 42 gives 42, while /p
                        // 150 and /p abc both give 0.
                        if (!uint.TryParse(result, out temp))
                        {
                            result = "0";
                            break;
                        }
                        else if (temp > 99)
                        {
                            result = "0";
                        }
                        break;
                    }
                }
            }
            return result;
        }

    }
}
