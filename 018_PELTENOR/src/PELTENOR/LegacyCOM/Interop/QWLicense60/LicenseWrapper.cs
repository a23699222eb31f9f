/*
 * Asks a license server for shared settings, parses the reply into a shared path and a default
 * data folder, and writes the accepted values into the local SharedConfig. The reply must be
 * "QUERYCONFIG," followed by the two values separated by a tab. Any other shape, or an unset
 * server IP or port, ends the call with false before the local configuration is loaded. Each
 * candidate value is dropped when it is empty, names a missing directory or already equals the
 * local value. When prompting is on, it is also dropped when the user declines its message box.
 */
using QWAppConfig60;

using QWlicense60;

using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using static PELTENOR.LegacyCOM.Interop.LegacyCOMUtils;

namespace PELTENOR.LegacyCOM.Interop.QWLicense60
{
    public class LicenseWrapper
    {
        private static readonly QW.Logging.QWLogger _logger = new(typeof(LicenseWrapper));
        private License _license;

        public LicenseWrapper(License license)
        {
            // Failing here means every instance starts with a license object to query.
            _license = license ?? throw new ArgumentNullException(nameof(license), "License cannot be null");

        }

        public bool DownloadConfigFromLicenseServer(bool promptForUpdate = true)
        {
            _logger.LogInfo("[{name}], Downloading configuration from license server.", _N());

            if (_license == null)
            {
                _logger.LogError("[{name}], License is null, cannot download configuration.", _N());
                return false;
            }

            if (string.IsNullOrEmpty(_license.ServerIP) || string.IsNullOrEmpty(_license.ServerPort))
            {
                _logger.LogDebug("[{name}], License server IP or port is not set, cannot download configuration.", _N());
                return false;
            }

            var result = _license.QueryConfig("600");
            if (string.IsNullOrEmpty(result))
            {
                _logger.LogDebug("[{name}], No configuration data received from license server.", _N());
                return false;
            }

            // For a reply such as "QueryConfig,\\server\share\tD:\Data", data[0] is "QueryConfig",
            // which passes the command check after ToUpper, and data[1] holds both values.
            var data = result.Split(new[] { ',' });
            if (data.Length < 2)
            {
                _logger.LogError("[{name}], Invalid configuration data format received from license server.", _N());
                return false;
            }

            if (string.IsNullOrEmpty(data[0]) || data[0].ToUpper() != "QUERYCONFIG")
            {
                _logger.LogError("[{name}], Invalid command received from license server: {command}", _N(), data[0]);
                return false;
            }

            // Splitting that example on the tab gives sharedPath "\\server\share" and dataFolder
            // "D:\Data"; any further tab-separated fields are ignored.
            var values = data[1].Split(new[] { '\t' });

            if (values.Length < 2)
            {
                _logger.LogError("[{name}], Invalid data format received from license server: {data}", _N(), result);
                return false;
            }

            var sharedPath = values[0];
            var dataFolder = values[1];

            var config = new SharedConfig();
            config.ProductName = "QW6";
            config.Load();

            // An empty string from here on means "leave unchanged"; the comparison with the saved
            // value ignores case, so a reply that differs only in letter case is not offered.
            if (string.IsNullOrEmpty(sharedPath) || !Directory.Exists(sharedPath) || config.SharedPath.Equals(sharedPath, StringComparison.OrdinalIgnoreCase))
                sharedPath = string.Empty;

            if (string.IsNullOrEmpty(dataFolder) || !Directory.Exists(dataFolder) || config.DefaultDataPath.Equals(dataFolder, StringComparison.OrdinalIgnoreCase))
                dataFolder = string.Empty;

            if (promptForUpdate)
            {
                // Each remaining value gets its own Yes/No question and answering No clears it; if
                // both end up empty the method returns false without saving.
                if (!string.IsNullOrEmpty(sharedPath) && MessageBox.Show("The License Server provides the following Shared Configuration setting" + Environment.NewLine + Environment.NewLine
                    + "Shared value:" + Environment.NewLine + sharedPath + Environment.NewLine + Environment.NewLine
                    + "Your value:" + Environment.NewLine + config.SharedPath + Environment.NewLine + Environment.NewLine
                    + "Do you want to update your Shared Configuration?", "Update Shared Configuration?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
                    sharedPath = string.Empty;

                if (!string.IsNullOrEmpty(dataFolder) && MessageBox.Show("The License Server provides the following Default Data Folder setting" + Environment.NewLine + Environment.NewLine
                    + "Shared value:" + Environment.NewLine + dataFolder + Environment.NewLine + Environment.NewLine
                    + "Your value:" + Environment.NewLine + config.DefaultDataPath + Environment.NewLine + Environment.NewLine
                    + "Do you want to update your Default Data Folder?", "Update Default Data Folder?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
                    dataFolder = string.Empty;

                if (string.IsNullOrEmpty(sharedPath) && string.IsNullOrEmpty(dataFolder))
                {
                    _logger.LogDebug("[{name}], No updates to Shared Configuration or Default Data Folder.", _N());
                    return false;
                }
            }

            bool updated = false;
            if (!string.IsNullOrEmpty(sharedPath))
            {
                _logger.LogInfo("[{name}], Updating Shared Configuration to: {sharedPath}", _N(), sharedPath);
                config.SharedPath = sharedPath;
                updated = true;
            }

            if (!string.IsNullOrEmpty(dataFolder))
            {
                _logger.LogInfo("[{name}], Updating Default Data Folder to: {dataPath}", _N(), dataFolder);
                config.DefaultDataPath = dataFolder;
            }

            // Without prompting this also runs when both values were cleared, and then nothing on
            // config has been changed.
            config.Save();

            return updated;
        }
    }

}
