// Stand-in for the Windows service control manager, in place of the framework's System.ServiceProcess (Mono's
// ServiceController is not implemented): the members of ServiceController that the product calls, and the host
// that runs a service. A service is installed when the table ServiceControl/Services.txt under the user's
// application data names it, one a line: service name, display name, program, product code (tab-separated), as
// stubs/start-stand-ins.sh enters the listener. Start runs the service's program in a host (this program), which
// creates its ServiceBase class and calls OnStart; Stop, Pause, Continue and ExecuteCommand reach OnStop, OnPause,
// OnContinue and OnCustomCommand of the running service over loopback. Status is the host's state, Stopped when
// no host runs.
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;

namespace System.ServiceProcess
{
    public enum ServiceControllerStatus { Stopped = 1, StartPending, StopPending, Running, ContinuePending, PausePending, Paused }

    public class TimeoutException : SystemException
    {
        public TimeoutException(string message) : base(message) { }
    }

    public class ServiceController : IDisposable
    {
        static readonly string Folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ServiceControl");

        public ServiceController(string name)
        {
            ServiceName = name;
        }

        public string ServiceName { get; private set; }

        public static ServiceController[] GetServices()
        {
            return Table().Select(entry => new ServiceController(entry[0])).ToArray();
        }

        public ServiceControllerStatus Status
        {
            get
            {
                string[] state = State();
                return state == null ? ServiceControllerStatus.Stopped : (ServiceControllerStatus)Enum.Parse(typeof(ServiceControllerStatus), state[2]);
            }
        }

        public void Start()
        {
            string[] entry = Entry();
            if (State() != null) throw new InvalidOperationException("An instance of the service '" + ServiceName + "' is already running.");
            // The host runs apart from the starter's console, as a service does.
            var host = new ProcessStartInfo(typeof(ServiceController).Assembly.Location, "\"" + entry[0] + "\"") { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true, RedirectStandardError = true };
            using (Process.Start(host)) { }
        }

        public void Stop() { Send("Stop"); }

        public void Pause() { Send("Pause"); }

        public void Continue() { Send("Continue"); }

        public void ExecuteCommand(int command) { Send("CustomCommand " + command); }

        public void WaitForStatus(ServiceControllerStatus desiredStatus, TimeSpan timeout)
        {
            DateTime end = DateTime.Now + timeout;
            while (Status != desiredStatus)
            {
                if (DateTime.Now > end) throw new TimeoutException("Time out has expired and the operation has not been completed.");
                Threading.Thread.Sleep(250);
            }
        }

        public void Dispose() { }

        static string[][] Table()
        {
            string file = Path.Combine(Folder, "Services.txt");
            return File.Exists(file) ? File.ReadAllLines(file).Where(line => line.Length > 0).Select(line => line.Split('\t')).ToArray() : new string[0][];
        }

        string[] Entry()
        {
            string[] entry = Table().FirstOrDefault(e => string.Equals(e[0], ServiceName, StringComparison.OrdinalIgnoreCase) || string.Equals(e[1], ServiceName, StringComparison.OrdinalIgnoreCase));
            if (entry == null) throw new InvalidOperationException("Service " + ServiceName + " was not found on computer '.'.");
            return entry;
        }

        string StateFile
        {
            get { return Path.Combine(Folder, Entry()[0] + ".state"); }
        }

        /// <summary>The running host's process id, port and status; null when no host runs. An unknown service throws.</summary>
        string[] State()
        {
            string file = StateFile;
            string[] state = File.Exists(file) ? File.ReadAllText(file).Split(' ') : null;
            try
            {
                if (state != null) Process.GetProcessById(int.Parse(state[0])).Dispose();
                return state;
            }
            catch (ArgumentException)
            {
                return null;
            }
        }

        void Send(string command)
        {
            string[] state = State();
            if (state == null) throw new InvalidOperationException("Cannot " + command + " service " + ServiceName + " on computer '.': the service has not been started.");
            using (var client = new TcpClient("127.0.0.1", int.Parse(state[1])))
            {
                var stream = client.GetStream();
                new StreamWriter(stream) { AutoFlush = true }.WriteLine(command);
                string answer = new StreamReader(stream).ReadLine();
                if (answer != "OK") throw new InvalidOperationException(answer);
            }
        }

        /// <summary>The host: ServiceControl.exe "service name" [start arguments] runs the service until it is stopped.</summary>
        static void Main(string[] args)
        {
            // A service has no console: what it writes there goes nowhere (the starter has let go of the host's pipes).
            Console.SetOut(TextWriter.Null);
            Console.SetError(TextWriter.Null);
            var controller = new ServiceController(args[0]);
            string stateFile = controller.StateFile;
            Type type = Assembly.LoadFrom(controller.Entry()[2]).GetTypes().First(t => !t.IsAbstract && IsService(t));
            object service = Activator.CreateInstance(type);
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            ServiceControllerStatus status = ServiceControllerStatus.StartPending;
            Action<ServiceControllerStatus> report = s => File.WriteAllText(stateFile, Process.GetCurrentProcess().Id + " " + ((IPEndPoint)listener.LocalEndpoint).Port + " " + (status = s));
            report(ServiceControllerStatus.StartPending);
            Call(service, "OnStart", new object[] { args.Skip(1).ToArray() });
            report(ServiceControllerStatus.Running);
            while (true)
            {
                using (TcpClient client = listener.AcceptTcpClient())
                {
                    var stream = client.GetStream();
                    var answer = new StreamWriter(stream) { AutoFlush = true };
                    string[] command = new StreamReader(stream).ReadLine().Split(' ');
                    ServiceControllerStatus before = status;
                    try
                    {
                        switch (command[0])
                        {
                            case "Stop":
                                report(ServiceControllerStatus.StopPending);
                                Call(service, "OnStop");
                                File.Delete(stateFile);
                                answer.WriteLine("OK");
                                Environment.Exit(0);
                                break;
                            case "Pause":
                                report(ServiceControllerStatus.PausePending);
                                Call(service, "OnPause");
                                report(ServiceControllerStatus.Paused);
                                break;
                            case "Continue":
                                report(ServiceControllerStatus.ContinuePending);
                                Call(service, "OnContinue");
                                report(ServiceControllerStatus.Running);
                                break;
                            case "CustomCommand":
                                Call(service, "OnCustomCommand", int.Parse(command[1]));
                                break;
                        }
                        answer.WriteLine("OK");
                    }
                    catch (TargetInvocationException ex)
                    {
                        report(before);
                        answer.WriteLine(ex.InnerException.Message);
                    }
                }
            }
        }

        static bool IsService(Type type)
        {
            for (Type t = type.BaseType; t != null; t = t.BaseType)
            {
                if (t.FullName == "System.ServiceProcess.ServiceBase") return true;
            }
            return false;
        }

        static void Call(object service, string name, params object[] args)
        {
            service.GetType().GetMethod(name, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(service, args);
        }
    }
}
