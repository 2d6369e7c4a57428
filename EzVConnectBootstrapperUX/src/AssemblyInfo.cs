using Microsoft.Tools.WindowsInstallerXml.Bootstrapper;
using EzVConnectBootstrapperUX;

// The Burn engine's host loads the assembly named in BootstrapperCore.config and starts the class
// this attribute names.
[assembly: BootstrapperApplication(typeof(EzvoteConnectBA))]
