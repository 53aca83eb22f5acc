/*
 * Opens an authenticated EventLogSession to a remote host so its event logs can be read.
 * GetRemoteSessionAsync turns the plain password into a SecureString through SecurePassword,
 * reduces the user name to its account part, and builds a Negotiate session with the separate
 * domain name. Failures are written to the WriteLog sink, and the caller gets null instead of an
 * exception.
 */
using System;
using System.Diagnostics.Eventing.Reader;
using System.Security;
using System.Threading.Tasks;


namespace EventLogCollector
{
    public class Audit
    {
        public IWriteLog _appLogs;
        public string _moduleName = "EventLogCollector";
        public string _className = "Audit";
        internal string strSecurityLog = String.Empty;
        internal string strSystemLog = String.Empty;
        internal string strApplicationLog = String.Empty;
        internal string strSqlAdminAudit = String.Empty;
        internal string strAuditLog = String.Empty;

        public Audit()
        {
            this._appLogs = new WriteLog();
        }

        public async Task<EventLogSession> GetRemoteSessionAsync(string hostName, string domainName, string userName, string passWord)
        {
            EventLogSession session = null;
            SecureString sstrPassword = new SecureString();
            try
            {

                SecurePassword _objSecurepassword = new SecurePassword();
                sstrPassword = await _objSecurepassword.GetSecurePasswordAsync(passWord);
                string strUsername = String.Empty;
                if (userName.Contains("\\"))
                {
                    strUsername = userName.Split('\\')[1];
                }
                else
                {
                    strUsername = userName;
                }

                //Connecting remote machine
                try
                {
                    session = new EventLogSession(hostName, domainName, strUsername, sstrPassword, SessionAuthentication.Negotiate);
                    
                }
                catch (Exception ex)
                {
                    // A failed constructor is only logged, so session stays null and execution
                    // still reaches the password disposal and return below.
                    _appLogs.WriteToLog(_moduleName, (_className + "  ConstructSessionForRemoteMachine-session"), ex.Message, 0,"");
                }
                if (sstrPassword != null)
                {
                    // The SecureString is disposed after the constructor has run, whether the
                    // session was built or not.
                    sstrPassword.Dispose();
                }
                return await Task.FromResult(session);
            }
            
            catch (Exception ex)
            {
                _appLogs.WriteToLog(_moduleName, (_className + "  ConstructSessionForRemoteMachine"), ex.Message, 0,"");
            }
            return session;
        }
    }
}
