using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceProcess;
using System.Windows.Forms;
using System.Security.Permissions;
using Pelvera.ADChangeTracker.Common.Channel;
using Pelvera.ADChangeTracker.Common;
using System.ComponentModel;
using System.Management;


namespace Pelvera.ADChangeTracker.Utility.Equipments
{
    /// <summary>
    /// Class that provides an interface to interact and control windows services.
    /// </summary>
    public class WindowsService : IDisposable, IWindowService
    {
        #region Private Members

        private const string CLASS_ID = "Utility.Equipments.WindowService";

        /// <summary>
        /// Instance of the ServiceController which handles the services.
        /// </summary>
        private ServiceController m_service;

        /// <summary>
        /// Instance of the service name.
        /// </summary>
        private string m_ServiceName;

        /// <summary>
        /// Collection of strings that define the commandline args.
        /// </summary>
        private string[] m_CommandLineArgs;

        /// <summary>
        /// Instance that helps in raising OnAction_Performed event.
        /// </summary>
        private IWindowService.Action_PerformedEventHandler m_Action_Performed;

        private bool m_Disposed;

        /// <summary>
        /// Instance of the WaitForStatus time.
        /// </summary>
        private TimeSpan timeOut = new TimeSpan(0,1,0);
        #endregion

        #region Constructors
        /// <summary>
        /// Instantiates a class definition of WindowService using the ServiceName
        /// </summary>
        /// <param name="ServiceName">Name identifier for a service</param>
        public WindowsService(string ServiceName)
        {
            if (string.IsNullOrEmpty(ServiceName))
            {
                // An empty name is rejected with the same exception as null.
                throw new ArgumentNullException("ServiceName");
            }

            this.m_ServiceName = ServiceName;
            this.m_service = new ServiceController(ServiceName);
        }

        /// <summary>
        /// Instantiates a class definition of WindowService using the commandline args.
        /// </summary>
        /// <param name="CommandLineArguements">Arguments that will be used to start a service</param>
        public WindowsService(string[] CommandLineArguements)
        {
            if ((CommandLineArguements == null) || (CommandLineArguements.Length < 1))
            {
                throw new ArgumentNullException("CommandLineArguements");
            }

            // Only the arguments are kept. The controller and service name stay null, so the
            // members that act on a service need an instance built from a name.
            this.m_CommandLineArgs = CommandLineArguements;
        }

        #endregion

        #region Events

        /// <summary>
        /// Event raised when an action is performed on the service.
        /// </summary>
        public event IWindowService.Action_PerformedEventHandler Action_Performed
        {
            add
            {
                IWindowService.Action_PerformedEventHandler action_PerformedHandler;
                IWindowService.Action_PerformedEventHandler d = this.m_Action_Performed;

                do
                {
                    action_PerformedHandler = d;
                    IWindowService.Action_PerformedEventHandler value2 = (IWindowService.Action_PerformedEventHandler)Delegate.Combine(action_PerformedHandler, value);

                    // Lock-free subscribe: if another thread changed the field between the read
                    // and the exchange, the loop retries with the newer list, so no concurrent
                    // subscription is lost.
                    d = System.Threading.Interlocked.CompareExchange<IWindowService.Action_PerformedEventHandler>(ref this.m_Action_Performed, value2, action_PerformedHandler);

                }

                while (d != action_PerformedHandler);

            }

            remove
            {
                IWindowService.Action_PerformedEventHandler action_PerformedHandler;
                IWindowService.Action_PerformedEventHandler d = this.m_Action_Performed;

                do
                {
                    action_PerformedHandler = d;
                    IWindowService.Action_PerformedEventHandler value2 = (IWindowService.Action_PerformedEventHandler)Delegate.Remove(action_PerformedHandler, value);

                    // Same retry loop as in add, so a concurrent add or remove is never
                    // overwritten.
                    d = System.Threading.Interlocked.CompareExchange<IWindowService.Action_PerformedEventHandler>(ref this.m_Action_Performed, value2, action_PerformedHandler);

                }

                while (d != action_PerformedHandler);
            }
        }

        #endregion

        #region Public Methods


        /// <summary>
        /// Method that provides an interface to start or stop the service.
        /// </summary>        
        /// <param name="Action">Action that should be performed [Start/Pause/Resume/Stop/Restart]</param>
        /// <param name="IsWaitForAction">
        /// Defines whether to wait until the service reaches the requested status.
        /// </param>        
        /// <returns>true or false [In case of failure throws exception]</returns>        
        public bool PerformAction(WindowServiceAction Action, bool IsWaitForAction = false)
        {
            switch (Action)
            {
                case WindowServiceAction.Start:                    
                    this.RaiseActionStarted("Starting the service");
                    m_service.Start();
                    if (IsWaitForAction)
                    {
                        m_service.WaitForStatus(ServiceControllerStatus.Running, timeOut);
                    }
                    // Raised even when IsWaitForAction is false, so "Started" then means the
                    // command was sent, not that the service is running.
                    this.RaiseActionStarted("Started");
                    return true;


                case WindowServiceAction.Stop:                    
                    this.RaiseActionStarted("Stopping the service");
                    m_service.Stop();

                    if (IsWaitForAction)
                    {
                        m_service.WaitForStatus(ServiceControllerStatus.Stopped, timeOut);
                    }
                    this.RaiseActionStarted("Stopped");
                    return true;

                case WindowServiceAction.Resume:
                    this.RaiseActionStarted("Resuming the service");
                    m_service.Continue();
                    if (IsWaitForAction)
                    {
                        m_service.WaitForStatus(ServiceControllerStatus.Running, timeOut);
                    }
                    // Listeners see the same text after a resume as after a start.
                    this.RaiseActionStarted("Started");
                    return true;


                case WindowServiceAction.Pause:
                    this.RaiseActionStarted("Pausing the service");

                    m_service.Pause();

                    if (IsWaitForAction)
                    {
                        m_service.WaitForStatus(ServiceControllerStatus.Paused, timeOut);
                    }
                    this.RaiseActionStarted("Paused");
                    return true;

                case WindowServiceAction.Restart:
                    this.RaiseActionStarted("Restarting the service");
                    // Stop waits for Stopped before Start is sent, because Start on a service that
                    // is still stopping throws. Either wait can throw once the one-minute timeOut
                    // passes.
                    if (this.PerformAction(WindowServiceAction.Stop, true))
                    {
                        return this.PerformAction(WindowServiceAction.Start, true);
                    }
                    break;
            }

            // Reached only for action values not handled above.
            return false;
        }


        /// <summary>
        /// Sends "Description - service name" to listeners, for example "Stopped - MySvc".
        /// </summary>
        private void RaiseActionStarted(string Description)
        {
            try
            {
                if (this.m_Action_Performed != null)
                {
                    this.m_Action_Performed(this, new CustomActionDenoterArgs(Description + " - " + m_ServiceName));
                }
            }
            catch (Exception Ex)
            {
                // A throwing listener is reported in a message box instead of aborting the service
                // action.
                this.NotifyForError(Ex.Message);
            }

        }

        /// <summary>
        /// Denotes whether the service exists or not.
        /// </summary>
        /// <returns>true or false</returns>
        public bool IsExists()
        {
            return IsExists(m_ServiceName);
        }

        #endregion

        #region Static Methods

        public static bool IsExists(string ServiceName)
        {
            try
            {
                System.ServiceProcess.ServiceController[] services = System.ServiceProcess.ServiceController.GetServices();
                // Case-insensitive match on the service name, not the display name.
                var service = services.FirstOrDefault(s => string.Compare(s.ServiceName, ServiceName, true) == 0);

                return (service != null);
            }
            catch (Win32Exception Ex)
            {
                Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(CLASS_ID, "IsServiceExists", Ex.Message, 0);
                // Logged and rethrown, so the caller still sees the enumeration failure.
                throw;
            }
        }

        #endregion

        #region Properties
        /// <summary>
        /// Gets the current status of a WindowService object.
        /// </summary>
        public ServiceControllerStatus Status
        {
            get
            {
                return this.m_service.Status;
            }
        }
        
        /// <summary>
        /// Property to get the description of a service from its properties.
        /// </summary>
        public string Description
        {
            get
            {
                return this.GetDescription();
                
            }
        }


        #endregion

        public void ExecuteCustomCommand(int Command)
        {
            // Windows only passes custom command values from 128 to 255 to a service.
            this.m_service.ExecuteCommand(Command);
        }

        public static bool IsRunning(string ServiceName)
        {
            WindowsService ws = null;
            try
            {
                ws = new WindowsService(ServiceName);
                ServiceControllerStatus status = ws.Status;

                // Disposed and cleared here so the finally block does not dispose it a second
                // time; on an exception the finally block disposes it instead.
                ws.Dispose();
                ws = null;

                return (status == ServiceControllerStatus.Running);
            }
            catch (InvalidOperationException)
            {
                throw;
            }
            catch (Win32Exception)
            {
                throw;
            }
            finally
            {
                if (ws != null)
                {
                    ws.Dispose();
                }
            }
        }

        #region IDisposable Members

        /// <summary>
        /// Explicit disposing of an instance of WindowService
        /// </summary>
        public void Close()
        {
            this.Dispose();
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            // An instance built from arguments has no controller, so nothing is released and
            // m_Disposed stays false.
            if (this.m_service != null)
            {
                if (disposing)
                {
                    this.m_service.Dispose();
                }
                this.m_Disposed = true;
            }
        }


        #endregion

        #region Private Methods

        /// <summary>
        /// Gets the description of the service from Win32_Service
        /// </summary>
        string GetDescription()
        {
            ManagementObject wmiService = null;
            try
            {
                // create basic wmi query with mangement object
                wmiService = new ManagementObject("Win32_Service.Name='" + m_ServiceName.Replace("\\", "\\\\").Replace("'", "\\'") + "'");
                //get the property object
                wmiService.Get();
                // and return the description
                return (string)wmiService["Description"];
            }
            catch (Exception Ex)
            {
                // Any failure is logged and the caller gets an empty string instead of an
                // exception.
                Pelvera.ADChangeTracker.Common.Utilities.WriteToLog(CLASS_ID, "GetDescription", Ex.Message, 0);
            }
            finally
            {
                if (wmiService != null)
                {
                    wmiService.Dispose();
                }
            }
            return string.Empty;
        }

        
        void NotifyForError(string Message)
        {
            // The modal box blocks the calling thread until it is dismissed.
            MessageBox.Show(Message);
        }

        #endregion
    }
}
