using System;
using System.IO;

namespace PELTENOR.Data.Utils
{
    /// <summary>
    /// Extensions handling general file i/o
    /// </summary>
    public static class IOExtensions
    {

        #region IsUcnPathLocalToServer
        /// <summary>
        /// Checks to see if the path is met by a local fixed drive. A UNC path
        /// usually signifies being accessed remotely. However a UNC path could also
        /// be used to access the server itself if the server volume has been shared.
        /// </summary>
        /// <param name="uncPath"></param>
        /// <returns></returns>
        public static bool IsUncPathLocal(this string uncPath)
        {
            try
            {
                // The path is made absolute first so relative paths are judged by the drive they
                // resolve to.
                var path = Path.GetFullPath(uncPath);

                // Only UNC paths are examined; any other path falls through to false.
                if (path.StartsWith(@"\\"))
                {
                    var drive = new DriveInfo(Path.GetPathRoot(path));
                    return drive.DriveType == DriveType.Fixed;
                }
            }
            catch (Exception)
            {
            }

            //Assume it's a remote
            return false;
        }
        #endregion IsUcnPathLocalToServer

        #region IsOnNetworkDrive

        /// <summary>
        /// Checks to see if a path is on a network drive. Useful for databases because
        /// network drives are going to be problematic for a number of aspects of the
        /// system. Databases should be kept on the server for PELTENOR to function.
        /// 
        /// This doesn't know about robocopy or backup programs. It's just checking
        /// for the file's root path to see if it is on a network drive. With the
        /// drive mapping being checked on the computer itself.
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public static bool IsPathOnNetworkDrive(this string path)
        {
            // A UNC path pointing back at a fixed local drive counts as local, not network.
            if (IsUncPathLocal(path)) return false;

            string driveRoot = Path.GetPathRoot(Path.GetFullPath(path));
            // Any remaining UNC root is treated as remote without asking DriveInfo.
            if (driveRoot.StartsWith(@"\\")) return true; // It's a UNC path
            
            // Mapped drive letters are resolved through this machine's own drive mapping.
            DriveInfo driveInfo = new DriveInfo(driveRoot);
            return driveInfo.DriveType == DriveType.Network;
        }
        #endregion IsOnNetworkDrive
    }
}
