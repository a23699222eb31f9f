using System;

namespace PELTENOR.Shared
{
    public static class SecurityUtils
    {
        /// <summary>
        /// "COMPUTER\user"; a blank part is taken from this machine and the current user.
        /// </summary>
        public static string GetQualifiedUserName(string computerName = null, string userName = null)
        {
            if (string.IsNullOrWhiteSpace(computerName))
                computerName = Environment.MachineName;
            if (string.IsNullOrWhiteSpace(userName))
                userName = Environment.UserName;

            return computerName + @"\" + userName;
        }
    }
}
