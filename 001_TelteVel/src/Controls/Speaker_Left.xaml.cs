/*
 * Two user controls that each only build their XAML-defined content in the constructor; their
 * Loaded handlers have empty bodies.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interop;
using System.Windows.Media.Animation;
using System.Windows.Automation;
using System.Windows.Automation.Peers;

namespace TelteVel.Controls
{
    /// <summary>
    /// Interaction logic for Speaker Left.xaml
    /// </summary>
    public partial class Speaker_Left : UserControl
    {
        public Speaker_Left()
        {
            // InitializeComponent has to run first, because it creates the named elements that are
            // defined in the markup.
            InitializeComponent();


        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
        }
    }

    /// <summary>
    /// Interaction logic for Headphone.xaml
    /// </summary>
    public partial class Headphone_drawing : UserControl
    {
        public Headphone_drawing()
        {
            InitializeComponent();


        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
        }
    }

}
