/*
 * Runs the left-channel step of a per-endpoint speaker test. On first load it shows the endpoint's
 * friendly name and translated texts, then plays the configured audio source on a
 * BackgroundWorker. The user's Yes or No answer is written into the shared csAudioCheck result for
 * the matching endpoint ID. The saved channel volumes are then restored, and navigation moves to
 * VolumeRight for the same endpoint. The csAudioCheck instance is read from
 * Application.Current.Properties["AudioDiags"], so it must be stored there before this page is
 * constructed.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.ComponentModel;
using AudioEndpointsCtrl;

namespace TelteVel
{
    /// <summary>
    /// Interaction logic for VolumeLeft.xaml
    /// </summary>
    public partial class VolumeLeft : System.Windows.Controls.Page
    {
        private csSettings              HCSettings              = new csSettings();
        /// <summary>
        /// Read once when the page is constructed, so the AudioDiags entry must already hold an
        /// initialised csAudioCheck at that point.
        /// </summary>
        private csAudioCheck            audioDiags              =   (csAudioCheck)System.Windows.Application.Current.Properties["AudioDiags"];

        /// <summary>
        /// Guards Page_Loaded so that returning to this page through navigation does not start a
        /// second playback.
        /// </summary>
        private bool                    isPageLoaded;
        /// <summary>
        /// Endpoint ID handed over by the previous page; it selects the playback device, matches
        /// TestResult entries and is forwarded to VolumeRight.
        /// </summary>
        private string                  currEndpointID;

        public VolumeLeft(string strEndpoint)
        {
            InitializeComponent();
            this.currEndpointID = strEndpoint;
        }

        private void btnYes_Click(object sender, RoutedEventArgs e)
        {
            // Play status goes back to 1 once the user answers; playAudio set it to 0 when
            // playback began.
            AudioEndpointsCtrl.AudioEndpointsCtrl.setAudioPlayStatus(1);

            //the value is True, left speaker beep
            for ( int index = 0; index < audioDiags.iAudioEndpointCount; index++)
            {
                // Linear search over the first iAudioEndpointCount entries. Every entry with a
                // matching ID is marked; if none match, nothing is recorded, but navigation still
                // proceeds.
                if (this.currEndpointID == audioDiags.TestResult[index].strEndpointID)
                {
                    audioDiags.TestResult[index].hasTested          = true;
                    audioDiags.TestResult[index].leftChannelResult  = true;
                }
            }
            // Writes saved levels back only for channels flagged as changed. Doing this before
            // navigating means the right-channel page starts from the restored volume.
            audioDiags.RestoreVolumeSetting();
            this.NavigationService.Navigate(new VolumeRight(this.currEndpointID));
        }


        /// <summary>
        /// Same steps as btnYes_Click, except the left channel is recorded as failed.
        /// </summary>
        private void btnNo_Click(object sender, RoutedEventArgs e)
        {
            AudioEndpointsCtrl.AudioEndpointsCtrl.setAudioPlayStatus(1);

            //the value is False, left speaker beep
            for (int index = 0; index < audioDiags.iAudioEndpointCount; index++)
            {
                if (this.currEndpointID == audioDiags.TestResult[index].strEndpointID)
                {
                    audioDiags.TestResult[index].hasTested          = true;
                    audioDiags.TestResult[index].leftChannelResult  = false;
                }
            }

            audioDiags.RestoreVolumeSetting();
            this.NavigationService.Navigate(new VolumeRight (this.currEndpointID));
        }

        /// <summary>
        /// doworker to play testing audio.
        /// </summary>
        /// <param name="obj"></param>
        /// <param name="e"></param>
        public void playAudio(object obj, DoWorkEventArgs e)
        {
            // Runs on the worker thread, so it only sets flags on the shared csAudioCheck and
            // touches no UI elements.
            int playWaveResult;

            AudioEndpointsCtrl.AudioEndpointsCtrl.setAudioPlayStatus(0);
            
            playWaveResult = 0;
            //default volume audio to play .wav, currently.
            String Endpoint_Audio = Application.Current.Properties["AudioSource"].ToString();
            // Builds a player for this endpoint and the file path stored under AudioSource; that
            // property must be set, or ToString throws.
            AudioEndpointsCtrl.PlayAudioClass myPlayAudio = new AudioEndpointsCtrl.PlayAudioClass(currEndpointID, Endpoint_Audio, -100);

            playWaveResult = myPlayAudio.PlayAudio();

            // A result of 1 is recorded as a file error and any other non-zero value as a playback
            // error, e.g. 2 sets bPlayWaveError. A result of 0 leaves both flags untouched.
            if (playWaveResult != 0)
            {
                if (playWaveResult == 1)
                {
                    audioDiags.bFileError = true;
                }
                else
                {
                    audioDiags.bPlayWaveError = true;
                }
            }
        }

        /// <summary>
        /// Raised on the UI thread after playAudio returns, including when it threw, so the answer
        /// buttons are re-enabled in every case.
        /// </summary>
        public void playAudio_Done(object obj, RunWorkerCompletedEventArgs e)
        {
            butYes.IsEnabled = true;
            butNo.IsEnabled = true;
        }

        private void Page_Loaded(object sender, RoutedEventArgs e)
        {
            if (isPageLoaded)
            {
                return;
            }

            isPageLoaded = true;

            AudioEndpointsCtrl.AudioEndpointsCtrl.AudioEndpointInfo CurrentEndPointInfo = new AudioEndpointsCtrl.AudioEndpointsCtrl.AudioEndpointInfo();
            AudioEndpointsCtrl.AudioEndpointsCtrl AudioEndpointManager = new AudioEndpointsCtrl.AudioEndpointsCtrl();
            AudioEndpointManager.getAudioEndpointInfoByID(this.currEndpointID, ref CurrentEndPointInfo);
            textAudioEndpointName.Text = CurrentEndPointInfo.strDeviceFriendlyName;

            // Detect Language & set Text direction of page (Right-to-Left)
            this.FlowDirection = HCSettings.flowDirection();

            // The buttons are enabled before playback starts, so the user can answer while the
            // sound is still playing.
            butYes.IsEnabled = true;
            butNo.IsEnabled = true;

            // Set Translations
            SpeakerLeft_Title.Text      = HCSettings.getResourceTranslation("SpeakerLeft_Title");
            SpeakerLeft_Desc1.Text      = HCSettings.getResourceTranslation("SpeakerLeft_Desc1");
            COMMON_Yes.Text             = HCSettings.getResourceTranslation("COMMON_Yes");
            COMMON_No.Text              = HCSettings.getResourceTranslation("COMMON_No");

            // Playback runs off the UI thread so the page stays responsive while the audio plays.
            BackgroundWorker worker = new BackgroundWorker();
            worker.DoWork += new DoWorkEventHandler(playAudio);
            worker.WorkerReportsProgress = true;
            worker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(playAudio_Done);
            worker.RunWorkerAsync();

        }
    }
}
