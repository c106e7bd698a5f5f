using System;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Linq;
using Amazon.S3;
using Xunit;

namespace BelmeLix.Tests
{
    /// <summary>
    /// The stand-ins the backup needs, each from its start script: the Kerberos realm, a SQL server serving a data
    /// folder that holds the store Shop (with the login sa, password "secret"), and S3. They stop with the tests.
    /// </summary>
    public sealed class Servers : IDisposable
    {
        public static readonly string Root = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(typeof(Servers).Assembly.Location), "../../../../.."));
        public readonly string Data = Path.Combine(Path.GetTempPath(), "belmelix-" + Guid.NewGuid());
        readonly Process realm, sql, s3;

        public Servers()
        {
            Directory.CreateDirectory(Data);
            File.WriteAllText(Path.Combine(Data, "Shop.xml"), "<Store><Products Name=\"Rice\" /></Store>");
            ProgramTests.Shell("rm -f stubs/Kerberos/realm/ccache");
            Environment.SetEnvironmentVariable("MSSQL_SA_PASSWORD", "secret");
            realm = Start("Kerberos/start 18788 14331");
            Wait("kvno MSSQLSvc/localhost:14331");  // the user's ticket for the SQL server, which the offline run uses
            sql = Start("TdsServer/start 14331 " + Data);
            s3 = Start("S3/start 15051");
            Wait("(echo > /dev/tcp/127.0.0.1/14331) && curl -s -o /dev/null http://127.0.0.1:15051/");
        }

        static Process Start(string script) => Process.Start("bash", "-c \"exec " + Root + "/stubs/" + script + " >/dev/null 2>&1\"");

        static void Wait(string ready) => ProgramTests.Shell("for i in $(seq 150); do . stubs/Kerberos/realm/env && " + ready + " && break; sleep 0.2; done >/dev/null 2>&1");

        public void Dispose()
        {
            ProgramTests.Shell("kill " + sql.Id + " " + s3.Id + " " + realm.Id);
            Directory.Delete(Data, true);
        }
    }

    public class ProgramTests : IClassFixture<Servers>, IDisposable
    {
        readonly Servers servers;
        readonly string disk = Path.Combine(Path.GetTempPath(), "belmelix-disk-" + Guid.NewGuid());

        public ProgramTests(Servers servers) => this.servers = servers;

        public void Dispose()
        {
            if (Directory.Exists(disk)) Directory.Delete(disk, true);
        }

        /// <summary>Runs a bash script from the repository's root; offline, in a network namespace of its own, where no route is.</summary>
        internal static string Shell(string script, bool offline = false)
        {
            var file = Path.GetTempFileName();
            File.WriteAllText(file, script);
            var p = Process.Start(new ProcessStartInfo(offline ? "unshare" : "bash", (offline ? "-n bash " : "") + file)
                { RedirectStandardOutput = true, RedirectStandardInput = true, UseShellExecute = false, WorkingDirectory = Servers.Root });
            var output = p.StandardOutput.ReadToEnd();
            p.WaitForExit();
            File.Delete(file);
            return output;
        }

        /// <summary>
        /// Runs BelmeLix.exe as a user does, with the realm's ticket (or the ticket cache that ticketCache names) and the
        /// S3 setting. Offline, the SQL server it backs up from runs in its network namespace too, and the ticket for it is
        /// the one the fixture took.
        /// </summary>
        string Run(string args, bool offline = false, string ticketCache = null)
        {
            var exe = Path.Combine(Path.GetDirectoryName(typeof(ProgramTests).Assembly.Location), "BelmeLix.exe");
            var run = ". stubs/Kerberos/realm/env; " + (ticketCache == null ? "" : "KRB5CCNAME=" + ticketCache + " ")
                + "AWS_ENDPOINT_URL_S3=http://127.0.0.1:15051 mono '" + exe + "' " + args + " </dev/null";
            if (offline)
                run = "ip link set lo up; stubs/TdsServer/start 14331 " + servers.Data + " >/dev/null 2>&1 & s=$!\n"
                    + "until (echo > /dev/tcp/127.0.0.1/14331) 2>/dev/null; do sleep 0.1; done\n" + run + "\nkill $s";
            return Shell(run, offline);
        }

        /// <summary>The arguments; no login (integrated security) unless one is given, the folder disk unless one is given.</summary>
        string Args(string onlySave, string login = "'' ''", string folder = null) => (folder ?? disk) + " Shop localhost,14331 " + login + " 'Acme Co.' " + onlySave + " YOUR_AWS_ACCESS_KEY_ID YOUR_AWS_SECRET_ACCESS_KEY ap-southeast-1";

        static string Gunzip(Stream s)
        {
            using (var reader = new StreamReader(new GZipStream(s, CompressionMode.Decompress))) return reader.ReadToEnd();
        }

        [Fact]
        public void AnythingButTenArgumentsGetsTheLicenceMessageAndNoBackup()
        {
            Assert.Equal("Please buy a license to use this utility.", Run("a b c d e f g h i").Trim());
        }

        [Fact]
        public void OnlySaveLeavesTheServersBackupOfTheStoreAtThePath()
        {
            var output = Run(Args("True"));
            var bak = Directory.GetFiles(disk).Single();
            Assert.Matches(@"/Acme_Co__db_\d+_\d+_\d+_\d+_\d+_\d+\.bak$", bak);
            Assert.Equal(File.ReadAllText(Path.Combine(servers.Data, "Shop.xml")), File.ReadAllText(bak));
            Assert.Contains("Backup completed successfully", output);
        }

        [Fact]
        public void AGivenSqlServerLoginBacksUpWithoutATicket()
        {
            var output = Run(Args("True", "sa secret"), ticketCache: "FILE:" + disk + "-no-ticket");
            Assert.Contains("Backup completed successfully", output);
            Assert.Equal(File.ReadAllText(Path.Combine(servers.Data, "Shop.xml")), File.ReadAllText(Directory.GetFiles(disk).Single()));
        }

        [Fact]
        public void OnlineTheCompressedBackupGoesToTheBucketUnderTheDaysKeyAndNothingStaysOnDisk()
        {
            var output = Run(Args("false"));
            Assert.Contains("Backup completed successfully", output);
            Assert.Empty(Directory.GetFiles(disk));
            var key = DateTime.Now.ToString("d_M_yyyy") + "-pm/Acme_Co_";
            using (var s3 = new AmazonS3Client("key", "secret", new AmazonS3Config { ServiceURL = "http://127.0.0.1:15051", ForcePathStyle = true }))
            using (var body = s3.GetObjectAsync("businessmanagementbackup", key).Result)
                Assert.Equal(File.ReadAllText(Path.Combine(servers.Data, "Shop.xml")), Gunzip(body.ResponseStream));
        }

        [Fact]
        public void AFolderWithBakInItsNameTakesTheCompressedBackup()
        {
            var folder = Path.Combine(disk, "Shop.bak");
            Assert.Contains("No internet connection", Run(Args("false", folder: folder), offline: true));
            Assert.EndsWith(".zip", Directory.GetFiles(folder).Single());
        }

        [Fact]
        public void OfflineOnlyTheCompressedBackupStays()
        {
            var output = Run(Args("false"), offline: true);
            Assert.Contains("No internet connection", output);
            var zip = Directory.GetFiles(disk).Single();
            Assert.EndsWith(".zip", zip);
            using (var file = File.OpenRead(zip))
                Assert.Equal(File.ReadAllText(Path.Combine(servers.Data, "Shop.xml")), Gunzip(file));
        }
    }
}
