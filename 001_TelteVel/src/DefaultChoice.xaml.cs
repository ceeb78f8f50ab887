using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms;

namespace TelteVel
{
    /// <summary>
    /// Interaction logic for default_choice.xaml
    /// </summary>
    /// 
    public partial class DefaultChoice : Page
    {
        /// <summary>
        /// Each page builds its own settings object for the text direction and the translated
        /// strings.
        /// </summary>
        private csSettings HCSettings = new csSettings();
        private string currEndpointID;
        
        /// <summary>
        /// With no endpoint given, the ID stays empty, so the device lookup on load gets an empty
        /// ID.
        /// </summary>
        public DefaultChoice()
        {
            InitializeComponent();
            currEndpointID = "";
        }

        /// <summary>
        /// The endpoint ID passed in here is forwarded to the next page, so the device tested is
        /// the one shown here.
        /// </summary>
        public DefaultChoice(string strEndpoint)
        {
            InitializeComponent();
            currEndpointID = strEndpoint;
        }

        /// <summary>
        /// Click on Yes button
        /// Go to next page Test Insert
        /// </summary>
        private void btnYes_Click(object sender, RoutedEventArgs e)
        {
            // The same endpoint ID goes on, so the test runs on the device the user just
            // confirmed.
            this.NavigationService.Navigate(new TestInsert(currEndpointID));
        }

        /// <summary>
        /// Click on No button
        /// Go back to main page
        /// </summary>
        private void btnNo_Click(object sender, RoutedEventArgs e)
        {
            // The "skipped" argument tells the main page the user declined this device.
            this.NavigationService.Navigate(new Main("skipped"));
        }

        /// <summary>
        /// Page is loaded
        /// load the data and set the visuals into app
        /// </summary>
        private void Page_Loaded(object sender, RoutedEventArgs e)
        {
            // The main window is stored under the "mainWindow" key as this custom window type; if
            // that entry is missing or of another type, this cast fails.
            HP.SupportFramework.HPSFCustomResource.HPSACustomWindow hpMain = (HP.SupportFramework.HPSFCustomResource.HPSACustomWindow)System.Windows.Application.Current.Properties["mainWindow"];

            // Refresh is turned off while this page is shown, and settings stays available.
            hpMain.refreshButton.IsEnabled = false;
            hpMain.settingsButton.IsEnabled = true;

            AudioEndpointsCtrl.AudioEndpointsCtrl.AudioEndpointInfo aei = new AudioEndpointsCtrl.AudioEndpointsCtrl.AudioEndpointInfo();
            AudioEndpointsCtrl.AudioEndpointsCtrl endpointctrl = new AudioEndpointsCtrl.AudioEndpointsCtrl();
            // The lookup fills aei by reference; its friendly name is shown below as the default
            // device.
            endpointctrl.getAudioEndpointInfoByID(currEndpointID, ref aei);

            //Set LTR or RTL mode
            this.FlowDirection = HCSettings.flowDirection();

            //Set translated text
            Default_Choice_Title.Text = HCSettings.getResourceTranslation("Default_Choice_Title");
            Default_Choice_Desc1.Text = HCSettings.getResourceTranslation("Default_Choice_Desc1");
            Default_Choice_Desc2.Text = HCSettings.getResourceTranslation("Default_Choice_Desc2");

            COMMON_Yes.Text = HCSettings.getResourceTranslation("COMMON_Yes");
            COMMON_No.Text = HCSettings.getResourceTranslation("COMMON_No");

            // This is the name of the default device that the user confirms with Yes or No.
            textDefaultAudioEndpoint.Text = aei.strDeviceFriendlyName;
        }
    }
}
