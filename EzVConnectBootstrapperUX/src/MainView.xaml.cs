/*
 * A window whose Window_MouseDown handler starts a drag on a left-button press, so the window can
 * be moved by its body.
 */
using System.Windows;
using System.Windows.Input;

namespace EzVConnectBootstrapperUX
{
    public partial class MainView : Window
    {
        public MainView()
        {
            InitializeComponent();
        }

        private void Window_MouseDown(object sender, MouseButtonEventArgs e)
        {
            if (e.ChangedButton == MouseButton.Left)
                this.DragMove();
        }
    }
}
