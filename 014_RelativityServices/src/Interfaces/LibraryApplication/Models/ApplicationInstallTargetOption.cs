namespace Relativity.Services.Interfaces.LibraryApplication.Models
{
    /// <summary>
    /// Specifies the target options to apply for artifacts which are packaged with the <see cref="Application.Artifacts.InstallBehavior.UpgradeOnly"/> option in order to provide the user with the option to override the default behavior.
    /// </summary>
    public enum ApplicationInstallTargetOption
    {
        /// <summary>
        /// Not specified.
        /// </summary>
        Unknown = 0,

        /// <summary>
        /// Override the behavior of <see cref="Application.Artifacts.InstallBehavior.UpgradeOnly"/> so that the artifact is forced to be installed or upgraded. Will allow install on a fresh install.
        /// </summary>
        ForceInstall = 1,

        /// <summary>
        /// Override the behavior of <see cref="Application.Artifacts.InstallBehavior.UpgradeOnly"/>, so that the artifact is skipped for install if this is a fresh install of the application package and an upgrade only if the package is already installed.
        /// </summary>
        UpgradeOnly = 2,
    }
}
