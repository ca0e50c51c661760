/*
 * Runs one setup action chosen by the first command-line argument, compared case-insensitively,
 * and opens the examples workbook when no argument is given. Each action builds a fixed path under
 * the common application data or program files folder, then starts or kills processes. Every
 * action catches and discards its exceptions, so a missing file or denied access ends the run with
 * no message. The one shared field names the data service both for its executable path and for
 * finding its running processes.
 */
using JALRAREN.Common.Extensions;
using System;
using System.Diagnostics;

namespace JALRAREN.ZipStream.SetupManager
{
    class Program
    {
        /// <summary>
        /// Used with ".exe" appended as the file to launch and bare as the process name to kill, so
        /// both actions depend on this one value matching.
        /// </summary>
        private static string _localDataServiceName = "JALRAREN.ZipStream.DataService";

        static void Main(string[] args)
        {
            // Only the first argument is read; an unrecognised one matches no case and the program
            // exits doing nothing.
            if (args.Length > 0)
            {
                string arg = args[0];
                switch (arg.ToUpper())
                {
                    case "STARTDATASERVICE":
                        {                            
                            StartDataService();
                            break;
                        }
                    case "STOPDATASERVICE":
                        {
                            StopDataService();
                            break;
                        }
                    case "OPENEXAMPLEFILE":
                        {
                            OpenExampleFile();
                            break;
                        }
                    case "OPENWELCOMEFILE":
                        {
                            OpenWelcomeFile();
                            break;
                        }
                    // REGISTERUDF registers only when the registry marker is still empty, while
                    // FIXUDF re-runs registration every time and then opens the welcome workbook.
                    case "REGISTERUDF":
                        {
                            RunOnce();
                            break;
                        }
                    case "FIXUDF":
                        {
                            RegisterUDF();
                            OpenWelcomeFile();
                            break;
                        }
                    case "UNREGISTERUDF":
                        {
                            UnregisterUDF();
                            break;
                        }
                    case "CLOSEEXCEL":
                        {
                            CloseExcel();
                            break;
                        }

                }
            }
            else
            {
                OpenExampleFile();
            }
        }

        private static void StartDataService()
        {
            string exePath = $"{Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)}\\{"JALRARENTechnologies\\ZalvaRa"}\\{_localDataServiceName}.exe";
            try
            {
                ProcessStartInfo processStartInfo = new ProcessStartInfo(exePath)
                {
                    CreateNoWindow = true,
                    WindowStyle = ProcessWindowStyle.Hidden
                };

                // Create a new process
                Process process = Process.Start(processStartInfo);
                // Holds this process for five seconds after the launch; if starting throws, the
                // catch skips the wait.
                System.Threading.Thread.Sleep(5000);
            }
            catch {}
            
        }

        private static void StopDataService()
        {
            try
            {
                // Matching uses the name without ".exe"; an empty array means nothing runs. If one
                // Kill throws, the outer catch ends the loop and later processes keep running.
                Process[] processes = Process.GetProcessesByName(_localDataServiceName);

                // Stop all services
                foreach (var process in processes)
                    process.Kill();
            }
            catch {}
        }

        private static void OpenExampleFile()
        {
            var path = $"{Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)}\\{"JALRARENTechnologies\\ZalvaRa"}\\{"DataExamples"}.xlsx";
            try
            {
                // The workbook path itself is started, so it opens through the application
                // associated with .xlsx files.
                Process.Start(path);
            }
            catch { }
        }

        private static void OpenWelcomeFile()
        {
            var path = $"{Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)}\\{"JALRARENTechnologies\\ZalvaRa"}\\{"Welcome"}.xlsx";
            try
            {
                Process.Start(path);
            }
            catch { }
        }

        private static void RunOnce()
        {
            try
            {
                // A null or empty marker means registration has not been run yet. RegisterUDF does
                // not wait for its batch file, so the marker is written once the script has been
                // launched.
                string runOnceValue = JALRAREN.ZipStream.Utilities.Helpers.RegistryHelper.GetValue("SOFTWARE\\JALRARENTechnologies\\ZalvaRa\\", "RegisterUDF");
                if (runOnceValue.IsNullOrEmpty())
                {
                    RegisterUDF();
                    JALRAREN.ZipStream.Utilities.Helpers.RegistryHelper.SetValue("SOFTWARE\\JALRARENTechnologies\\ZalvaRa\\", "RegisterUDF", "true");
                }
            }
            catch { }
        }

        private static void RegisterUDF()
        {
            try
            {
                string path = $"{Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)}\\{"ZalvaRa"}\\{"RegisterUser_ZalvaRa"}.bat";
                ProcessStartInfo processInfo = new ProcessStartInfo();
                processInfo.WindowStyle = ProcessWindowStyle.Hidden;
                processInfo.FileName = path;
                // Not waited on: this method returns while the batch file may still be running.
                Process.Start(processInfo);
            }
            catch { }
        }

        private static void UnregisterUDF()
        {
            try
            {
                string path = $"{Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)}\\{"ZalvaRa"}\\{"UnregisterUser_ZalvaRa"}.bat";
                ProcessStartInfo processInfo = new ProcessStartInfo();
                processInfo.WindowStyle = ProcessWindowStyle.Hidden;
                processInfo.FileName = path;
                Process.Start(processInfo);
            }
            catch { }
        }

        private static void CloseExcel()
        {
            try
            {
                Process[] processes = Process.GetProcessesByName("Excel");
                foreach (var process in processes)
                {
                    // Each Kill has its own try, so a process that cannot be killed does not stop
                    // the loop over the remaining ones.
                    if (!string.IsNullOrEmpty(process.ProcessName))
                    {
                        try
                        {
                            process.Kill();
                        }
                        catch { }
                    }                    
                }
            }
            catch { }
        }
    }
}
