/*
 * Drives the bootstrapper's view model as the Burn engine would and checks the buttons it offers
 * and the engine calls it makes. Each test gets a fresh BurnFolder and AppDomain and replays
 * detect results as id/state pairs. Most tests then press a button and complete plan or apply with
 * a chosen status.
 */
using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using Xunit;

namespace Installer.CsTests
{
    public class MainViewModelTests
    {
        // The bundle's prerequisite (NetFx48Web) is always present and is no vital package.
        [Theory]
        [InlineData(PackageState.Absent, PackageState.Absent, "Install install=True update=False uninstall=False")]
        [InlineData(PackageState.Present, PackageState.Absent, "Repair install=True update=False uninstall=False")]
        [InlineData(PackageState.Present, PackageState.Present, "Install install=False update=False uninstall=True")]
        public void DetectOffersTheActionThatFitsTheVitalPackages(PackageState addin, PackageState connect, string buttons)
        {
            using (var burn = new BurnFolder())
            {
                // Only the two vital packages vary. Neither present gives Install, only the first
                // present relabels the button Repair, and both present offer only Uninstall.
                burn.Host.Detect(false, "NetFx48Web", PackageState.Present, "EZVOTE.msi", addin, "EZVOTEConnect.msi", connect);
                Assert.Equal(buttons, burn.Host.Buttons);
            }
        }

        [Fact]
        public void InstallPlansAndAppliesTheInstallThenOffersRun()
        {
            using (var burn = new BurnFolder())
            {
                burn.Host.Detect(false, "NetFx48Web", PackageState.Present, "EZVOTE.msi", PackageState.Absent, "EZVOTEConnect.msi", PackageState.Absent);
                burn.Host.Click("Install");
                // Apply must wait for a successful plan completion, and RunEnabled must stay false
                // until ApplyComplete reports success.
                burn.Host.PlanComplete(0);
                Assert.Equal("Plan Install,Apply", burn.Host.EngineCalls);
                Assert.False(burn.Host.RunEnabled);
                burn.Host.ApplyComplete(0);
                Assert.True(burn.Host.RunEnabled);
            }
        }

        [Fact]
        public void AnEngineErrorCancelsTheInstallAndRunStaysDisabled()
        {
            using (var burn = new BurnFolder())
            {
                burn.Host.Detect(false, "EZVOTE.msi", PackageState.Absent, "EZVOTEConnect.msi", PackageState.Absent);
                burn.Host.Click("Install");
                burn.Host.PlanComplete(0);
                Assert.Equal(Result.Cancel, burn.Host.Error("EZVOTEConnect.msi"));
                // unchecked is needed because the hex value exceeds int.MaxValue. The cast makes
                // it a negative, failing status.
                burn.Host.ApplyComplete(unchecked((int)0x80070643));
                Assert.False(burn.Host.RunEnabled);
            }
        }

        [Fact]
        public void AnInstalledOlderBundleOffersOnlyUpdate()
        {
            using (var burn = new BurnFolder())
            {
                // The related bundle makes Update the only enabled action, yet the test expects
                // the update to be planned as Install.
                burn.Host.Detect(true, "EZVOTE.msi", PackageState.Present, "EZVOTEConnect.msi", PackageState.Absent);
                Assert.Equal("Install install=False update=True uninstall=False", burn.Host.Buttons);
                burn.Host.Click("Update");
                burn.Host.PlanComplete(0);
                Assert.Equal("Plan Install,Apply", burn.Host.EngineCalls);
            }
        }

        [Fact]
        public void UninstallPlansTheUninstallAndAFailedPlanIsNotApplied()
        {
            using (var burn = new BurnFolder())
            {
                burn.Host.Detect(false, "EZVOTE.msi", PackageState.Present, "EZVOTEConnect.msi", PackageState.Present);
                burn.Host.Click("Uninstall");
                // With a failing plan status, the UI must not call Apply, so only the Plan entry
                // is recorded.
                burn.Host.PlanComplete(unchecked((int)0x80004005));
                Assert.Equal("Plan Uninstall", burn.Host.EngineCalls);
            }
        }

        // A newer bundle runs this one embedded to remove it: detect alone starts the uninstall.
        [Fact]
        public void AnEmbeddedUninstallPlansItselfAfterDetect()
        {
            using (var burn = new BurnFolder(LaunchAction.Uninstall, Display.Embedded))
            {
                // No PlanComplete follows, so the record can only hold the plan request.
                burn.Host.Detect(true, "EZVOTE.msi", PackageState.Present, "EZVOTEConnect.msi", PackageState.Present);
                Assert.Equal("Plan Uninstall", burn.Host.EngineCalls);
            }
        }
    }
}
