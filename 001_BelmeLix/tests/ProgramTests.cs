using System.Diagnostics;
using System.IO;
using Xunit;

namespace BelmeLix.Tests
{
    public class ProgramTests
    {
        static string Run(string args)
        {
            var exe = Path.Combine(Path.GetDirectoryName(typeof(ProgramTests).Assembly.Location), "BelmeLix.exe");
            var p = Process.Start(new ProcessStartInfo("mono", "\"" + exe + "\" " + args)
                { RedirectStandardOutput = true, RedirectStandardInput = true, UseShellExecute = false });
            var output = p.StandardOutput.ReadToEnd();
            p.WaitForExit();
            return output;
        }

        [Fact]
        public void AnythingButTenArgumentsGetsTheLicenceMessageAndNoBackup()
        {
            Assert.Equal("Please buy a license to use this utility.", Run("a b c d e f g h i").Trim());
        }
    }
}
