using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms;

namespace TelteVel
{
    /// <summary>
    /// Interaction logic for volume.xaml
    /// </summary>
    /// 
    public partial class Volume : Page
    {
        private csSettings HCSettings = new csSettings();
        private string currEndpointID;
        
        /// <summary>
        /// Without an endpoint, the ID stays empty.
        /// </summary>
        public Volume()
        {
            InitializeComponent();
            currEndpointID = "";
        }

        public Volume(string strEndpoint)
        {
            InitializeComponent();
            currEndpointID = strEndpoint;
        }

        /// <summary>
        /// Click on Yes button
        /// Unmute the endpoint, set its master volume to half and go on to the speaker test
        /// </summary>
        private void btnYes_Click(object sender, RoutedEventArgs e)
        {
            AudioEndpointsCtrl.AudioEndpointsCtrl.AudioEndpointInfo aei = new AudioEndpointsCtrl.AudioEndpointsCtrl.AudioEndpointInfo();
            AudioEndpointsCtrl.AudioEndpointsCtrl endpointctrl = new AudioEndpointsCtrl.AudioEndpointsCtrl();
            endpointctrl.getAudioEndpointInfoByID(currEndpointID, ref aei);

            endpointctrl.ConfigAudioEndpointMuteStatus(currEndpointID, false);
            endpointctrl.ConfigAudioEndpointMasterVolumeScalar(currEndpointID, (aei.fVolumeRangeMinDB + aei.fVolumeRangeMaxDB) / 2, 0.5f);

            this.NavigationService.Navigate(new DefaultChoice(currEndpointID));
        }

        /// <summary>
        /// Click on No button
        /// Go to next page main
        /// </summary>
        private void btnNo_Click(object sender, RoutedEventArgs e)
        {
            // An empty argument sends the user back to the main page with no skip marker.
            this.NavigationService.Navigate(new Main(""));
        }

        /// <summary>
        /// Page is loaded
        /// load the data and set the visuals into app
        /// </summary>
        private void Page_Loaded(object sender, RoutedEventArgs e)
        {
            //Set LTR or RTL mode
            this.FlowDirection = HCSettings.flowDirection();

            //Set translated text
            Volume_Title.Text = HCSettings.getResourceTranslation("Volume_Title");
            Volume_Desc1.Text = HCSettings.getResourceTranslation("Volume_Desc1");

            // The button labels are set here because the XAML leaves them empty.
            COMMON_No.Text = HCSettings.getResourceTranslation("COMMON_No");
            COMMON_Yes.Text = HCSettings.getResourceTranslation("COMMON_Yes");
        }
    }
}
