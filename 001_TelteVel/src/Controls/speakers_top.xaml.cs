/*
 * Code-behind for a WPF user control whose constructor calls InitializeComponent to create the
 * elements its XAML markup declares.
 */
using System.Windows;
using System.Windows.Controls;

namespace TelteVel.Controls
{
    /// <summary>
    /// Interaction logic for speakers_top.xaml
    /// </summary>
    public partial class speakers_top : UserControl
    {
        public speakers_top()
        {
            InitializeComponent();
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
        }
    }
}
