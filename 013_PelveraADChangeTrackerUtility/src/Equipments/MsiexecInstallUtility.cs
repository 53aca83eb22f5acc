/*
 * Runs Windows Installer actions by launching msiexec.exe. The public Install, UnInstall and
 * Repair overrides each pass an action and a target to the private Install, which builds the
 * command line with GetArgument and starts the process. A failed launch stores its exception
 * message for ErrorMessage, and a successful one leaves that message unchanged.
 */
using System;
using System.Diagnostics;

using Pelvera.ADChangeTracker.Common.Channel.BaseClasses;

namespace Pelvera.ADChangeTracker.Utility.Equipments
{
    public class MsiexecInstallUtility : ADCInstallUtility
    {
        /// <summary>
        /// Install starts at 1, so Uninstall is 2 and Repair is 3; GetArgument switches on these
        /// values.
        /// </summary>
        private enum MsiAction
        {
            Install = 1,
            Uninstall,
            Repair
        }

        private string Msiexec = "msiexec.exe";

        protected string _ErrorMessage;

        public override bool Install(string MsiPackageAbsPath)
        {
            return Install(MsiAction.Install, MsiPackageAbsPath);
        }

        public override bool UnInstall(string ProductCode)
        {
            // The product code takes the place that the package path holds for an install.
            return Install(MsiAction.Uninstall, ProductCode);
        }

        public override bool Repair(string ProductCode)
        {
            return Install(MsiAction.Repair, ProductCode);
        }

        public override string ErrorMessage
        {
            get { return _ErrorMessage; }
        }

        /// <summary>
        /// Starts msiexec and returns at once without waiting for it to exit, so the result is
        /// true when the launch succeeds.
        /// </summary>
        private bool Install(MsiAction i, string s)
        {
            try
            {
                Process.Start(Msiexec, GetArgument(i, s));
                return true;
            }
            catch (Exception ex)
            {
                // This is the only place the message is set, so it keeps the latest failure even
                // after later successes.
                _ErrorMessage = ex.Message;
            }
            return false;
        }

        private string GetArgument(MsiAction i, string s)
        {
            if (s != null)
            {
                // Quotes are removed because GetArgument wraps the value in quotes, and a quote
                // inside it would end the argument early; for example, a"b.msi becomes ab.msi.
                s = s.Replace("\"", string.Empty);
            }
            switch (i)
            {
                case MsiAction.Install:
                    // /qn runs with no user interface, while the uninstall below uses /qr for a
                    // reduced interface.
                    return string.Format("/i \"{0}\" /qn", s);
                case MsiAction.Uninstall:
                    return string.Format("/uninstall \"{0}\" /qr", s);
                case MsiAction.Repair:
                    return string.Format("/f \"{0}\" /qn", s);
                default:
                    return string.Empty;
            }
        }        
    }
}
