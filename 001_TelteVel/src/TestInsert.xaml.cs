using System.Windows;
using System.Windows.Controls;

namespace TelteVel
{
    /// <summary>
    /// Interaction logic for TestInsert.xaml
    /// Asks the user to connect speakers or headphones before the speaker test
    /// </summary>
    public partial class TestInsert : Page
    {
        private csSettings HCSettings = new csSettings();
        private string currEndpointID;

        public TestInsert(string strEndpoint)
        {
            InitializeComponent();
            currEndpointID = strEndpoint;
        }

        /// <summary>
        /// Click on Next button
        /// Go to next page VolumeLeft with the same endpoint
        /// </summary>
        private void btnNext_Click(object sender, RoutedEventArgs e)
        {
            this.NavigationService.Navigate(new VolumeLeft(currEndpointID));
        }

        private void Page_Loaded(object sender, RoutedEventArgs e)
        {
            HP.SupportFramework.HPSFCustomResource.HPSACustomWindow hpMain = (HP.SupportFramework.HPSFCustomResource.HPSACustomWindow)System.Windows.Application.Current.Properties["mainWindow"];
            hpMain.refreshButton.IsEnabled = false;
            hpMain.settingsButton.IsEnabled = true;

            //Set LTR or RTL mode
            this.FlowDirection = HCSettings.flowDirection();

            //Set translated text
            TestInsert_Title.Text = HCSettings.getResourceTranslation("TestInsert_Title");
            TestInsert_Desc1.Text = HCSettings.getResourceTranslation("TestInsert_Desc1");
            COMMON_Next.Text = HCSettings.getResourceTranslation("COMMON_Next");
        }
    }
}
