/*
 * Checks that running SetupManager with the STOPDATASERVICE argument ends a live process carrying
 * the data service's file name. A copy of sleep runs from a fresh temporary folder under that
 * name, SetupManager runs under mono, and then the copy must exit.
 */
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace ZalvaRa.CSharp.Tests
{
    public class SetupManagerTests
    {
        [Fact]
        public void StopDataServiceEndsTheRunningDataService()
        {
            // An idle process that carries the data service's name (a copy of sleep), as the stand-in does.
            string folder = Path.Combine(Path.GetTempPath(), "zalvara-" + Guid.NewGuid().ToString("N"));
            string service = Path.Combine(folder, "JALRAREN.ZipStream.DataService.exe");
            Directory.CreateDirectory(folder);
            File.Copy(File.Exists("/bin/sleep") ? "/bin/sleep" : "/usr/bin/sleep", service);
            // The argument 300 keeps sleep alive for five minutes, longer than both waits below,
            // so sleep finishing on its own cannot pass the assertion.
            var running = Process.Start(new ProcessStartInfo(service, "300") { UseShellExecute = false });
            try
            {
                string setupManager = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JALRAREN.ZipStream.SetupManager.exe");
                Process.Start(new ProcessStartInfo("mono", $"\"{setupManager}\" STOPDATASERVICE") { UseShellExecute = false }).WaitForExit(60000);
                Assert.True(running.WaitForExit(10000));
            }
            finally
            {
                // Kills the copy only if it is still running, so a failed assertion leaves no
                // process holding the folder that is deleted next.
                if (!running.HasExited) running.Kill();
                Directory.Delete(folder, true);
            }
        }
    }
}
