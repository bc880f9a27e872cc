using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace GarroVik.ConfigToolClient.Tests
{
    /// <summary>
    /// ClsClientHandler.Execute on the paths that need no pipe: no ConfigTool.exe and no server are
    /// present here.
    /// </summary>
    public class ClientHandlerTests
    {
        static readonly string sBinDir = Path.GetDirectoryName(typeof(ClientHandlerTests).Assembly.Location);

        [Fact]
        public void HelpReturnsOK()
        {
            Assert.Equal(EnumCommunicationErrors.OK, new ClsClientHandler().Execute("/help"));
        }

        [Theory]
        [InlineData("", EnumCommunicationErrors.USER_CANCEL)]
        [InlineData("/x= /exitctserver", EnumCommunicationErrors.OK)]
        [InlineData("/errorcodes", EnumCommunicationErrors.FILE_NOT_FOUND_ERROR)]
        [InlineData("/startctserver", EnumCommunicationErrors.FILE_NOT_FOUND_ERROR)]
        [InlineData("/restartctserver", EnumCommunicationErrors.FILE_NOT_FOUND_ERROR)]
        [InlineData("/EXITCTSERVER", EnumCommunicationErrors.SERVER_NOT_RUNNING_ERROR)]
        [InlineData("/importparameterfile=\"c:\\a b.xml\" /port=COM1", EnumCommunicationErrors.FILE_NOT_FOUND_ERROR)]
        public void ExecuteWithoutConfigToolOrServer(string sCommandLine, EnumCommunicationErrors oExpected)
        {
            Assert.Equal(oExpected, new ClsClientHandler().Execute(sCommandLine));
        }

        [Fact]
        public void ErrorCodesReturnsConfigToolsExitCode()
        {
            string sDir = Path.Combine(Path.GetTempPath(), "ctclient_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(sDir);
            try
            {
                // ConfigTool itself is not in this repository: a script exits with the code it would give.
                string sConfigTool = Path.Combine(sDir, "ConfigTool.exe");
                File.WriteAllText(sConfigTool, "#!/bin/sh\n[ \"$1\" = /errorcodes ] && exit 7\nexit 3\n");
                Process.Start("chmod", "+x \"" + sConfigTool + "\"").WaitForExit();
                Assert.Equal((EnumCommunicationErrors)7, new ClsClientHandler(sDir).Execute(new[] { "/errorcodes" }));
            }
            finally
            {
                Directory.Delete(sDir, true);
            }
        }

        [Theory]
        [InlineData("/help", 0)]
        [InlineData("/exitctserver", 55)]
        public void ConfigToolClientExeExitsWithTheResult(string sArguments, int iExpected)
        {
            ProcessStartInfo psi = new ProcessStartInfo("mono", "\"" + Path.Combine(sBinDir, "ConfigToolClient.exe") + "\" " + sArguments)
            {
                UseShellExecute = false,
                RedirectStandardOutput = true
            };
            using (Process p = Process.Start(psi))
            {
                p.StandardOutput.ReadToEnd();
                Assert.True(p.WaitForExit(60000));
                Assert.Equal(iExpected, p.ExitCode);
            }
        }
    }
}
