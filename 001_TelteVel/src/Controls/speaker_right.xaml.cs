/*
 * Code-behind for a WPF user control; its constructor calls InitializeComponent to build the
 * elements declared in the control's XAML markup.
 */
using System.Windows;
using System.Windows.Controls;

namespace TelteVel.Controls
{
    /// <summary>
    /// Interaction logic for speaker right.xaml
    /// </summary>
    public partial class Speaker_Right : UserControl
    {
        public Speaker_Right()
        {
            InitializeComponent();
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
        }
    }
}
