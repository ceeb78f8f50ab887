/*
 * Runs a settings page with two yes/no choices: one stored through the reporting library as 1 or
 * 2, and one stored as a showWelcome string under the user's registry key. Page_Loaded marks the
 * application as being in settings and fills the radio buttons while bIsLoading is set. Later
 * Checked events then enable btnNext. Saving writes both values and disables btnNext again. OK
 * saves and navigates back, while Cancel navigates back without saving; both clear the inSettings
 * flag.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Automation;
using System.Windows.Automation.Peers;
using Microsoft.Win32;
using HPSFCustomResource = HP.SupportFramework.HPSFCustomResource;
using HPSFReporting = HP.SupportFramework.HPSFReporting;

namespace TelteVel
{
    /// <summary>
    /// Interaction logic for Settings.xaml
    /// </summary>
    public partial class Settings : Page
    {
        private bool bHasChanged =false;
        private int iTabIndex =0;
        /// <summary>
        /// Stays true only while loadGeneralSettings sets radio buttons itself, so that those
        /// changes do not count as user edits.
        /// </summary>
        private bool bIsLoading = false;
        csSettings HCSettings = new csSettings();
        HPSFCustomResource.HPSACustomResourceFuncLib HPSAfcs = new HPSFCustomResource.HPSACustomResourceFuncLib();
        HPSFReporting.Reporting hpsfReport = new HPSFReporting.Reporting();

        public Settings()
        {
            InitializeComponent();

            this.FlowDirection = HCSettings.flowDirection();

            if (this.FlowDirection == FlowDirection.RightToLeft)
            {
                // Flipping ScaleX to -1 around the centre point (0.5, 0.5) mirrors the image in
                // place for right-to-left layouts.
                nextImage.RenderTransformOrigin = new Point(0.5, 0.5);
                nextImage.RenderTransform = new ScaleTransform() { ScaleX = -1 };
            }
        }

        private void Page_Loaded(object sender, RoutedEventArgs e)
        {
            Application.Current.Properties["inSettings"] = true;

            iTabIndex = 0;
            bHasChanged = false;
            // Setting IsChecked in loadGeneralSettings raises control_Checked; the flag stops
            // those events from enabling btnNext.
            bIsLoading =true;
            loadGeneralSettings();
            bIsLoading = false;
        }

        private void tabSettings_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // The handler only acts on a real tab change outside loading, and it then clears the
            // pending-change flag.
            if (iTabIndex != tabSettings.SelectedIndex && !bIsLoading)
            {
                if (bHasChanged)
                {
                    bHasChanged = false;
                    bIsLoading = false;
                }
                iTabIndex = tabSettings.SelectedIndex;
            }
        }

        private void control_Checked(object sender, RoutedEventArgs e)
        {
            if (!bIsLoading)
            {
                btnNext.IsEnabled = true;
            }
        }

        private void hypCollected_Click(object sender, RoutedEventArgs e)
        {
            HPSAfcs.launchInformationCollected();
        }

        private void hypInfo_Click(object sender, RoutedEventArgs e)
        {
            HPSAfcs.launchMoreInfo();
        }

        private void hypPrivacy_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                System.Diagnostics.Process.Start("iexplore.exe", "http://vendor.example/country/us/en/wwprivacy.html");
            }
            catch
            {
            }
        }

        #region Load and Save
        private void loadGeneralSettings()
        {
            rbCEIYes.Content = HCSettings.getResourceTranslation("COMMON_Yes");
            rbCEINo.Content = HCSettings.getResourceTranslation("COMMON_No");
            // A value of 1 checks Yes and 2 checks No; any other value leaves both buttons
            // unchecked.
            rbCEIYes.IsChecked = hpsfReport.getCIP() == 1;
            rbCEINo.IsChecked = hpsfReport.getCIP() == 2;

            // "True" is used when the value is missing. A stored string that is neither True nor
            // False (in any case) makes Boolean.Parse throw.
            if (Boolean.Parse((string)System.Windows.Forms.Application.UserAppDataRegistry.GetValue("showWelcome", "True")))
            {
                rbWSQYes.IsChecked = true;
            }
            else
            {
                rbWSQNo.IsChecked = true;
            }
            rbWSQYes.Content = HCSettings.getResourceTranslation("COMMON_Yes");
            rbWSQNo.Content = HCSettings.getResourceTranslation("COMMON_No");
        }
        #endregion

        #region Button Handlers
        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            Application.Current.Properties["inSettings"] = false;
            NavigationService.GoBack();
        }

        private void btnSave_Click(object sender, RoutedEventArgs e)
        {
            saveSettings();
        }

        private void saveSettings()
        {
            // If neither button is checked, setCIP is not called and the stored value stays as it
            // was.
            if (rbCEIYes.IsChecked == true)
            {
                hpsfReport.setCIP(1);
            }
            if (rbCEINo.IsChecked == true)
            {
                hpsfReport.setCIP(2);
            }

            // The nullable bool becomes "True" or "False", which loadGeneralSettings parses back
            // on the next load.
            System.Windows.Forms.Application.UserAppDataRegistry.SetValue("showWelcome", rbWSQYes.IsChecked.ToString());
            
            btnNext.IsEnabled = false;//set it so the user can't click the save button repeatedly
        }

        private void btnOK_Click(object sender, RoutedEventArgs e)
        {
            // Saving runs before the flag is cleared and the page navigates back, so the values
            // are written while the page is still current.
            saveSettings();

            Application.Current.Properties["inSettings"] = false;
            NavigationService.GoBack();
        }

        #endregion
    }
}
