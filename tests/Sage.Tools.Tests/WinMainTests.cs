/*
 * Runs the tool's WinMain in a child mono process and checks the POST it sends. The body is one
 * ProductInstallation document holding the activation file's registration name and number and the
 * product manifest's suites. The child's http_proxy points at a local TcpListener, and ReceiveOne
 * answers its request as the server would. SetUp points the machine's System Directory at a fresh
 * temporary folder and keeps the previous value and manifest bytes; TearDown restores both and
 * deletes the folder. A second test checks that creating DataCollectionService without an
 * activation file fails with a message.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Xml;
using Microsoft.Win32;
using NUnit.Framework;
using Sage.Services;

namespace Sage.Tools.Tests
{
    [TestFixture]
    public class WinMainTests
    {
        private string _systemDirectory;
        private object _systemDirectoryBefore;
        private byte[] _manifestBefore;

        // The user's System Directory and product manifest are put back after each test.
        [SetUp]
        public void SetUp()
        {
            // A new GUID per test keeps runs from sharing a folder. WinInst is created because the
            // activation file is written inside it.
            _systemDirectory = Path.Combine(Path.GetTempPath(), "SageToolsTest" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(_systemDirectory, "WinInst"));
            // Null records that no manifest file existed, so TearDown deletes the one the test
            // wrote instead of restoring bytes.
            _manifestBefore = File.Exists(ProductManifest.GetFileName()) ? File.ReadAllBytes(ProductManifest.GetFileName()) : null;
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"Software\Solvinor\General"))
            {
                // Kept before overwriting, so TearDown can put the earlier value back or delete
                // the value when there was none.
                _systemDirectoryBefore = key.GetValue("System Directory");
                key.SetValue("System Directory", _systemDirectory);
            }
        }

        [TearDown]
        public void TearDown()
        {
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"Software\Solvinor\General"))
            {
                if (_systemDirectoryBefore == null)
                    key.DeleteValue("System Directory", false);
                else
                    key.SetValue("System Directory", _systemDirectoryBefore);
            }
            Directory.Delete(_systemDirectory, true);
            if (_manifestBefore == null)
                File.Delete(ProductManifest.GetFileName());
            else
                File.WriteAllBytes(ProductManifest.GetFileName(), _manifestBefore);
        }

        private void WriteActivation()
        {
            // The ampersand is escaped in the XML, so the registration name read back contains a
            // plain &.
            File.WriteAllText(Path.Combine(_systemDirectory, "WinInst/AccActivation.xml"),
                "<Activation><Configuration><RegistrationName>Smith &amp; Co</RegistrationName><ClientNumber>40417</ClientNumber></Configuration></Activation>");
        }

        private static void WriteManifest()
        {
            // Clears ProductManifest.testing before saving, so this save, and GetFileName in
            // TearDown, run with the flag off.
            ProductManifest.testing = false;
            ProductManifest manifest = new ProductManifest();
            Suite suite = new Suite();
            suite.Name = "Accounting";
            suite.Version = "7.0";
            manifest.Suites.Add(suite);
            manifest.Save();
            manifest.Dispose();
        }

        // Answers one request as the web server (through the proxy setting) and returns its body.
        private static string ReceiveOne(TcpListener listener, out string requestLine)
        {
            using (TcpClient client = listener.AcceptTcpClient())
            {
                NetworkStream stream = client.GetStream();
                StringBuilder head = new StringBuilder();
                // The header is read one byte at a time up to the blank line, so no body byte is
                // consumed early. Each byte is taken as one character, which suits an ASCII
                // header.
                while (!head.ToString().EndsWith("\r\n\r\n"))
                    head.Append((char)stream.ReadByte());
                string headers = head.ToString();
                // The request line is the text before the first CRLF. Through a proxy it carries
                // the full target address, not only a path.
                requestLine = headers.Substring(0, headers.IndexOf("\r\n"));
                int length = 0;
                foreach (string line in headers.Split(new string[] { "\r\n" }, StringSplitOptions.RemoveEmptyEntries))
                {
                    if (line.StartsWith("Content-Length:", StringComparison.OrdinalIgnoreCase))
                        length = int.Parse(line.Substring(15).Trim());
                    if (line.StartsWith("Expect: 100-continue", StringComparison.OrdinalIgnoreCase))
                        stream.Write(Encoding.ASCII.GetBytes("HTTP/1.1 100 Continue\r\n\r\n"), 0, 25);
                }
                byte[] body = new byte[length];
                int read = 0;
                // Read may return fewer bytes than requested, so the loop runs until all
                // Content-Length bytes have arrived.
                while (read < length)
                    read += stream.Read(body, read, length - read);
                // An empty 200 reply with Connection: close ends the exchange, so the child's
                // request completes.
                byte[] ok = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK\r\nContent-Length: 0\r\nConnection: close\r\n\r\n");
                stream.Write(ok, 0, ok.Length);
                return Encoding.UTF8.GetString(body);
            }
        }

        [Test]
        public void MainPostsRegistrationAndManifest()
        {
            WriteActivation();
            WriteManifest();
            // Port 0 lets the system choose a free port, which is then read back from
            // LocalEndpoint.
            TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;

            ProcessStartInfo start = new ProcessStartInfo("mono", "\"" + typeof(WinMain).Assembly.Location + "\"");
            start.UseShellExecute = false;
            start.EnvironmentVariables["http_proxy"] = "http://127.0.0.1:" + port;
            // An empty no_proxy keeps an inherited setting from sending the request past the
            // listener.
            start.EnvironmentVariables["no_proxy"] = "";
            Process process = Process.Start(start);

            // Polls up to 600 times at 100 ms intervals, about a minute, for the child to connect.
            for (int wait = 0; wait < 600 && !listener.Pending(); wait++)
                Thread.Sleep(100);
            Assert.IsTrue(listener.Pending(), "no POST arrived");
            string requestLine;
            string body = ReceiveOne(listener, out requestLine);
            // The child gets up to 30 seconds to exit after the reply, and the outcome of that
            // wait is not checked.
            process.WaitForExit(30000);
            listener.Stop();

            Assert.AreEqual("POST http://productinstall.example:8080/default.aspx HTTP/1.1", requestLine);
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(body);
            Assert.AreEqual("Smith & Co", doc.SelectSingleNode("/ProductInstallation/Registration/@name").Value);
            Assert.AreEqual("40417", doc.SelectSingleNode("/ProductInstallation/Registration/@number").Value);
            Assert.AreEqual("Accounting", doc.SelectSingleNode("/ProductInstallation/ProductManifest/Suites/Suite/@Name").Value);
        }

        [Test]
        public void MissingActivationFileIsReported()
        {
            WriteManifest();
            // The type is looked up by name and created with nonPublic set to true, so a
            // non-public constructor is accepted. The constructor's exception arrives wrapped in
            // TargetInvocationException.
            Type service = typeof(WinMain).Assembly.GetType("Sage.Tools.DataCollectionService");
            TargetInvocationException error = Assert.Throws<TargetInvocationException>(() => Activator.CreateInstance(service, true));
            Assert.AreEqual("Sage Solvinor Install activation file not found.", error.InnerException.Message);
        }
    }
}
