// Tests of the JallaTro library's rules: encryption, JSON of static members, app folders, table filling.
using System;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Threading;
using JallaTro;
using JallaTro.JsonHelper;
using Newtonsoft.Json;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace JallaTro.Tests
{
    /// <summary>
    /// The properties are static, so saving and loading must reach them through the type, and their
    /// values persist across the tests of a run.
    /// </summary>
    public class StaticSettings
    {
        [JsonProperty] public static string Server { get; set; }
        [JsonProperty] public static string Password { get; set; }
    }

    /// <summary>
    /// These tests change process-wide state (current directory, static properties, shared folder
    /// settings, a server process); the assembly attribute above turns off parallel runs so they
    /// cannot overlap.
    /// </summary>
    public class JallaTroTests
    {
        [Fact]
        public void EncryptedTextDecryptsOnlyWithItsPassphrase()
        {
            string cipher = EncryptXml.EncryptText("s3cret pwd", "pass-1");
            Assert.Equal("s3cret pwd", EncryptXml.DecryptText(cipher, "pass-1"));
            // ThrowsAny passes for CryptographicException or any subclass, whichever one the wrong
            // passphrase makes decryption raise.
            Assert.ThrowsAny<CryptographicException>(() => EncryptXml.DecryptText(cipher, "pass-2"));
        }

        [Fact]
        public void StaticJsonPropertiesRoundTrip()
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".json");
            StaticSettings.Server = "SRV1";
            StaticSettings.Password = "enc";
            SharedJsonSerializerUtility.SaveToJson(file, new StaticSettings());
            // Cleared before loading, so the asserted values can only come from the file.
            StaticSettings.Server = null;
            StaticSettings.Password = null;
            SharedJsonSerializerUtility.LoadFromJson<StaticSettings>(file);
            // Deleted before the asserts, so a failing assert leaves no file behind.
            File.Delete(file);
            Assert.Equal("SRV1", StaticSettings.Server);
            Assert.Equal("enc", StaticSettings.Password);
        }

        [Fact]
        public void FoldersAreMadeAbsoluteAndCreated()
        {
            string oldDir = Environment.CurrentDirectory;
            string temp = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName;
            try
            {
                // The StartsWith check expects the given app folder to be resolved against this
                // fresh current directory, so the created folders land under temp and are deleted
                // with it.
                Environment.CurrentDirectory = temp;
                TorsatraSharedData.InitializeFoldersAndConfigDb("Test", @"D:\Fictitious\App");
                Assert.StartsWith(temp, TorsatraSharedData.MainAppFolder);
                foreach (string folder in new[] { TorsatraSharedData.ConfigFilesFolder, TorsatraSharedData.RdlFilesFolder, TorsatraSharedData.GridSmartViewsBackupFolder, TorsatraSharedData.TrialAddOnsFolder })
                    Assert.True(Directory.Exists(folder), folder);
                // Joined with a literal backslash; the single-file check proves the file landed
                // inside the new, otherwise empty RDL folder.
                File.WriteAllText(TorsatraSharedData.RdlFilesFolder + @"\a.rdl", "x");
                Assert.Single(Directory.GetFiles(TorsatraSharedData.RdlFilesFolder));
            }
            finally
            {
                // Restored first, so the temp folder is no longer the current directory when it is
                // deleted.
                Environment.CurrentDirectory = oldDir;
                Directory.Delete(temp, true);
            }
        }

        [Fact]
        public void FillClearsTheTableOnlyWhenAsked()
        {
            string root = Path.GetDirectoryName(new Uri(typeof(JallaTroTests).Assembly.CodeBase).LocalPath);
            while (!File.Exists(Path.Combine(root, "stubs", "sqlserver", "tds_server.py"))) root = Path.GetDirectoryName(root);
            string stub = Path.Combine(root, "stubs", "sqlserver");
            string data = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            // Port 0 makes the system pick a free loopback port, which is released so the Python
            // server can bind it.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            Python(Path.Combine(stub, "create_db.py") + " " + data + " TESTDB --sample").WaitForExit();
            Process server = Python(Path.Combine(stub, "tds_server.py") + " --port " + port + " --data " + data + " --password pw");
            try
            {
                string cs = "Data Source=127.0.0.1," + port + ";Initial Catalog=TESTDB;User ID=SYSADM;Password=pw;Connect Timeout=5";
                // Polls at most 50 times, 200 ms apart (10 seconds), then goes on regardless,
                // leaving a dead server to the 5-second connect timeout.
                for (int i = 0; i < 50 && !Accepts(port); i++) Thread.Sleep(200);
                var dt = new DataTable();
                var command = new SqlCommand("SELECT ID FROM PART");
                SqlScriptsExecutor.GenericTableFillerSql(dt, command, cs, true);
                int rows = dt.Rows.Count;
                // Clearing makes a refill replace the rows: 3 rows stay 3, then the fill without
                // clearing appends to 6.
                SqlScriptsExecutor.GenericTableFillerSql(dt, command, cs, true);
                Assert.Equal(rows, dt.Rows.Count);
                SqlScriptsExecutor.GenericTableFillerSql(dt, command, cs, false);
                Assert.Equal(2 * rows, dt.Rows.Count);
                // Without rows, 2 * 0 equals 0 and both count checks would pass trivially.
                Assert.True(rows > 0);
            }
            finally
            {
                server.Kill();
                Directory.Delete(data, true);
            }
        }

        private static Process Python(string args)
        {
            return Process.Start(new ProcessStartInfo("python3", args) { UseShellExecute = false });
        }

        private static bool Accepts(int port)
        {
            try
            {
                // A completed connect means the server listens; only SocketException counts as not
                // yet, and other exceptions propagate.
                using (var client = new TcpClient()) client.Connect(IPAddress.Loopback, port);
                return true;
            }
            catch (SocketException)
            {
                return false;
            }
        }
    }
}
