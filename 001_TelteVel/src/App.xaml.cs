using System;
using System.IO;
using System.Windows;
using HP.SupportFramework.HPSFCustomResource;

namespace TelteVel
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
        private csSettings HCSettings = new csSettings();

        /// <summary>
        /// Shares the check object and the test sound, loads the translations and shows the first
        /// page in the host window.
        /// </summary>
        private void Application_Startup(object sender, StartupEventArgs e)
        {
            Properties["AudioDiags"] = new csAudioCheck();
            Properties["AudioSource"] = Path.Combine(HCSettings.getAppPath(), "TelteVel_Test.wav");
            HCSettings.setTranslationFiles();

            HPSACustomWindow hpMain = new HPSACustomWindow();
            Properties["mainWindow"] = hpMain;
            hpMain.refreshButton.Click += refreshButton_Click;
            hpMain.settingsButton.Click += settingsButton_Click;

            // The welcome page saves showWelcome as the opposite of its "don't show again" box.
            if (Boolean.Parse(System.Windows.Forms.Application.UserAppDataRegistry.GetValue("showWelcome", "True").ToString()))
            {
                hpMain.contentFrame.Navigate(new welcome());
            }
            else
            {
                hpMain.contentFrame.Navigate(new TestRunning());
            }
            hpMain.Show();
        }

        private void refreshButton_Click(object sender, RoutedEventArgs e)
        {
            // Leaving the settings page this way must not keep it marked as open.
            Properties["inSettings"] = false;
            ((HPSACustomWindow)Properties["mainWindow"]).contentFrame.Navigate(new TestRunning());
        }

        private void settingsButton_Click(object sender, RoutedEventArgs e)
        {
            if (!true.Equals(Properties["inSettings"]))
            {
                ((HPSACustomWindow)Properties["mainWindow"]).contentFrame.Navigate(new Settings());
            }
        }

        private void Application_Exit(object sender, ExitEventArgs e)
        {
            csAudioCheck audioDiags = (csAudioCheck)Properties["AudioDiags"];
            string resultString = String.Format("{0:X}.{1:X}.{2:X}", audioDiags.ConfigCheckResult(), audioDiags.DeviceCheckResult(), audioDiags.VolumeCheckResult());
            HCSettings.sendReportData(typeof(App).Assembly.GetName().Name, resultString);
        }
    }
}
