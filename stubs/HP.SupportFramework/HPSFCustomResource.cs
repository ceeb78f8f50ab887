// Stand-in for the host framework's custom resources (HP.SupportFramework), which can't be had
// here: only what TelteVel calls. The host's own pages are not rebuilt; asking for one writes a line
// that names it.
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;

namespace HP.SupportFramework.HPSFCustomResource
{
    public class HPSACustomResourceFuncLib
    {
        public string getLanguage()
        {
            return CultureInfo.CurrentUICulture.TwoLetterISOLanguageName;
        }

        public bool is64BitMachine()
        {
            return Environment.Is64BitOperatingSystem;
        }

        public void launchInformationCollected()
        {
            Console.WriteLine("HP.SupportFramework stand-in: the host would show the information collected");
        }

        public void launchMoreInfo()
        {
            Console.WriteLine("HP.SupportFramework stand-in: the host would show more information");
        }
    }

    /// <summary>
    /// The host's window: a bar with the refresh and settings buttons above the frame in which
    /// the app shows its pages.
    /// </summary>
    public class HPSACustomWindow : Window
    {
        public Button refreshButton = new Button { Content = "Refresh", Margin = new Thickness(5) };
        public Button settingsButton = new Button { Content = "Settings", Margin = new Thickness(5) };
        public Frame contentFrame = new Frame { NavigationUIVisibility = System.Windows.Navigation.NavigationUIVisibility.Hidden };

        public HPSACustomWindow()
        {
            StackPanel bar = new StackPanel { Orientation = Orientation.Horizontal, HorizontalAlignment = HorizontalAlignment.Right };
            bar.Children.Add(refreshButton);
            bar.Children.Add(settingsButton);
            DockPanel.SetDock(bar, Dock.Top);
            DockPanel layout = new DockPanel();
            layout.Children.Add(bar);
            layout.Children.Add(contentFrame);
            Content = layout;
            Width = 640;
            Height = 480;
        }
    }
}
