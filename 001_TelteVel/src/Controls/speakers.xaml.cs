/*
 * Code-behind for a WPF user control whose constructor calls InitializeComponent to build the
 * elements declared in its XAML markup.
 */
using System.Windows;
using System.Windows.Controls;

namespace TelteVel.Controls
{
    /// <summary>
    /// Interaction logic for speakers.xaml
    /// </summary>
    public partial class speakers : UserControl
    {
        public speakers()
        {
            InitializeComponent();
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
        }
    }
}
