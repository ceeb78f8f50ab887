/*
 * Plays the test sound on one endpoint through the right channel and asks whether it was heard.
 * The endpoint ID comes in through the constructor and selects the result slots in the shared
 * check object. Page_Loaded starts playback on a background worker, and the Yes and No buttons
 * record the answer. A click marks the slot as tested, restores the volume through the check
 * object and opens the result page. Playback errors are kept only as flags on the shared object,
 * which the result page later reports.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.ComponentModel;

namespace TelteVel
{
    /// <summary>
    /// Interaction logic for VolumeRight.xaml
    /// VolumeLeft for the right channel; both answers go on to the results.
    /// </summary>
    public partial class VolumeRight : System.Windows.Controls.Page
    {
        private csSettings              HCSettings              = new csSettings();
        /// <summary>
        /// This is the same object the other pages and App use, so answers written here are what
        /// the result page and the exit report read.
        /// </summary>
        private csAudioCheck            audioDiags              =   (csAudioCheck)System.Windows.Application.Current.Properties["AudioDiags"];

        /// <summary>
        /// Loaded can be raised more than once for one page instance, and this flag stops the sound
        /// from being played and the worker started a second time.
        /// </summary>
        private bool                    isPageLoaded;
        private string                  currEndpointID;

        public VolumeRight(string strEndpoint)
        {
            InitializeComponent();
            this.currEndpointID = strEndpoint;
        }

        private void btnYes_Click(object sender, RoutedEventArgs e)
        {
            saveRightChannelResult(true);
        }

        private void btnNo_Click(object sender, RoutedEventArgs e)
        {
            saveRightChannelResult(false);
        }

        private void saveRightChannelResult(bool bHeard)
        {
            // This is the counterpart of the 0 set at the start of playAudio, so the play status
            // changes as soon as the user has answered.
            AudioEndpointsCtrl.AudioEndpointsCtrl.setAudioPlayStatus(1);

            // Every slot whose ID matches is updated. If no slot matches, nothing is recorded and
            // the result page shows no line for this endpoint.
            for (int index = 0; index < audioDiags.iAudioEndpointCount; index++)
            {
                if (this.currEndpointID == audioDiags.TestResult[index].strEndpointID)
                {
                    audioDiags.TestResult[index].hasTested          = true;
                    audioDiags.TestResult[index].rightChannelResult = bHeard;
                }
            }

            // The volume setting is restored after the answer is stored and before the page is
            // left, so it also runs on a No answer.
            audioDiags.RestoreVolumeSetting();
            // An empty argument makes the result page add no "skipped" note.
            this.NavigationService.Navigate(new Main(""));
        }

        /// <summary>
        /// doworker to play testing audio on the right channel.
        /// </summary>
        public void playAudio(object obj, DoWorkEventArgs e)
        {
            // This runs on the worker thread; the user's answer later sets the status back to 1 in
            // saveRightChannelResult.
            AudioEndpointsCtrl.AudioEndpointsCtrl.setAudioPlayStatus(0);

            String Endpoint_Audio = Application.Current.Properties["AudioSource"].ToString();
            // A balance of 100 turns the left channel down, so the sound comes from the right.
            AudioEndpointsCtrl.PlayAudioClass myPlayAudio = new AudioEndpointsCtrl.PlayAudioClass(currEndpointID, Endpoint_Audio, 100);

            // A return of 1 is kept as a file error and any other non-zero value as a playback
            // error. A return of 0 sets no flag, and earlier flags are left as they are.
            int playWaveResult = myPlayAudio.PlayAudio();
            if (playWaveResult == 1)
            {
                audioDiags.bFileError = true;
            }
            else if (playWaveResult != 0)
            {
                audioDiags.bPlayWaveError = true;
            }
        }

        /// <summary>
        /// BackgroundWorker raises this on the thread that started it, so the buttons can be
        /// changed here after playback ends.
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
            // The endpoint is looked up again by its ID only to show its friendly name above the
            // question.
            AudioEndpointManager.getAudioEndpointInfoByID(this.currEndpointID, ref CurrentEndPointInfo);
            textAudioEndpointName.Text = CurrentEndPointInfo.strDeviceFriendlyName;

            // Detect Language & set Text direction of page (Right-to-Left)
            this.FlowDirection = HCSettings.flowDirection();

            butYes.IsEnabled = true;
            butNo.IsEnabled = true;

            // Set Translations
            SpeakerRight_Title.Text     = HCSettings.getResourceTranslation("SpeakerRight_Title");
            SpeakerRight_Desc1.Text     = HCSettings.getResourceTranslation("SpeakerRight_Desc1");
            COMMON_Yes.Text             = HCSettings.getResourceTranslation("COMMON_Yes");
            COMMON_No.Text              = HCSettings.getResourceTranslation("COMMON_No");

            // Playing on a worker keeps the page responsive while PlayAudio runs.
            BackgroundWorker worker = new BackgroundWorker();
            worker.DoWork += new DoWorkEventHandler(playAudio);
            worker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(playAudio_Done);
            worker.RunWorkerAsync();
        }
    }
}
