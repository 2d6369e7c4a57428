/*
 * Runs the installer's WPF interface on the thread that calls Run. That thread's dispatcher is
 * stored for shutting down later. Run then builds the view model, starts detection and shows the
 * window. It pumps messages until the dispatcher is shut down, and then ends the engine with exit
 * code 0.
 */
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System;
using System.Windows;
using System.Windows.Threading;

namespace EzVConnectBootstrapperUX
{
    public class EzvoteConnectBA : BootstrapperApplication
    {

        public static Dispatcher BootstrapperDispatcher { get; private set; }

        protected override void Run()
        {
            try
            {
                EzvoteConnectBA.BootstrapperDispatcher = Dispatcher.CurrentDispatcher;
                MainViewModel mainViewModel = new MainViewModel(this);
                mainViewModel.Bootstrapper.Engine.Detect();
                var view = new MainView() { DataContext = mainViewModel };
                view.Closed += (sender, e) => EzvoteConnectBA.BootstrapperDispatcher.InvokeShutdown();
                view.Show();
                // This blocks until InvokeShutdown is called. That happens when the window closes,
                // or on the view model's exit or apply-complete paths.
                Dispatcher.Run();
                this.Engine.Quit(0);
            }
            catch (Exception ex)
            {
                this.Engine.Log(LogLevel.Verbose, "exception: " + ex.StackTrace);
                throw;
            }
        }
    }
}
