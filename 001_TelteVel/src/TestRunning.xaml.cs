using System.ComponentModel;
using System.ServiceProcess;
using System.Windows;
using System.Windows.Controls;
using AudioEndpointsCtrl;

namespace TelteVel
{
    /// <summary>
    /// Interaction logic for TestRunning.xaml
    /// Runs the general check of services, devices, endpoints and the default endpoint's volume,
    /// then goes on to the page that its result calls for.
    /// </summary>
    public partial class TestRunning : Page
    {
        private csSettings HCSettings = new csSettings();
        private csAudioCheck audioDiags = (csAudioCheck)System.Windows.Application.Current.Properties["AudioDiags"];
        private string defaultEndpointID = "";

        public TestRunning()
        {
            InitializeComponent();
        }

        /// <summary>
        /// doworker for the general check; it only sets flags on the shared check object.
        /// </summary>
        private void generalCheck(object obj, DoWorkEventArgs e)
        {
            AudioEndpointsCtrl.AudioEndpointsCtrl endpointCtrl = new AudioEndpointsCtrl.AudioEndpointsCtrl();

            // Init resets the result flags, so it runs before any of them is set.
            int iCount = AudioEndpointsCtrl.AudioEndpointsCtrl.getAudioEndpointCount();
            audioDiags.Init(iCount);

            AudioServcieCheck services = new AudioServcieCheck();
            audioDiags.serviceWinAudioStatus = isServiceRunning(services, services.sWindowAudio);
            audioDiags.serviceWinAudioEndpointBuilderStatus = isServiceRunning(services, services.sWindowAudioEndpointBuilder);
            audioDiags.serviceWinMultiMediaClassStatus = isServiceRunning(services, services.sMultimediaClassScheduler);

            AudioDeviceInfoWMI devices = new AudioDeviceInfoWMI();
            audioDiags.audioDeviceStatus = devices.audioDevcieCount > 0;
            audioDiags.audioDriverStatus = true;
            for (int index = 0; index < devices.audioDevcieCount; index++)
            {
                string statusString = "";
                if (devices.getAudioDriverStatus(devices.audioDeviceInfo[index], ref statusString) != 0)
                {
                    audioDiags.audioDriverStatus = false;
                }
            }

            AudioEndpointsCtrl.AudioEndpointsCtrl.AudioEndpointInfo[] endpoints = new AudioEndpointsCtrl.AudioEndpointsCtrl.AudioEndpointInfo[iCount];
            endpointCtrl.getAllAudioEndpointsInfo(ref endpoints);
            for (int index = 0; index < iCount; index++)
            {
                audioDiags.TestResult[index].strEndpointID = endpoints[index].strDeviceID;
                audioDiags.TestResult[index].audioEndpointStatus = endpointCtrl.getAudioEndpointStatus(endpoints[index]) == "Active";
            }

            AudioEndpointsCtrl.AudioEndpointsCtrl.AudioEndpointInfo defaultInfo = new AudioEndpointsCtrl.AudioEndpointsCtrl.AudioEndpointInfo();
            audioDiags.defaultEndpointStatus = endpointCtrl.getCurrentDefaultAudioEndpoint(ref defaultInfo) == 0;
            if (audioDiags.defaultEndpointStatus)
            {
                defaultEndpointID = defaultInfo.strDeviceID;
                for (int index = 0; index < iCount; index++)
                {
                    if (audioDiags.TestResult[index].strEndpointID == defaultEndpointID)
                    {
                        audioDiags.TestResult[index].isDefault = true;
                    }
                }
                audioDiags.defaultEndpointMuteStatus = !defaultInfo.bMute;
                // Bit i is set for each channel whose volume is under a tenth.
                for (int channel = 0; channel < defaultInfo.iChannelCount; channel++)
                {
                    if (defaultInfo.fVolumeScalar[channel] < 0.1f)
                    {
                        audioDiags.defaultEndpointVolumeLowStatusBits |= (uint)1 << channel;
                    }
                }
                audioDiags.defaultEndpointVolumeStatus = audioDiags.defaultEndpointVolumeLowStatusBits == 0;
            }
        }

        /// <summary>
        /// A service that is not running is started once and read again.
        /// </summary>
        private bool isServiceRunning(AudioServcieCheck services, ServiceController sc)
        {
            if (services.getServcieStatus(sc) != "Running")
            {
                services.restartWinService(sc);
            }
            return services.getServcieStatus(sc) == "Running";
        }

        /// <summary>
        /// A service or device fault goes to the results, a volume fault to the volume page, and
        /// a sound setup that passed to the choice of the default endpoint.
        /// </summary>
        private void generalCheck_Done(object obj, RunWorkerCompletedEventArgs e)
        {
            if (audioDiags.ConfigCheckResult() != 0 || audioDiags.DeviceCheckResult() != 0)
            {
                this.NavigationService.Navigate(new Main(""));
            }
            else if (audioDiags.VolumeCheckResult() != 0)
            {
                this.NavigationService.Navigate(new Volume(defaultEndpointID));
            }
            else
            {
                this.NavigationService.Navigate(new DefaultChoice(defaultEndpointID));
            }
        }

        private void Page_Loaded(object sender, RoutedEventArgs e)
        {
            HP.SupportFramework.HPSFCustomResource.HPSACustomWindow hpMain = (HP.SupportFramework.HPSFCustomResource.HPSACustomWindow)System.Windows.Application.Current.Properties["mainWindow"];

            // Neither refresh nor settings is offered while the check runs.
            hpMain.refreshButton.IsEnabled = false;
            hpMain.settingsButton.IsEnabled = false;

            //Set LTR or RTL mode
            this.FlowDirection = HCSettings.flowDirection();

            //Set translated text
            TestRunning_Title.Text = HCSettings.getResourceTranslation("TestRunning_Title");
            TestRunning_Desc1.Text = HCSettings.getResourceTranslation("TestRunning_Desc1");

            BackgroundWorker worker = new BackgroundWorker();
            worker.DoWork += new DoWorkEventHandler(generalCheck);
            worker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(generalCheck_Done);
            worker.RunWorkerAsync();
        }
    }
}
