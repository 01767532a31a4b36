// Stand-in for OpenNETCF.Desktop.Communication (ActiveSync / RAPI), which no registry serves.
// The handheld's file system is the folder named by the environment variable POCKETPC_DEVICE:
// a device path such as \windows\PocketTelvitia.ini lies under it. Without that folder there
// is no device, and the calls fail as with a device that is not connected.
using System;
using System.Collections.Generic;
using System.IO;

namespace OpenNETCF.Desktop.Communication
{
    public class RAPI
    {
        bool connected;

        static string Root
        {
            get { return Environment.GetEnvironmentVariable("POCKETPC_DEVICE"); }
        }

        public bool DevicePresent
        {
            get { return !string.IsNullOrEmpty(Root) && Directory.Exists(Root); }
        }

        public bool Connected
        {
            get { return connected && DevicePresent; }
        }

        public void Connect(bool sync)
        {
            if (!DevicePresent) throw new Exception("No device is present");
            connected = true;
        }

        string Local(string devicePath)
        {
            if (!Connected) throw new Exception("The device is not connected");
            // Windows CE paths ignore case, but here the mapped path is looked up on the host file
            // system, where case may count.
            string rel = devicePath.Replace('\\', '/').TrimStart('/');
            return Path.Combine(Root, rel).TrimEnd('/');
        }

        public bool DeviceFileExists(string path)
        {
            string p = Local(path);
            return File.Exists(p) || Directory.Exists(p);
        }

        public void CreateDeviceDirectory(string path) { Directory.CreateDirectory(Local(path)); }

        public void RemoveDeviceDirectory(string path) { Directory.Delete(Local(path)); }

        public void DeleteDeviceFile(string path) { File.Delete(Local(path)); }

        public void CopyFileToDevice(string localFile, string remoteFile, bool overwrite)
        {
            File.Copy(localFile, Local(remoteFile), overwrite);
        }

        public void CopyFileFromDevice(string localFile, string remoteFile, bool overwrite)
        {
            File.Copy(Local(remoteFile), localFile, overwrite);
        }

        public FileList EnumFiles(string pattern)
        {
            string p = Local(pattern);
            string dir = Path.GetDirectoryName(p), filter = Path.GetFileName(p);
            if (!Directory.Exists(dir)) return null;
            var list = new FileList();
            foreach (string e in Directory.GetFileSystemEntries(dir, filter))
                list.Add(new FileInformation(Path.GetFileName(e), Directory.Exists(e) ? 16 : 32));
            return list;
        }
    }

    public class FileList : List<FileInformation> { }

    public class FileInformation
    {
        public FileInformation(string name, int attributes) { FileName = name; FileAttributes = attributes; }
        public string FileName { get; private set; }
        public int FileAttributes { get; private set; }
    }
}
