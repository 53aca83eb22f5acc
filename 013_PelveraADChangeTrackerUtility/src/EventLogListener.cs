using System;
using System.Diagnostics;
using System.Diagnostics.Eventing.Reader;
using System.IO;
using System.Linq;
using System.Runtime.Serialization.Formatters.Binary;
using System.Security;
using System.Threading;
using Pelvera.ADChangeTracker.Common;
using Pelvera.ADChangeTracker.Common.Channel;

namespace Pelvera.ADChangeTracker.Utility
{
    /// <summary>
    /// Eventlog Listener that gets the eventlog from the specified machine and raises events for the records written
    /// </summary>
    public class EventLogListener
    {
        #region Private variables

        private const String ClassName = "Pelvera.ADChangeTracker.Utility.EventLogListener";

        //input parameters
        private String HostName;                // Required
        private String DomainName;              // Optional - Only used with remote registration
        private String UserName;                // Optional - Only used with remote registration
        private String PassWord;                // Optional - Only used with remote registration

        private EventLogSettings _EventLogSettings;

        // Resource used to tell an idle thread to stop listening
        private static Boolean StopListen = false;

        // The number of records that have been processed since the Application started
        private Int64 intTotalRecordsProcessed;

        // The file used to save the bookmark on disk
        // and the variable that holds a bookmark from a previous execution of the Application
        FileStream fStreamBookMark;
        EventBookmark savedBookmarkState;

        // Event that is raised when an event record is written
        public event EventHandler On_Event_Log_Record_Written;
        // Event that is raised when the Subscription Status is changed
        public event EventHandler On_Subscription_Status;

        // The Query Watcher, used to listen to the EventLog
        private EventLogWatcher watcher;

        // Whether the listener has been subscribed
        private Boolean SubscriptionStatus;

        #endregion

        public EventLogSettings EventLogSettings
        {
            get
            {
                return _EventLogSettings;
            }
            set
            {
                _EventLogSettings = value;
            }
        }

        #region Constructor

        /// <summary>
        /// Constructor for local registration
        /// </summary>
        /// <param name="HostName">The host that must be listened</param>
        public EventLogListener(String HostName)
        {
            if (String.IsNullOrEmpty(HostName))
                throw new ArgumentNullException("HostName");

            this.HostName = HostName;
        }

        /// <summary>
        /// Constructor that allows you to specify a domain username and password to use
        /// to connect to a remote machine, and query it's events
        /// </summary>
        /// <param name="HostName">Ther host that must be listened</param>
        /// <param name="DomainName">Host's domain name</param>
        /// <param name="UserName">Host's user logon username</param>
        /// <param name="PassWord">Host's user logon password</param>
        public EventLogListener(String HostName, String DomainName, String UserName, String PassWord)
        {
            if (String.IsNullOrEmpty(HostName))
                throw new ArgumentNullException("HostName");
            if (String.IsNullOrEmpty(DomainName))
                throw new ArgumentNullException("DomainName");
            if (String.IsNullOrEmpty(UserName))
                throw new ArgumentNullException("UserName");

            this.HostName = HostName;
            this.DomainName = DomainName;
            this.UserName = UserName;
            this.PassWord = PassWord;
        }

        #endregion

        /// <summary>
        /// Subscribe listener to the event log
        /// </summary>
        public void StartListening()
        {
            EventLogSession session = null;
            intTotalRecordsProcessed = 0;

            try
            {
                if (EventLogSettings.IsWaitForHostIfNotReachable)
                    WaitUntilHostIsReachable(EventLogSettings.RefreshInterval);

                // If someone has called "StopListen" while we were
                // waiting, do not try to connect to the remote machine
                // Otherwise establish session
                if (!StopListen && Reachable)
                {
                    Utilities.WriteToLog(ClassName, "StartListening", String.Format("Hostname {0} is reachable ", HostName), 0, "");

                    // Authenticate
                    if (String.IsNullOrEmpty(UserName))
                    {
                        // Local registration
                        session = new EventLogSession(HostName);
                    }
                    else
                    {
                        // Remote registration
                        ConstructSessionForRemoteMachine(HostName, DomainName, UserName, PassWord, ref session);
                    }

                    if (session != null)
                    {
                        // Initialize BookMark
                        InitializeBookMark();

                        // Query eventlog
                        string SearchCretira = string.Empty;
                        if (string.IsNullOrEmpty(EventLogSettings.EventQuery))
                        {
                            SearchCretira = GetEventlogQuery(EventLogSettings.EventIDs.Select(i => ((EventInfoForAlerts)i).EventID).ToArray(), EventLogSettings.LogPathName);
                        }
                        else
                        {
                            SearchCretira = EventLogSettings.EventQuery;
                        }
                        EventLogQuery Query = new EventLogQuery(EventLogSettings.LogPathName, EventLogSettings.PathType, SearchCretira);
                       

                        Query.Session = session;

                        try
                        {
                            watcher = new EventLogWatcher(Query, savedBookmarkState, EventLogSettings.ReadExistingEvents);
                            watcher.EventRecordWritten += new EventHandler<EventRecordWrittenEventArgs>(reader_EventRecordWritten);
                            
                            // Begin listening!
                            watcher.Enabled = true;
                            //Subscribe to the listener
                            SubscribeToListener();

                            while (!StopListen)
                            {
                                // If a hint was given that the thread should be stopped, stop it
                                // Sleep for 1 second, and check again                                
                                Thread.Sleep(1000);
                            }
                            // Stop listening...
                            UnSubscribeToListener();
                        }
                        catch (EventLogException ex)
                        {
                            //When computer is shutdown EventLogException is thrown
                            Utilities.WriteToLog(ClassName, "StartListening", String.Format("HostName - {0} EventLogException - {1}", HostName, ex.Message), 0, "");

                            // Fire Subscription Event
                            On_Subscription_Status.Invoke(this, new CustomSubscriptionStatusArgs(HostName, String.Format("Error occured while reading eventlog of the host {0}.Error - {1}", HostName, ex.Message)));
                        }
                    }
                    else//session is null
                    {
                        Utilities.WriteToLog(ClassName, "StartListening", String.Format("HostName -{0} session is null", HostName), 0, "");
                    }
                }
            }
            catch (Exception ex)
            {
                Utilities.WriteToLog(ClassName, "StartListening", String.Format("HostName - {0} .Exception base - {1}. Exception - {2}", HostName, ex.GetBaseException().ToString(), ex.Message), 0, "");

                // Fire Subscription Event
                if (!StopListen)
                {
                    On_Subscription_Status.Invoke(this, new CustomSubscriptionStatusArgs(HostName, ex.Message));
                }
            }
            finally
            {
                if (session != null)
                    session.Dispose();

                if (fStreamBookMark != null)
                    fStreamBookMark.Close();

                // Clean up any resources in use
                if (watcher != null)
                {
                    watcher.Enabled = false;
                    watcher.Dispose();
                    watcher = null;
                }
                Utilities.WriteToLog(ClassName, "StartListening", String.Format("HostName -{0} all used resources are released", HostName), 0, "");
            }
        }
        

        /// <summary>
        /// Subscribes to the listener and raises the subscription event
        /// </summary>
        private void SubscribeToListener()
        {
            if (!SubscriptionStatus)
            {
                Utilities.WriteToLog(ClassName, "StartListening", String.Format("Host -{0} is subscribed.", HostName), 0, "");
                On_Subscription_Status(this, new CustomSubscriptionStatusArgs(HostName, "Subscribed"));
                SubscriptionStatus = true;
            }
        }
        /// <summary>
        /// Unsubscribes from the listener and raises the unsubscription event
        /// </summary>
        private void UnSubscribeToListener()
        {
            try
            {
                // Stop listening...
                if (watcher != null)
                {
                    watcher.EventRecordWritten -= reader_EventRecordWritten;
                    watcher.Enabled = false;
                    watcher.Dispose();
                    watcher = null;
                    On_Subscription_Status(this, new CustomSubscriptionStatusArgs(HostName, "Stopped"));
                }
            }
            catch (Exception ex)
            {
                Utilities.WriteToLog(ClassName, "UnSubscribeListener", ex.Message, 0, "");
            }
            finally
            {
                if (watcher != null)
                {
                    watcher.Dispose();
                    watcher = null;
                }
            }
        }


        /// <summary>
        /// Stops listening to all hosts
        /// </summary>
        public static void StopListening()
        {
            StopListen = true;
        }

        /// <summary>
        /// Refreshes when host is not reachable
        /// </summary>
        /// <param name="RefreshInterval">The time to wait</param>
        private void WaitUntilHostIsReachable(Int32 RefreshInterval)
        {
            try
            {
                if (RefreshInterval > 0)
                {
                    Stopwatch mystopwatch = new Stopwatch();
                    TimeSpan ts = new TimeSpan(0, RefreshInterval, 0);

                    while (!Reachable & StopListen == false)
                    {
                        Utilities.WriteToLog(ClassName, "WaitUntilHostIsReachable",  String.Format("Hostname {0} is made to wait for {1}", HostName,RefreshInterval), 0, "");

                        mystopwatch.Start();
                        while (mystopwatch.Elapsed < ts && StopListen == false)
                        {
                            Thread.Sleep(1000);
                            TimeSpan tsWaiting = ts - mystopwatch.Elapsed;
                            On_Subscription_Status(this, new CustomSubscriptionStatusArgs(HostName, String.Format("Host not reachable. Will attempt to reconnect the host in {0} Minutes and {1} Seconds.", tsWaiting.Minutes.ToString(), tsWaiting.Seconds.ToString())));
                        }
                        mystopwatch.Reset();
                    }
                    if (StopListen)
                    {
                        On_Subscription_Status(this, new CustomSubscriptionStatusArgs(HostName, "Stopped"));
                    }
                }
            }
            catch (Exception ex)
            {
                Utilities.WriteToLog(ClassName, "WaitUntilHostIsReachable", String.Format("HostName {0}.{1}", HostName, ex.Message), 0, "");
            }
        }

        /// <summary>
        /// Authenticate user and establishes session
        /// </summary>
        /// <param name="HostName">The machine name which you like to register</param>
        /// <param name="DomainName">The domain of the machine</param>
        /// <param name="UserName">Windows user name to impersonate and collect the eventlogs</param>
        /// <param name="PassWord">Windows user password to impersonate</param>
        /// <param name="session">Event log session</param>
        private void ConstructSessionForRemoteMachine(String HostName, String DomainName, String UserName, String PassWord, ref EventLogSession session)
        {
            // Remote registration
            SecureString password = null;
            try
            {
                password = new SecureString();
                char[] passwordChars = PassWord.ToCharArray();
                foreach (char c in passwordChars)
                {
                    password.AppendChar(c);
                }

                string LogonUserName = string.Empty;

                if(UserName.Contains("\\"))
                {
                    string[] LogonUserNameArr = UserName.Split('\\');
                    LogonUserName = LogonUserNameArr[1];
                }
                else
                {
                    LogonUserName = UserName;
                }

                session = new EventLogSession(HostName, DomainName, LogonUserName, password, SessionAuthentication.Negotiate);

                if (password != null)
                {
                    password.Dispose();
                }
            }
            catch (Exception ex)
            {
                Utilities.WriteToLog(ClassName, "ConstructSessionForRemoteMachine", String.Format("HostName-{0}.{1}", HostName, ex.Message), 0, "");

                // Fire Subscription Event
                On_Subscription_Status(this, new CustomSubscriptionStatusArgs(HostName, ex.Message));
                session = null;
            }
        }

        #region Reachability Test

        /// <summary>
        /// Checks if target is reachable
        /// </summary>
        private Boolean Reachable
        {
            get
            {
                return Reachablility();
            }
        }

        /// <summary>
        /// Checks if target is reachable if not returns false
        /// </summary>
        /// <returns></returns>
        private Boolean Reachablility()
        {
            On_Subscription_Status(this, new CustomSubscriptionStatusArgs(HostName, "Pinging ..."));
            //Ping host to check if it's available
            if (Common.Utilities.IsComputerReachable(HostName))
                return true;

            Utilities.WriteToLog(ClassName, "IsReachable", String.Format("Hostname {0} is not reachable at {1} ", HostName,DateTime.Now.ToString()), 0, "");

            return false;
        }
        #endregion

        /// <summary>
        /// Loads the bookmark data into variable and stores it to file
        /// </summary>
        private void InitializeBookMark()
        {
            // Setup a binary formatter
            try
            {
                // Attempt to load the bookmark from disk, if it's there...
                if (File.Exists(EventLogSettings.BookmarkLocation))
                {
                    fStreamBookMark = new FileStream(EventLogSettings.BookmarkLocation, FileMode.Open);
                    BinaryFormatter formatter = new BinaryFormatter();
                    // .. bookmark found on disk
                    savedBookmarkState = (EventBookmark)formatter.Deserialize(fStreamBookMark);
                }
                else
                {
                    fStreamBookMark = new FileStream(EventLogSettings.BookmarkLocation, FileMode.Create);
                }
            }
            catch (Exception ex)
            {
                savedBookmarkState = null;
                Utilities.WriteToLog(ClassName, "InitializeBookMark", String.Format("Could not load or create bookmark on disk directory: HostName{0}-. Error -{1}.", HostName, ex.Message), 0, "");
            }
        }

        /// <summary>
        /// Gets the Query to use while listening to eventlog
        /// </summary>
        /// <param name="EventIDs">Array of event ids used to filter the events that should be listened</param>
        /// <param name="EventLogName">The log that should be listened for events</param>
        /// <returns>String representation of eventlog query xml</returns>
        private String GetEventlogQuery(String[] EventIDs, String EventLogName)
        {

            try
            {
                if (EventIDs != null)
                {
                    // Construct XML Query
                    String EventIDToConcat = String.Empty;
                    if (EventIDs.Length == 1)
                    {
                        EventIDToConcat = "EventID=" + EventIDs[0];

                    }
                    else
                    {
                        for (int AEvent = 0; AEvent <= EventIDs.Length - 1; AEvent++)
                        {
                            if (AEvent == EventIDs.Length - 1)
                            {
                                EventIDToConcat = EventIDToConcat + "EventID=" + EventIDs[AEvent];

                            }
                            else
                            {
                                EventIDToConcat = EventIDToConcat + "EventID=" + EventIDs[AEvent] + " or ";
                            }

                        }
                    }
                    String strQuery = String.Format("<QueryList><Query Id=\"0\" Path=\"{0}\"><Select Path=\"{1}\">*[System[{2}]]</Select></Query></QueryList>", EventLogName, EventLogName, EventIDToConcat);
                    Utilities.WriteToLog(ClassName, "GetEventlogQuery", strQuery, 0, "");
                    return strQuery;
                }
                else
                {
                    return String.Empty;
                }
            }
            catch (Exception ex)
            {
                Utilities.WriteToLog(ClassName, "GetEventlogQuery", String.Format("HostName{0}- .{1}.", HostName, ex.Message), 0, "");
                return String.Empty;
            }
        }

        /// <summary>
        /// Saves the bookmark to file, so that we stop receiving the same event again
        /// </summary>
        /// <param name="TheBookMark">The "book mark" that the EventLogWatcher returns for us</param>
        private void SaveBookMark(EventBookmark TheBookMark)
        {
            try
            {
                BinaryFormatter formatter = new BinaryFormatter();
                fStreamBookMark.Seek(0, SeekOrigin.Begin);
                formatter.Serialize(fStreamBookMark, TheBookMark);
            }
            catch (Exception ex)
            {
                Utilities.WriteToLog(ClassName, "SaveBookMark", ex.Message, 0, "");
            }
        }

        /// <summary>
        /// Called by windows when there's an event in the event log
        /// </summary>
        private void reader_EventRecordWritten(object sender, EventRecordWrittenEventArgs e)
        {
            if (!SubscriptionStatus)
            {
                SubscribeToListener();
            }
            if (StopListen == true)
            {
                // Stop listening...
                UnSubscribeToListener();
                return;
            }

            if (e.EventRecord != null)
            {
                SaveBookMark(e.EventRecord.Bookmark);
                intTotalRecordsProcessed++;

                // Get the Event record and check it!
                On_Event_Log_Record_Written(this ,new CustomEventLogWrittenArgs(HostName, e.EventRecord, intTotalRecordsProcessed));
            }    

            else
            {
                Utilities.WriteToLog(ClassName, "reader_EventRecordWritten", "The event instance was null. HostName - " + HostName, 0, "");
            }
        }
    }
}
