/*
 * Runs the bootstrapper UI outside the Burn engine so that tests can drive it. BurnFolder copies
 * the UI and its dependencies into a new temp folder, writes the bundle data file, and creates an
 * AppDomain rooted there. Through a proxy, it then has BurnHost start the UI with the chosen
 * launch action and display. Tests call that proxy to replay engine callbacks (detect, plan
 * complete, error, apply complete) and to press the view model's buttons, and they read the
 * outcome back as strings and flags. Inside the domain, RecordingEngine takes the engine's place
 * and logs the engine methods the UI calls.
 */
using System;
using System.Collections.Generic;
using System.IO;
using EzVConnectBootstrapperUX;
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;

namespace Installer.CsTests
{
    /// <summary>
    /// Lays out a temp folder as the Burn engine lays out its UI folder (the UI assembly,
    /// BootstrapperCore, BootstrapperCore.config, BootstrapperApplicationData.xml) and loads the UI
    /// there in its own AppDomain, as the engine's managed host does.
    /// </summary>
    public sealed class BurnFolder : IDisposable
    {
        /// <summary>
        /// BurnFolder writes this to BootstrapperApplicationData.xml in the folder. Its package ids
        /// are the ids the tests report through BurnHost.Detect.
        /// </summary>
        private const string BundleData =
            "<BootstrapperApplicationData xmlns='http://schemas.microsoft.com/wix/2010/BootstrapperApplicationData'>" +
            "<WixPackageProperties Package='NetFx48Web' DisplayName='Microsoft .NET Framework 4.8' Vital='yes' />" +
            "<WixPackageProperties Package='EZVOTE.msi' DisplayName='EZ-VOTE' Vital='yes' />" +
            "<WixPackageProperties Package='EZVOTEConnect.msi' DisplayName='EZ-VOTE Connect' Vital='yes' />" +
            "</BootstrapperApplicationData>";

        /// <summary>
        /// A new GUID for each instance gives each test its own folder, so repeated tests don't
        /// share files, and Dispose can delete the whole tree.
        /// </summary>
        private readonly string folder = Path.Combine(Path.GetTempPath(), "burn-" + Guid.NewGuid().ToString("N"));
        private readonly AppDomain domain;
        public BurnHost Host { get; }

        public BurnFolder(LaunchAction action = LaunchAction.Install, Display display = Display.Full)
        {
            Directory.CreateDirectory(folder);
            // The test runner may shadow-copy assemblies, so the files are taken from the output folder.
            var output = AppDomain.CurrentDomain.BaseDirectory;
            // Installer.CsTests.dll is copied as well, because the new domain must load BurnHost
            // and RecordingEngine from its own ApplicationBase. File.Copy throws if any of these
            // files is missing from the output folder.
            foreach (var file in new[] { "EzVConnectBootstrapperUX.dll", "BootstrapperCore.dll", "BootstrapperCore.config", "Installer.CsTests.dll" })
                File.Copy(Path.Combine(output, file), Path.Combine(folder, file));
            File.WriteAllText(Path.Combine(folder, "BootstrapperApplicationData.xml"), BundleData);
            // ConfigurationFile makes the domain read BootstrapperCore.config as its application
            // config. The folder path also serves as the domain's friendly name.
            domain = AppDomain.CreateDomain(folder, null, new AppDomainSetup
            {
                ApplicationBase = folder,
                ConfigurationFile = Path.Combine(folder, "BootstrapperCore.config"),
            });
            // BurnHost derives from MarshalByRefObject, so Host is a proxy and every later call
            // crosses into the new domain. Arguments and results must therefore cross too, which
            // enums, strings, bools and Result do.
            Host = (BurnHost)domain.CreateInstanceAndUnwrap(typeof(BurnHost).Assembly.FullName, typeof(BurnHost).FullName);
            // Start runs only after the files and the domain exist, so the UI is created against
            // the folder's copies.
            Host.Start(action, display);
        }

        public void Dispose()
        {
            // The domain is unloaded before the folder is deleted. Deleting the copied assemblies
            // while that domain still has them loaded could fail.
            AppDomain.Unload(domain);
            Directory.Delete(folder, true);
        }
    }

    /// <summary>
    /// Inside the UI's AppDomain: creates the UI through BootstrapperApplicationFactory with a
    /// recording engine, builds the view model as EzvoteConnectBA.Run does (MainView itself is WPF
    /// and is not shown), then calls the UI back through IBootstrapperApplication like the engine.
    /// </summary>
    public class BurnHost : MarshalByRefObject
    {
        /// <summary>
        /// Start sets all three fields, and every other member dereferences them, so Start must run
        /// before anything else.
        /// </summary>
        private RecordingEngine engine;
        private IBootstrapperApplication ba;
        private MainViewModel viewModel;

        public void Start(LaunchAction action, Display display)
        {
            // Command is boxed so that FieldInfo.SetValue writes its private fields into this one
            // box. Setting the fields on an unboxed struct would change only a temporary copy.
            object command = new Command();
            typeof(Command).GetField("action", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).SetValue(command, action);
            typeof(Command).GetField("display", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).SetValue(command, display);
            // The filled-in value is unboxed so it can be passed by ref to Create.
            var unboxed = (Command)command;
            engine = new RecordingEngine();
            // The factory finds the UI through this domain's config, so BurnFolder's file and
            // config setup must come before this call. The recording engine is passed in place of
            // the real engine.
            ba = new BootstrapperApplicationFactory().Create(engine, ref unboxed);
            // Builds the view model on the created UI without creating any window.
            viewModel = new MainViewModel((BootstrapperApplication)ba);
        }

        /// <summary>
        /// packageStates alternates id and state. Six entries ("NetFx48Web", Present, "EZVOTE.msi",
        /// Absent, "EZVOTEConnect.msi", Absent) give a count of 3 and loop steps i = 0, 2, 4. An
        /// odd length throws when the loop reads i + 1.
        /// </summary>
        public void Detect(bool relatedBundle, params object[] packageStates)
        {
            ba.OnDetectBegin(false, packageStates.Length / 2);
            // When relatedBundle is true, Detect also reports a major-upgrade related bundle; the
            // tests use this for an installed older bundle.
            if (relatedBundle)
                ba.OnDetectRelatedBundle("{00000000-0000-0000-0000-000000000001}", RelationType.Upgrade, "", true, 0, RelatedOperation.MajorUpgrade);
            for (int i = 0; i < packageStates.Length; i += 2)
                ba.OnDetectPackageComplete((string)packageStates[i], 0, (PackageState)packageStates[i + 1]);
            ba.OnDetectComplete(0);
        }

        /// <summary>The action buttons as the window shows them: label, then each command's CanExecute.</summary>
        public string Buttons =>
            $"{viewModel.InstallButtonText} install={viewModel.InstallCommand.CanExecute(null)} " +
            $"update={viewModel.UpdateCommand.CanExecute(null)} uninstall={viewModel.UninstallCommand.CanExecute(null)}";

        /// <summary>
        /// Unknown names do nothing. Execute runs without a CanExecute check, so a test can press a
        /// disabled button.
        /// </summary>
        public void Click(string command)
        {
            if (command == "Install") viewModel.InstallCommand.Execute(null);
            else if (command == "Update") viewModel.UpdateCommand.Execute(null);
            else if (command == "Uninstall") viewModel.UninstallCommand.Execute(null);
        }

        /// <summary>
        /// PlanComplete, Error and ApplyComplete each forward straight to the UI's callback, so the
        /// test chooses the engine's outcome.
        /// </summary>
        public void PlanComplete(int status) => ba.OnPlanComplete(status);

        /// <summary>
        /// Reports a Windows Installer error on the given package and returns the UI's answer.
        /// </summary>
        public Result Error(string packageId) =>
            ba.OnError(ErrorType.WindowsInstaller, packageId, 1603, "Fatal error during installation.", 0, 0, new string[0], 0);

        public void ApplyComplete(int status) => ba.OnApplyComplete(status, ApplyRestart.None);

        public bool RunEnabled => viewModel.RunEnabled;

        /// <summary>
        /// Produces a comma-joined record such as "Plan Install,Apply", which the tests compare as
        /// one whole string.
        /// </summary>
        public string EngineCalls => string.Join(",", engine.Calls);
    }

    /// <summary>Test double of the Burn engine: records Plan and Apply, answers nothing else.</summary>
    internal class RecordingEngine : IBootstrapperEngine
    {
        /// <summary>
        /// Only Plan, Apply, Detect and Quit add entries. The other methods return zero, false or
        /// -1 and do nothing else.
        /// </summary>
        public readonly List<string> Calls = new List<string>();
        public void Plan(LaunchAction action) => Calls.Add("Plan " + action);
        public void Apply(IntPtr hwndParent) => Calls.Add("Apply");
        public void Log(LogLevel level, string message) { }
        public void GetPackageCount(out int pcPackages) => pcPackages = 0;
        public int GetVariableNumeric(string wzVariable, out long pllValue) { pllValue = 0; return -1; }
        public int GetVariableString(string wzVariable, IntPtr wzValue, ref int pcchValue) => -1;
        public int GetVariableVersion(string wzVariable, out long pqwValue) { pqwValue = 0; return -1; }
        public int FormatString(string wzIn, System.Text.StringBuilder wzOut, ref int pcchOut) => -1;
        public int EscapeString(string wzIn, System.Text.StringBuilder wzOut, ref int pcchOut) => -1;
        public void EvaluateCondition(string wzCondition, out bool pf) => pf = false;
        public void SendEmbeddedError(int dwErrorCode, string wzMessage, int dwUIHint, out int pnResult) => pnResult = 0;
        public void SendEmbeddedProgress(int dwProgressPercentage, int dwOverallProgressPercentage, out int pnResult) => pnResult = 0;
        public void SetUpdate(string wzLocalSource, string wzDownloadSource, long qwValue, UpdateHashType hashType, byte[] rgbHash, int cbHash) { }
        public void SetLocalSource(string wzPackageOrContainerId, string wzPayloadId, string wzPath) { }
        public void SetDownloadSource(string wzPackageOrContainerId, string wzPayloadId, string wzUrl, string wzUser, string wzPassword) { }
        public void SetVariableNumeric(string wzVariable, long llValue) { }
        public void SetVariableString(string wzVariable, IntPtr wzValue) { }
        public void SetVariableVersion(string wzVariable, long qwValue) { }
        public void CloseSplashScreen() { }
        public void Detect(IntPtr hwndParent) => Calls.Add("Detect");
        public int Elevate(IntPtr hwndParent) => 0;
        public void Quit(int dwExitCode) => Calls.Add("Quit");
        public void LaunchApprovedExe(IntPtr hwndParent, string wzApprovedExeForElevationId, string wzArguments, int dwWaitForInputIdleTimeout) { }
    }
}
