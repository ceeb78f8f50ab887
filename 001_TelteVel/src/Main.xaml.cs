/*
 * Builds the result page from the shared check object kept in the application properties under
 * "AudioDiags". Each check's result code is appended to a resource key to pick its translated
 * text, and one line is listed for each endpoint that went through the speaker test. Notes for a
 * skipped test and for sound file or playback errors follow. All of this happens in Page_Loaded,
 * so the page reads the shared state each time it loads.
 */
using System.Windows;
using System.Windows.Controls;

namespace TelteVel
{
    /// <summary>
    /// Interaction logic for Main.xaml
    /// Shows the results of the general check and of the speaker test
    /// </summary>
    public partial class Main : Page
    {
        private csSettings HCSettings = new csSettings();
        private csAudioCheck audioDiags = (csAudioCheck)System.Windows.Application.Current.Properties["AudioDiags"];
        private string strSpeakerTest;

        /// <summary>
        /// "skipped" tells that the user declined the speaker test.
        /// </summary>
        public Main(string strSpeakerTest)
        {
            InitializeComponent();
            this.strSpeakerTest = strSpeakerTest;
        }

        private void addSpeakerResult(string strText)
        {
            // Wrapping keeps a long device name and its result text inside the panel width instead
            // of cutting them off.
            panelSpeakerResults.Children.Add(new TextBlock() { Text = strText, TextWrapping = TextWrapping.Wrap });
        }

        private void Page_Loaded(object sender, RoutedEventArgs e)
        {
            HP.SupportFramework.HPSFCustomResource.HPSACustomWindow hpMain = (HP.SupportFramework.HPSFCustomResource.HPSACustomWindow)System.Windows.Application.Current.Properties["mainWindow"];

            // The check is over, so it can be run again and settings can be changed.
            hpMain.refreshButton.IsEnabled = true;
            hpMain.settingsButton.IsEnabled = true;

            //Set LTR or RTL mode
            this.FlowDirection = HCSettings.flowDirection();

            //Set translated text; each result code has its own text
            Main_Title.Text = HCSettings.getResourceTranslation("Main_Title");
            // The key carries the numeric code, so a config result of 0 reads "Main_Config_0";
            // every code the check can return needs its own translation entry.
            textConfigResult.Text = HCSettings.getResourceTranslation("Main_Config_" + audioDiags.ConfigCheckResult());
            textDeviceResult.Text = HCSettings.getResourceTranslation("Main_Device_" + audioDiags.DeviceCheckResult());
            textVolumeResult.Text = HCSettings.getResourceTranslation("Main_Volume_" + audioDiags.VolumeCheckResult());

            // Loaded can be raised again when the frame shows this page a second time, and without
            // clearing, every endpoint line would be added twice.
            panelSpeakerResults.Children.Clear();
            AudioEndpointsCtrl.AudioEndpointsCtrl endpointctrl = new AudioEndpointsCtrl.AudioEndpointsCtrl();
            for (int index = 0; index < audioDiags.iAudioEndpointCount; index++)
            {
                // Only endpoints whose hasTested flag was set by the speaker test answer get a
                // line; the others stay unlisted.
                if (audioDiags.TestResult[index].hasTested)
                {
                    AudioEndpointsCtrl.AudioEndpointsCtrl.AudioEndpointInfo aei = new AudioEndpointsCtrl.AudioEndpointsCtrl.AudioEndpointInfo();
                    endpointctrl.getAudioEndpointInfoByID(audioDiags.TestResult[index].strEndpointID, ref aei);
                    // AudioEndpointTestResult gives 1 when the left channel was not heard, 2 when
                    // only the right was not heard and 0 when both were heard. A slot with only
                    // the left channel heard therefore shows "Main_Endpoint_2".
                    addSpeakerResult(aei.strDeviceFriendlyName + ": " + HCSettings.getResourceTranslation("Main_Endpoint_" + audioDiags.AudioEndpointTestResult(audioDiags.TestResult[index])));
                }
            }
            // The right channel page passes "" here, so this note appears only when a caller
            // passes exactly "skipped".
            if (strSpeakerTest == "skipped")
            {
                addSpeakerResult(HCSettings.getResourceTranslation("Main_Skipped"));
            }
            // These flags are set by the playback workers and stay set until Init clears them at
            // the start of the next check.
            if (audioDiags.bFileError)
            {
                addSpeakerResult(HCSettings.getResourceTranslation("Main_FileError"));
            }
            if (audioDiags.bPlayWaveError)
            {
                addSpeakerResult(HCSettings.getResourceTranslation("Main_PlayError"));
            }
        }
    }
}
