// Starts and stops the local stand-ins for the cloud storage services (the npm packages of
// stubs/cloud-servers): s3rver for the S3-compatible services, azurite's Blob service for Azure Blob.
// Compiled into the tests and the examples by a link; it is no part of the App assembly.
using System;
using System.Diagnostics;
using System.IO;
using System.Text.RegularExpressions;
using System.Threading;

namespace CloudServers
{
    /// <summary>
    /// One stand-in server process listening on a free 127.0.0.1 port, with its data in a temporary
    /// folder; Dispose stops it and removes the folder.
    /// </summary>
    public sealed class CloudServer : IDisposable
    {
        /// <summary>
        /// Azurite's well-known development account.
        /// </summary>
        public const string AzureAccount = "devstoreaccount1";

        /// <summary>
        /// Azurite's well-known development account key.
        /// </summary>
        public const string AzureKey = "Eby8vdM02xNOcqFlqUwJPLlmEtlCDXJ1OUzFT50uSRZ6IFsuFq2UVErCz4I6tq/K1SZFPTOtr/KBHBeksoGMGw==";

        /// <summary>
        /// s3rver's default access key id and secret key.
        /// </summary>
        public const string S3Key = "S3RVER";

        private readonly Process process;

        private CloudServer(Process process, string folder, int port)
        {
            this.process = process;
            Folder = folder;
            Port = port;
        }

        /// <summary>
        /// The port the server listens on.
        /// </summary>
        public int Port { get; private set; }

        /// <summary>
        /// The temporary folder that holds the server's data.
        /// </summary>
        public string Folder { get; private set; }

        /// <summary>
        /// Starts s3rver on a free loopback port (plain http). Node's legacy OpenSSL provider is on
        /// because s3rver encrypts its listing continuation tokens with DES.
        /// </summary>
        public static CloudServer StartS3()
        {
            string folder = NewFolder();
            return Start("--openssl-legacy-provider", "s3rver/bin/s3rver.js", "-d \"" + folder + "\" -a 127.0.0.1 -p 0 --silent", folder, @"listening on 127\.0\.0\.1:(\d+)");
        }

        /// <summary>
        /// Starts azurite's Blob service in memory on a free loopback port, serving https with a
        /// self-signed certificate made by openssl for devstoreaccount1.blob.localhost.
        /// </summary>
        public static CloudServer StartAzurite()
        {
            string folder = NewFolder();
            Run("openssl", "req -x509 -newkey rsa:2048 -nodes -days 2 -keyout key.pem -out cert.pem -subj /CN=" + AzureAccount + ".blob.localhost -addext subjectAltName=DNS:" + AzureAccount + ".blob.localhost", folder);
            return Start("", "azurite/dist/src/blob/main.js", "--blobHost 127.0.0.1 --blobPort 0 --inMemoryPersistence --silent --loose --skipApiVersionCheck --disableTelemetry --cert cert.pem --key key.pem", folder, @"listens on https://127\.0\.0\.1:(\d+)");
        }

        /// <summary>
        /// Stops the server and removes its folder.
        /// </summary>
        public void Dispose()
        {
            try
            {
                if (!process.HasExited)
                {
                    process.Kill();
                }
                process.WaitForExit(10000);
            }
            catch (InvalidOperationException)
            {
            }
            try
            {
                Directory.Delete(Folder, true);
            }
            catch (IOException)
            {
            }
        }

        private static string NewFolder()
        {
            string folder = Path.Combine(Path.GetTempPath(), "cloud-server-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            return folder;
        }

        private static string ModulesFolder()
        {
            foreach (string start in new[] { AppDomain.CurrentDomain.BaseDirectory, Environment.CurrentDirectory })
            {
                for (DirectoryInfo dir = new DirectoryInfo(start); dir != null; dir = dir.Parent)
                {
                    string modules = Path.Combine(dir.FullName, "stubs", "cloud-servers", "node_modules");
                    if (Directory.Exists(modules))
                    {
                        return modules;
                    }
                }
            }
            throw new InvalidOperationException("stubs/cloud-servers/node_modules not found: run `npm ci` in stubs/cloud-servers.");
        }

        private static void Run(string file, string arguments, string folder)
        {
            ProcessStartInfo info = new ProcessStartInfo(file, arguments) { WorkingDirectory = folder, UseShellExecute = false, RedirectStandardError = true, RedirectStandardOutput = true };
            using (Process run = Process.Start(info))
            {
                run.StandardOutput.ReadToEnd();
                string error = run.StandardError.ReadToEnd();
                run.WaitForExit();
                if (run.ExitCode != 0)
                {
                    throw new InvalidOperationException(file + " failed: " + error);
                }
            }
        }

        private static CloudServer Start(string nodeFlags, string script, string arguments, string folder, string listening)
        {
            string modules = ModulesFolder();
            string preload = " --require \"" + Path.Combine(Path.GetDirectoryName(modules), "content-length-204.js") + "\" ";
            ProcessStartInfo info = new ProcessStartInfo("node", nodeFlags + preload + "\"" + Path.Combine(modules, script) + "\" " + arguments) { WorkingDirectory = folder, UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            Process process = Process.Start(info);
            int port = 0;
            ManualResetEvent ready = new ManualResetEvent(false);
            DataReceivedEventHandler onLine = (sender, e) =>
            {
                Match match = e.Data == null ? Match.Empty : Regex.Match(e.Data, listening);
                if (match.Success)
                {
                    port = int.Parse(match.Groups[1].Value);
                    ready.Set();
                }
            };
            process.OutputDataReceived += onLine;
            process.ErrorDataReceived += onLine;
            process.BeginOutputReadLine();
            process.BeginErrorReadLine();
            CloudServer server = new CloudServer(process, folder, 0);
            if (!ready.WaitOne(60000))
            {
                server.Dispose();
                throw new InvalidOperationException("node " + script + " did not start listening.");
            }
            server.Port = port;
            return server;
        }
    }
}
