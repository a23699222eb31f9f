using System;
using System.IO;
using PELTENOR.LegacyCOM.Interop.QWCOMSrv60;
using PELTENOR.LegacyCOM.Interop.QWLicense60;
using Xunit;

namespace PELTENOR.LegacyCOM.Interop.Tests
{
    /// <summary>The licence wrapper against the refusing licence client, and the device/file I/O wrapper.</summary>
    public sealed class LicenseAndComSrvTests : IDisposable
    {
        private readonly string _dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "qw-lic-" + Guid.NewGuid().ToString("N"))).FullName;

        public void Dispose() => Directory.Delete(_dir, true);

        [Fact]
        public void LicenseWrapper_RefusedLicence_LeavesSharedConfigAsItWas()
        {
            Environment.SetEnvironmentVariable("QW_CONFIG_DIR", _dir);
            var shared = Path.Combine(_dir, "QW6", "QW6SHARED.IQW");
            Directory.CreateDirectory(Path.GetDirectoryName(shared));
            File.WriteAllText(shared, "[SYSTEM]\r\nSHAREDPATH=" + _dir + "\r\nDATAPATH=" + _dir + "\r\n");
            var license = new QWlicense60.License { ProductName = "QW6", ProductID = "600", DemoDays = 30 };
            license.CheckForLicenseFile(Path.Combine(_dir, "QW6.LIC"));
            license.Connect();

            Assert.False(license.Connected);
            Assert.False(new LicenseWrapper(license).DownloadConfigFromLicenseServer(false));
            Assert.Equal("[SYSTEM]\r\nSHAREDPATH=" + _dir + "\r\nDATAPATH=" + _dir + "\r\n", File.ReadAllText(shared));
        }

        [Fact]
        public void ComSrv_WritesThenReadsAFile()
        {
            var file = Path.Combine(_dir, "value.txt");
            using var comSrv = new QWCOMSrvClassWrapper();

            Assert.True(comSrv.TryWriteToOutputFile(file, " 12.5\r\n"));
            Assert.True(comSrv.TryReadFromInputFile(file, out var value));
            Assert.Equal("12.5", value);
        }

        [Fact]
        public void ComSrv_DeviceUriIsRefused()
        {
            using var comSrv = new QWCOMSrvClassWrapper();

            Assert.False(comSrv.TryReadFromInputFile("DDE:Excel|Sheet1!R1C1", out var value));
            Assert.Equal("", value);
        }
    }
}
