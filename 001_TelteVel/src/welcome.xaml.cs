/*
 * Sets up an introductory page. On load, it applies the configured flow direction, mirrors the
 * next-arrow image in right-to-left mode, and fills each text block with a translated resource
 * string. Clicking the test button saves whether the page should show again, taken from the
 * checkbox, under the user's application registry data. It then navigates to the test-running
 * page.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms;
using System.Windows.Media;
namespace TelteVel
{
    /// <summary>
    /// Interaction logic for Welcome.xaml
    /// </summary>
    /// 
    public partial class welcome : Page
    {
        private csSettings HCSettings = new csSettings();
        
        public welcome()
        {
            InitializeComponent();
        }

        /// <summary>
        /// click on test button
        /// Go to next page testRunning
        /// </summary>
        private void btnTest_Click(object sender, RoutedEventArgs e)
        {
            // IsChecked is a nullable bool, so the negation flips it: checking the box stores
            // False under showWelcome, and leaving it unchecked stores True.
            System.Windows.Forms.Application.UserAppDataRegistry.SetValue("showWelcome", !chkShowAgain.IsChecked);
            this.NavigationService.Navigate(new TestRunning());

        }

       private void Page_Loaded(object sender, RoutedEventArgs e)
        {
            //Set LTR or RTL mode
            this.FlowDirection = HCSettings.flowDirection();

            //Set rotate if RTL mode
            //There is no RTL image.. so rotate
            if(this.FlowDirection == System.Windows.FlowDirection.RightToLeft)
            {
                // A centred origin makes the horizontal flip mirror the image in place; with the
                // default top-left origin, the mirrored image would be drawn outside its own area.
                imgNext.RenderTransformOrigin = new Point(0.5, 0.5);
                imgNext.RenderTransform = new ScaleTransform() { ScaleX = -1 };  
            }

            //Set translated text
            WelcomeTitleText.Text = HCSettings.getResourceTranslation("Welcome_Title");
            Welcome_Desc1.Text = HCSettings.getResourceTranslation("Welcome_Desc1");
            Welcome_Desc2.Text = HCSettings.getResourceTranslation("Welcome_Desc2");
            Welcome_bullet1.Text = HCSettings.getResourceTranslation("Welcome_bullet1");
            Welcome_bullet2.Text = HCSettings.getResourceTranslation("Welcome_bullet2");
            Welcome_bullet3.Text = HCSettings.getResourceTranslation("Welcome_bullet3");
            Welcome_Desc3.Text = HCSettings.getResourceTranslation("Welcome_Desc3");
            WelcomeShowAgain.Text = HCSettings.getResourceTranslation("WelcomeShowAgain");
            COMMON_Next.Text = HCSettings.getResourceTranslation("COMMON_Next");
        }
    }
}
