/*
 * Drives the installer window from bootstrapper engine events and turns the button commands into
 * engine calls. Detection events count the vital packages that are present and decide whether
 * Install or Repair, Update or Uninstall is enabled. A user command records executionType, sets
 * isThinking and calls Plan. OnPlanComplete then calls Apply, and the cache and execute events
 * feed the progress and status properties the view binds to. The flags exitCommandReceived and
 * errorOccurred are shared: once set, the progress handlers answer Cancel and the completion text
 * reads Canceled. Shutdown here goes through BootstrapperDispatcher.InvokeShutdown, which ends the
 * message loop in EzvoteConnectBA.Run.
 */
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using System;
using System.Windows;
using System.ComponentModel;
using System.Linq;
using System.Windows.Input;
using System.Threading.Tasks;

namespace EzVConnectBootstrapperUX
{
    public class MainViewModel : INotifyPropertyChanged
    {
        int ezvoteAddinCount = 0;

        #region Private Members

        /// <summary>
        /// Holds the last overall execute percentage stored. IsProgressDecreasing compares each new
        /// report against it.
        /// </summary>
        private long overallAllProgress;
        private long executeProgress;
        /// <summary>
        /// Set by any engine error or by a drop in progress. It makes the completion text say
        /// Canceled and stops OnApplyComplete from enabling Run.
        /// </summary>
        private bool errorOccurred;
        /// <summary>
        /// Set by ExitExecute. From then on, the cache and execute progress handlers reply Cancel
        /// to the engine.
        /// </summary>
        private bool exitCommandReceived;
        private string currentPackageExecuting;
        /// <summary>
        /// isAcquiring and isExecuting are true between their begin and complete events.
        /// WaitForRollback polls both before shutting down.
        /// </summary>
        private bool isAcquiring;
        private bool isExecuting;
        private long downloadProgress;
        private string currentPackageAcquiring = string.Empty;
        private string installStatusTitle = string.Empty;
        private string installStatusSubTitle = string.Empty;
        private bool isCommandExecuting = false;
        /// <summary>
        /// The verb used to build status text. "Install" gives "Installing ..." and "Installation
        /// Completed"; "Uninstall" gives "Uninstalling ..." and "Uninstall Completed".
        /// </summary>
        private string executionType = "Uninstall";
        private bool installEZVote = true;
        private bool isInstallerForEvlavio = false;
        private string installButtonText = "Install";
        private bool installEnabled;
        private bool updateEnabled;
        private bool showProgressBar;
        private bool showProgressBars = true;
        private bool runEnabled;
        private bool showDownloadProgressBar;
        private bool isEZVoteInstalled;
        private bool isEZVoteConnectInstalled;
        private bool uninstallEnabled;
        /// <summary>
        /// Set when any related bundle is detected. After a successful uninstall planned in
        /// DetectComplete, it makes OnApplyComplete shut the UI down.
        /// </summary>
        private bool relatedBundleDetected = false;
        /// <summary>
        /// Only assigned when DetectComplete starts an embedded uninstall by itself, so
        /// user-started commands leave it at its default.
        /// </summary>
        private LaunchAction plannedAction;

        /// <summary>
        /// The number DetectComplete compares against. With 1 of 2 vital packages present it offers
        /// Repair; with 2 present it offers Uninstall.
        /// </summary>
        private int vitalComponentsCount = 2;
        /// <summary>
        /// Incremented once for each vital package that OnDetectPackageComplete reports as Present.
        /// </summary>
        private int vitalComponentAlreadyPresent = 0;
        /// <summary>
        /// True from a user command until OnApplyComplete. While it is true, ExitExecute asks for
        /// confirmation before closing.
        /// </summary>
        private bool isThinking;
        private Task exitAppTask;

        #endregion

        #region Public Members

        public event PropertyChangedEventHandler PropertyChanged;

        # region Bindable Properties

        public long OverallAllProgress
        {
            get { return this.overallAllProgress; }
            set { this.overallAllProgress = value; RaisePropertyChanged("OverallAllProgress"); }
        }

        public long ExecuteProgress
        {
            get { return this.executeProgress; }
            set { this.executeProgress = value; RaisePropertyChanged("ExecuteProgress"); }
        }

        public string CurrentPackageExecuting
        {
            get { return this.currentPackageExecuting; }
            set { this.currentPackageExecuting = value; RaisePropertyChanged("CurrentPackageExecuting"); }
        }

        public string CurrentPackageAcquiring
        {
            get { return this.currentPackageAcquiring; }
            set { this.currentPackageAcquiring = value; RaisePropertyChanged("CurrentPackageAcquiring"); }
        }
        public long DownloadProgress
        {
            get { return this.downloadProgress; }
            set { this.downloadProgress = value; RaisePropertyChanged("DownloadProgress"); }
        }

        public string InstallStatusTitle
        {
            get { return installStatusTitle; }
            set { installStatusTitle = value; RaisePropertyChanged("InstallStatusTitle"); }
        }

        public string InstallStatusSubTitle
        {
            get { return installStatusSubTitle; }
            set { installStatusSubTitle = value; RaisePropertyChanged("InstallStatusSubTitle"); }
        }

        /// <summary>
        /// When false in the IsInstallerForEvlavio variant, planning requests EZVOTE.msi as Absent
        /// during install or update.
        /// </summary>
        public bool InstallEZVote
        {
            get { return installEZVote; }
            set { installEZVote = value; RaisePropertyChanged("InstallEZVote"); }
        }
        public bool IsCommandExecuting
        {
            get { return isCommandExecuting; }
            set { isCommandExecuting = value; RaisePropertyChanged("IsCommandExecuting"); }
        }

        public bool IsInstallerForEvlavio
        {
            get { return isInstallerForEvlavio; }
            set { isInstallerForEvlavio = value; RaisePropertyChanged("IsInstallerForEvlavio"); }
        }

        public string InstallButtonText
        {
            get { return installButtonText; }
            set { installButtonText = value; RaisePropertyChanged("InstallButtonText"); }
        }

        /// <summary>
        /// Also serves as the CanExecute of InstallCommand, so the bound button follows this flag
        /// whenever WPF requeries commands.
        /// </summary>
        public bool InstallEnabled
        {
            get { return installEnabled; }
            set { installEnabled = value; RaisePropertyChanged("InstallEnabled"); }
        }

        public bool UpdateEnabled
        {
            get { return updateEnabled; }
            set { updateEnabled = value; RaisePropertyChanged("UpdateEnabled"); }
        }

        public bool ShowProgressBar
        {
            get { return showProgressBar; }
            set { showProgressBar = value; RaisePropertyChanged("ShowProgressBar"); }
        }

        public bool ShowProgressBars
        {
            get { return showProgressBars; }
            set { showProgressBars = value; RaisePropertyChanged("ShowProgressBars"); }
        }

        public bool RunEnabled
        {
            get { return runEnabled; }
            set { runEnabled = value; RaisePropertyChanged("RunEnabled"); }
        }

        public bool ShowDownloadProgressBar
        {
            get { return showDownloadProgressBar; }
            set { showDownloadProgressBar = value; RaisePropertyChanged("ShowDownloadProgressBar"); }
        }

        public bool IsEZVoteInstalled
        {
            get { return isEZVoteInstalled; }
            set { isEZVoteInstalled = value; RaisePropertyChanged("IsEZVoteInstalled"); }
        }

        public bool IsEZVoteConnectInstalled
        {
            get { return isEZVoteConnectInstalled; }
            set { isEZVoteConnectInstalled = value; RaisePropertyChanged("IsEZVoteConnectInstalled"); }
        }

        public bool UninstallEnabled
        {
            get { return uninstallEnabled; }
            set { uninstallEnabled = value; RaisePropertyChanged("UninstallEnabled"); }
        }

        #endregion


        #region EZB specific
        /// <summary>
        /// The engine host whose events the constructor subscribes to and whose Engine receives the
        /// Plan and Apply calls.
        /// </summary>
        public BootstrapperApplication Bootstrapper { get; private set; }

        #endregion
        #endregion

        #region Constructor

        /// <summary>
        /// Subscribes the handlers before EzvoteConnectBA.Run calls Detect, so detection events
        /// reach this model. Both progress bars start hidden.
        /// </summary>
        public MainViewModel(BootstrapperApplication bootstrapper)
        {
            try
            {
                this.Bootstrapper = bootstrapper;
                this.Bootstrapper.Error += new EventHandler<ErrorEventArgs>(Bootstrapper_Error);
                this.Bootstrapper.RestartRequired += new EventHandler<RestartRequiredEventArgs>(Bootstrapper_RestartRequired);
                this.Bootstrapper.DetectComplete += new EventHandler<DetectCompleteEventArgs>(Bootstrapper_DetectComplete);
                this.Bootstrapper.ApplyComplete += new EventHandler<ApplyCompleteEventArgs>(OnApplyComplete);
                this.Bootstrapper.DetectPackageComplete += OnDetectPackageComplete;
                this.Bootstrapper.PlanComplete += OnPlanComplete;
                this.Bootstrapper.ResolveSource += OnResolveSource;
                this.Bootstrapper.CacheAcquireBegin += Bootstrapper_CacheAcquireBegin;
                this.Bootstrapper.CacheAcquireProgress += OnCacheAcquireProgress;
                this.Bootstrapper.CacheAcquireComplete += OnCacheAcquireCompleted;
                this.Bootstrapper.PlanPackageBegin += SetPackagePlannedState;
                this.Bootstrapper.PlanPackageComplete += VerifyPackagePlannedState;
                this.Bootstrapper.ApplyBegin += Bootstrapper_ApplyBegin;
                this.Bootstrapper.ExecuteBegin += OnExecuteBegin;
                this.Bootstrapper.ExecutePackageBegin += OnExecutePackageBegin;
                this.Bootstrapper.ExecuteProgress += OnExecuteProgress;
                this.Bootstrapper.ExecutePackageComplete += OnExecutePackageComplete;
                this.Bootstrapper.ExecuteComplete += OnExecuteCompleted;
                this.Bootstrapper.DetectRelatedBundle += Bootstrapper_DetectRelatedBundle;
                this.ShowProgressBar = false;
                this.ShowDownloadProgressBar = false;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        private void VerifyPackagePlannedState(object sender, PlanPackageCompleteEventArgs e)
        {
        }

        /// <summary>
        /// Runs for each package during planning. EZVOTE.msi is forced Absent only when three
        /// things hold: this is the IsInstallerForEvlavio variant, the add-in is unchecked, and
        /// install or update is still enabled. Absent removes the package if it is present. Every
        /// other package keeps the engine's default request.
        /// </summary>
        private void SetPackagePlannedState(object sender, PlanPackageBeginEventArgs e)
        {
            try
            {
                var PackageId = e.PackageId;
                if (IsInstallerForEvlavio && PackageId == "EZVOTE.msi" && !InstallEZVote)
                {
                    if (InstallEnabled || UpdateEnabled)
                    {
                        e.State = RequestState.Absent;
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("exception " + ex.Message);
            }
        }

        /// <summary>
        /// Disables all three action buttons, which also makes their commands' CanExecute false for
        /// the rest of the run. The title lowercases executionType, giving for example "Preparing
        /// to install...".
        /// </summary>
        private void Bootstrapper_ApplyBegin(object sender, ApplyBeginEventArgs e)
        {
            try
            {
                this.InstallEnabled = false;
                UninstallEnabled = false;
                UpdateEnabled = false;
                this.InstallStatusTitle = "Preparing to " + executionType.ToLower() + "... This might take a while.";
            }
            catch (Exception ex)
            {
                MessageBox.Show("exception " + ex.Message);
            }
        }

        /// <summary>
        /// Returns true when the new overall percentage is below the stored one, for example 40
        /// after 55. OnExecuteProgress treats that as a rollback.
        /// </summary>
        private bool IsProgressDecreasing( int newProgress )
        {
            return this.OverallAllProgress > newProgress;
        }

        #endregion

        /// <summary>
        /// Any related bundle switches the UI into update mode. UpdateEnabled then keeps
        /// OnDetectPackageComplete and DetectComplete from enabling Install or Uninstall.
        /// </summary>
        void Bootstrapper_DetectRelatedBundle(object sender, DetectRelatedBundleEventArgs e)
        {
            this.UpdateEnabled = true;
            this.InstallEnabled = false;
            this.UninstallEnabled = false;
            relatedBundleDetected = true;
        }

        /// <summary>
        /// Runs after all packages have reported. Outside update mode, it picks the action from the
        /// count of present vital packages. With none present it keeps the Install state that
        /// OnDetectPackageComplete set. With some but not all present it offers Repair, and with
        /// all present it offers Uninstall.
        /// </summary>
        void Bootstrapper_DetectComplete(object sender, DetectCompleteEventArgs e)
        {
            if (!this.UpdateEnabled)
            {
                if (vitalComponentAlreadyPresent > 0 && vitalComponentAlreadyPresent < vitalComponentsCount)
                {
                    this.InstallButtonText = "Repair";
                    this.InstallEnabled = true;
                    this.UninstallEnabled = false;
                }
                else if (vitalComponentAlreadyPresent > 0)
                {
                    this.InstallEnabled = false;
                    this.UninstallEnabled = true;
                    this.IsCommandExecuting = true;
                    // Copies the detected add-in state into the checkbox again now that every
                    // package has been seen.
                    this.InstallEZVote = this.IsEZVoteInstalled;
                }
            }
            // When the launch command is an uninstall with embedded display, planning starts at
            // once without user input. plannedAction records this for OnApplyComplete.
            if (Bootstrapper.Command.Action == LaunchAction.Uninstall)
            {
                if (Bootstrapper.Command.Display == Display.Embedded)
                {
                    this.plannedAction = LaunchAction.Uninstall;
                    this.Bootstrapper.Engine.Plan(LaunchAction.Uninstall);
                }
            }
        }

        /// <summary>
        /// isAcquiring keeps WaitForRollback waiting until OnCacheAcquireCompleted clears it. All
        /// buttons go disabled while the download runs.
        /// </summary>
        void Bootstrapper_CacheAcquireBegin(object sender, CacheAcquireBeginEventArgs e)
        {
            this.isAcquiring = true;
            this.ShowProgressBar = true;
            this.ShowDownloadProgressBar = true;
            this.InstallEnabled = false;
            this.UninstallEnabled = false;
            this.UpdateEnabled = false;
            this.InstallStatusTitle = "Downloading... This might take some time.";
        }

        /// <summary>
        /// Answers every engine error with Cancel. It records the error so the completion text and
        /// OnApplyComplete treat the run as canceled.
        /// </summary>
        void Bootstrapper_Error(object sender, ErrorEventArgs e)
        {
            e.Result = Result.Cancel;
            this.InstallStatusTitle = "An error occurred while preparing the installation.";
            this.errorOccurred = true;
        }

        void Bootstrapper_RestartRequired(object sender, RestartRequiredEventArgs e)
        {
            // Only a Yes answer sets Restart on the event arguments.
            if (MessageBox.Show("System restart is required. Do you want to do it now?", "EZ-VOTE Connect", MessageBoxButton.YesNo) == MessageBoxResult.Yes)
            {
                e.Restart = true;
            }
        }

        void OnExecuteBegin(object sender, ExecuteBeginEventArgs e)
        {
            try
            {
                this.isExecuting = true;
            }
            catch (Exception ex)
            {
                MessageBox.Show("exception " + ex.Message);
            }
        }

        void OnExecutePackageBegin(object sender, ExecutePackageBeginEventArgs e)
        {
            try
            {
                this.ShowProgressBar = true;
                this.InstallEnabled = false;
                this.UninstallEnabled = false;
                this.UpdateEnabled = false;
                InstallStatusTitle = "We will be done in a moment.";
                // Builds text such as "Installing" plus the display name, from executionType
                // "Install" followed by "ing".
                CurrentPackageExecuting = executionType + "ing " + GenericMembers.GetPackageDisplayName(e.PackageId);
            }
            catch (Exception ex)
            {
                MessageBox.Show("exception OnExecutePackageBegin: " + ex.Message);
            }
        }

        /// <summary>
        /// Matches on the display name from GenericMembers rather than the package id. Any
        /// exception from the lookup counts as no match.
        /// </summary>
        bool IsEZVoteConnect(string packageName)
        {
            try
            {
                return GenericMembers.GetPackageDisplayName(packageName).Equals("EZ-VOTE Connect", StringComparison.OrdinalIgnoreCase);
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Uses the same display-name matching as IsEZVoteConnect, and any exception from the
        /// lookup again counts as false.
        /// </summary>
        bool IsEZVoteAddin(string packageName)
        {   
            try
            {
                return GenericMembers.GetPackageDisplayName(packageName).Equals("EZ-VOTE", StringComparison.OrdinalIgnoreCase);
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Flips the installed flag of the add-in or the Connect package after that package
        /// executes. An install turns a detected false into true, and an uninstall turns true into
        /// false.
        /// </summary>
        void OnExecutePackageComplete(object sender, ExecutePackageCompleteEventArgs e)
        {
            try
            {
                if (IsEZVoteAddin(e.PackageId))
                {
                    this.IsEZVoteInstalled = !this.IsEZVoteInstalled;
                }
                else if (IsEZVoteConnect(e.PackageId))
                {
                    this.IsEZVoteConnectInstalled = !this.IsEZVoteConnectInstalled;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("exception OnExecutePackageComplete: " + ex.Message);
            }
        }

        void OnExecuteCompleted(object sender, ExecuteCompleteEventArgs e)
        {
            try
            {
                this.isExecuting = false;
                // A user exit and an engine error both give the Canceled text, "Uninstall
                // Canceled" or "Installation Canceled". Otherwise the text ends in "Completed".
                if (exitCommandReceived || errorOccurred)
                {
                    if (executionType.Equals("Uninstall", StringComparison.OrdinalIgnoreCase))
                        CurrentPackageExecuting = executionType + " Canceled";
                    else
                        CurrentPackageExecuting = executionType + "ation Canceled";
                }
                else
                {
                    if (executionType.Equals("Uninstall", StringComparison.OrdinalIgnoreCase))
                        CurrentPackageExecuting = executionType + " Completed";
                    else
                        CurrentPackageExecuting = executionType + "ation Completed";
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("exception OnExecuteCompleted: " + ex.Message);
            }
        }


        void OnExecuteProgress(object sender, ExecuteProgressEventArgs e)
        {
            try
            {
                // A pending exit or a drop in the overall percentage marks the run as failed and
                // answers Cancel. The new values are still stored. For example, 55 then 40 cancels
                // and stores 40, so a following 35 compares against 40.
                if (this.exitCommandReceived || this.IsProgressDecreasing(e.OverallPercentage))
                {
                    this.errorOccurred = true;
                    this.CurrentPackageExecuting = "Rollback " + GenericMembers.GetPackageDisplayName(e.PackageId);
                    e.Result = Result.Cancel;
                }
                this.OverallAllProgress = e.OverallPercentage;
                this.ExecuteProgress = e.ProgressPercentage;
            }
            catch (Exception ex)
            {
                MessageBox.Show("exception OnExecuteProgress" + ex.Message);
            }
        }

        void OnCacheAcquireCompleted(object sender, CacheAcquireCompleteEventArgs e)
        {
            try
            {
                this.isAcquiring = false;
                this.InstallEnabled = false;
                UninstallEnabled = false;
                UpdateEnabled = false;
                // The status reads canceled only if the user asked to exit while the download was
                // running.
                if (this.exitCommandReceived)
                {
                    this.CurrentPackageAcquiring = "Download Canceled";
                    InstallStatusTitle = "Installation Canceled";
                }
                else
                {
                    this.CurrentPackageAcquiring = "Download Completed";
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("exception " + ex.Message);
            }
        }

        void OnCacheAcquireProgress(object sender, CacheAcquireProgressEventArgs e)
        {
            try
            {
                // Once exit is requested, every progress callback answers Cancel. The bar still
                // moves to the reported percentage.
                if (this.exitCommandReceived)
                {
                    CurrentPackageAcquiring = "Download Canceled";
                    e.Result = Result.Cancel;
                }
                this.DownloadProgress = e.OverallPercentage;
            }
            catch (Exception ex)
            {
                MessageBox.Show("exception " + ex.Message);
            }
        }

        void OnResolveSource(object sender, ResolveSourceEventArgs e)
        {
            try
            {
                // Switches to the download URL only when the local payload file is missing and a
                // URL is defined. Otherwise the engine's default result stands.
                if (!System.IO.File.Exists(e.LocalSource))
                {
                    if (!string.IsNullOrEmpty(e.DownloadSource))
                    {
                        this.CurrentPackageAcquiring = "Downloading " + GenericMembers.GetPackageDisplayName(e.PackageOrContainerId);
                        e.Result = Result.Download;
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("exception " + ex.Message);
            }
        }

        #region Private Methods

        /// <summary>
        /// Every property setter calls this after assigning, even when the value did not change.
        /// </summary>
        private void RaisePropertyChanged(string propName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propName));
            }
        }

        #endregion

        #region Command binding

        private RelayCommand installCommand;
        /// <summary>
        /// Created on first access. Its CanExecute reads InstallEnabled at the moment WPF asks.
        /// </summary>
        public RelayCommand InstallCommand
        {
            get
            {
                if (installCommand == null)
                {
                    installCommand = new RelayCommand(p => InstallExecute(), p => { return this.InstallEnabled; });
                }
                return installCommand;
            }
        }

        private RelayCommand updateCommand;
        public RelayCommand UpdateCommand
        {
            get
            {
                if (updateCommand == null)
                {
                    // Its CanExecute follows UpdateEnabled, which Bootstrapper_DetectRelatedBundle
                    // sets.
                    updateCommand = new RelayCommand(p => UpdateExecute(), p => { return this.UpdateEnabled; });
                }
                return updateCommand;
            }
        }


        private RelayCommand runCommand;
        public RelayCommand RunCommand
        {
            get
            {
                if (runCommand == null)
                {
                    // Has no CanExecute predicate, so RelayCommand reports it as always
                    // executable.
                    runCommand = new RelayCommand(p => RunExecute());
                }
                return runCommand;
            }
        }

        private RelayCommand uninstallcommand;
        public RelayCommand UninstallCommand
        {
            get
            {
                if (uninstallcommand == null)
                {
                    // Its CanExecute follows UninstallEnabled, which detection sets and the apply
                    // and cache handlers clear.
                    uninstallcommand = new RelayCommand(p => UninstallExecute(), p => { return this.UninstallEnabled; });
                }
                return uninstallcommand;
            }
        }

        private RelayCommand exitcommand;
        public RelayCommand ExitCommand
        {
            get
            {
                if (exitcommand == null)
                {
                    // Also always executable, so the user can exit during any stage.
                    exitcommand = new RelayCommand(param => ExitExecute());
                }
                return exitcommand;
            }
        }

        /// <summary>
        /// Starts the chain that continues in OnPlanComplete, which calls Apply. It then runs
        /// through the cache and execute handlers and ends in OnApplyComplete.
        /// </summary>
        private void InstallExecute()
        {
            this.IsCommandExecuting = true;
            ezvoteAddinCount = 0;
            executionType = "Install";
            isThinking = true;
            this.Bootstrapper.Engine.Plan(LaunchAction.Install);
        }

        /// <summary>
        /// Matches InstallExecute: an update is planned as an Install of this bundle, and the
        /// status text uses the Install wording.
        /// </summary>
        private void UpdateExecute()
        {
            this.IsCommandExecuting = true;
            ezvoteAddinCount = 0;
            executionType = "Install";
            isThinking = true;
            this.Bootstrapper.Engine.Plan(LaunchAction.Install);
        }

        /// <summary>
        /// Launches the executable at the path from GenericMembers, then exits through ExitExecute.
        /// After an apply has completed, isThinking is false, so no confirmation appears.
        /// </summary>
        private void RunExecute()
        {
            System.Diagnostics.ProcessStartInfo mAELauncherInfo = new System.Diagnostics.ProcessStartInfo();
            mAELauncherInfo.FileName = GenericMembers.GetCloudeVoteExePath(); 
            System.Diagnostics.Process.Start(mAELauncherInfo);
            ExitExecute();
        }

        /// <summary>
        /// Sets executionType to "Uninstall" so that progress and completion text use the uninstall
        /// wording.
        /// </summary>
        private void UninstallExecute()
        {
            this.IsCommandExecuting = true;
            ezvoteAddinCount = 0;
            this.executionType = "Uninstall";
            isThinking = true;
            this.Bootstrapper.Engine.Plan(LaunchAction.Uninstall);
        }

        /// <summary>
        /// Closes unless the user declines the confirmation shown while an operation is pending. It
        /// sets exitCommandReceived so running handlers answer Cancel, waits on a pool thread for
        /// isExecuting and isAcquiring to clear, then shuts down the dispatcher.
        /// </summary>
        private void ExitExecute()
        {
            bool cancelClose = false;
            if (isThinking)
            {
                if (MessageBox.Show("Are you sure you want to close?", "EZ-VOTE Connect", MessageBoxButton.YesNo) == MessageBoxResult.No)
                {
                    cancelClose = true;
                }
            }
            if (!cancelClose)
            {
                this.exitCommandReceived = true;
                this.exitAppTask = Task.Run(() => WaitForRollback());
                // The continuation runs once WaitForRollback's task completes, whether or not it
                // faulted.
                this.exitAppTask.ContinueWith( p => { return ExitExecuteTask(); } );
            }
        }

        /// <summary>
        /// Polls once a second and returns at once when nothing is acquiring or executing.
        /// </summary>
        async Task WaitForRollback()
        {
            while (isExecuting || isAcquiring)
            {
                await Task.Delay(1000);
                this.Bootstrapper.Engine.Log(LogLevel.Verbose, "a");
            }
        }

        /// <summary>
        /// InvokeShutdown ends Dispatcher.Run in EzvoteConnectBA.Run, which then calls Engine.Quit.
        /// </summary>
        async Task ExitExecuteTask()
        {
            EzvoteConnectBA.BootstrapperDispatcher.InvokeShutdown();
        }
        #endregion


        /// <summary>
        /// Clears isThinking so a later exit no longer asks. On success, an install enables Run and
        /// hides the progress bars. An automatic uninstall with a related bundle shuts the UI down.
        /// All action buttons end disabled whatever the outcome.
        /// </summary>
        private void OnApplyComplete(object sender, ApplyCompleteEventArgs e)
        {
            isThinking = false;
            if (!this.errorOccurred && !this.exitCommandReceived)
            {
                if (plannedAction == LaunchAction.Uninstall)
                {
                    if (relatedBundleDetected)
                    {
                        EzvoteConnectBA.BootstrapperDispatcher.InvokeShutdown();
                    }
                }

                if (executionType.Equals("Install", StringComparison.OrdinalIgnoreCase))
                {
                    this.RunEnabled = true;
                    this.ShowProgressBars = false;
                    this.InstallStatusTitle = "You can also run EZ-VOTE Connect from your desktop.";
                }
            }
            this.InstallStatusTitle = "We're done. Feel free to close this window.";
            this.InstallEnabled = false;
            UninstallEnabled = false;
            UpdateEnabled = false;
        }

        /// <summary>
        /// Counts only packages that GenericMembers reports as vital. Absent ones enable Install
        /// outside update mode and clear their flag. Present ones raise the count, enable Uninstall
        /// outside update mode, hide the download bar and set their flag.
        /// </summary>
        private void OnDetectPackageComplete(object sender, DetectPackageCompleteEventArgs e)
        {
            if (GenericMembers.IsVitalPackage(e.PackageId))
            {
                if (e.State == PackageState.Absent)
                {
                    if (!this.UpdateEnabled)
                    {
                        this.InstallEnabled = true;
                    }
                    if (IsEZVoteAddin(e.PackageId))
                    {
                        this.IsEZVoteInstalled = false;
                    }
                    else if (IsEZVoteConnect(e.PackageId))
                    {
                        this.IsEZVoteConnectInstalled = false;
                    }
                }
                else if (e.State == PackageState.Present)
                {
                    vitalComponentAlreadyPresent++;
                    if (!this.UpdateEnabled)
                    {
                        this.UninstallEnabled = true;
                        this.IsCommandExecuting = true;
                        // Copies the add-in flag as it stands before this package's own flag is
                        // set below. DetectComplete copies it again after all packages have
                        // reported.
                        this.InstallEZVote = this.IsEZVoteInstalled;
                    }
                    this.ShowDownloadProgressBar = false;
                    if (IsEZVoteAddin(e.PackageId))
                    {
                        this.IsEZVoteInstalled = true;
                    }
                    else if (IsEZVoteConnect(e.PackageId))
                    {
                        this.IsEZVoteConnectInstalled = true;
                    }
                }
            }
        }

        private void OnPlanComplete(object sender, PlanCompleteEventArgs e)
        {
            // A non-negative HRESULT status means planning succeeded. Apply then runs with no
            // parent window handle, and a failed plan calls nothing further.
            if (e.Status >= 0)
            {
                this.Bootstrapper.Engine.Apply(IntPtr.Zero);
            }
        }

    }
    /// <summary>
    /// Wraps delegates as an ICommand for WPF bindings. CanExecuteChanged forwards to
    /// CommandManager.RequerySuggested, so WPF re-evaluates CanExecute on its own requery triggers
    /// and the view model never raises the event itself.
    /// </summary>
    public class RelayCommand : ICommand
    {
        #region Fields

        readonly Action<object> _execute;
        readonly Predicate<object> _canExecute;

        #endregion // Fields

        #region Constructors

        public RelayCommand(Action<object> execute)
            : this(execute, null)
        { 
        }

        /// <summary>
        /// execute is required and a null throws. A null canExecute makes CanExecute always return
        /// true.
        /// </summary>
        public RelayCommand(Action<object> execute, Predicate<object> canExecute)
        {
            if (execute == null)
                throw new ArgumentNullException("execute");

            _execute = execute;
            _canExecute = canExecute;
        }
        #endregion // Constructors

        #region ICommand Members

        public bool CanExecute(object parameter)
        {
            return _canExecute == null ? true : _canExecute(parameter);
        }

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public void Execute(object parameter)
        {
            _execute(parameter);
        }

        #endregion // ICommand Members
    }
}
