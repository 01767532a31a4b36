// Stand-in for the Managed.Adb client library, which no registry serves: only the members that
// AndroidSynchro calls. Instead of talking to the adb server over its socket, every call runs the
// adb program given to AndroidDebugBridge.CreateBridge (the real one, or stubs/adb) and reads
// its answer. Shell commands and the paths given to FileSystem.Exists and FileSystem.Delete go
// to the device shell as written; FindFileEntry, push and pull take paths literally.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text;

namespace Managed.Adb
{
    public sealed class AndroidDebugBridge
    {
        static AndroidDebugBridge current;
        readonly string adbPath;

        AndroidDebugBridge(string osLocation) { adbPath = osLocation; }

        public static AndroidDebugBridge CreateBridge(string osLocation, bool forceNewBridge)
        {
            if (current == null || forceNewBridge || current.adbPath != osLocation)
                current = new AndroidDebugBridge(osLocation);
            return current;
        }

        // Where the bridge is reached: here the adb program that the current bridge drives.
        public static string SocketAddress { get { return current == null ? null : current.adbPath; } }

        public bool Start() { return Adb.Run(adbPath, "start-server").ExitCode == 0; }

        public bool Stop() { return Adb.Run(adbPath, "kill-server").ExitCode == 0; }
    }

    public sealed class AdbHelper
    {
        public static readonly AdbHelper Instance = new AdbHelper();

        // "adb devices": one device per "<serial>\tdevice" line.
        public List<Device> GetDevices(string address)
        {
            var r = Adb.Run(address, "devices");
            if (r.ExitCode != 0) throw new IOException(r.Error.Trim());
            var list = new List<Device>();
            foreach (var line in r.Output.Split('\n'))
            {
                var f = line.Trim().Split('\t');
                if (f.Length == 2 && f[1] == "device") list.Add(new Device(address, f[0]));
            }
            return list;
        }
    }

    public sealed class Device
    {
        readonly string adbPath;
        Dictionary<string, string> env, props;

        internal Device(string adb, string serial) { adbPath = adb; SerialNumber = serial; }

        public string SerialNumber { get; private set; }

        public string Product
        {
            get { string v; return Properties.TryGetValue("ro.product.name", out v) ? v : ""; }
        }

        // "getprop": lines "[key]: [value]".
        public Dictionary<string, string> Properties
        {
            get
            {
                if (props == null)
                {
                    props = new Dictionary<string, string>();
                    foreach (var line in Shell("getprop").Split('\n'))
                    {
                        int i = line.IndexOf("]: [", StringComparison.Ordinal);
                        if (line.StartsWith("[") && i > 0 && line.EndsWith("]"))
                            props[line.Substring(1, i - 1)] = line.Substring(i + 4, line.Length - i - 5);
                    }
                }
                return props;
            }
        }

        public Dictionary<string, string> EnvironmentVariables
        {
            get { if (env == null) RefreshEnvironmentVariables(); return env; }
        }

        // "printenv": lines "NAME=value".
        public void RefreshEnvironmentVariables()
        {
            env = new Dictionary<string, string>();
            foreach (var line in Shell("printenv").Split('\n'))
            {
                int i = line.IndexOf('=');
                if (i > 0) env[line.Substring(0, i)] = line.Substring(i + 1);
            }
        }

        public FileSystem FileSystem { get { return new FileSystem(this); } }
        public SyncService SyncService { get { return new SyncService(this); } }
        public FileListingService FileListingService { get { return new FileListingService(this); } }

        public void ExecuteShellCommand(string command, IShellOutputReceiver receiver)
        {
            string output = Shell(command);
            if (receiver != null) receiver.AddOutput(output);
        }

        // Output of a device shell command, lines ended by "\n".
        internal string Shell(string command)
        {
            var r = Run("shell", command);
            if (r.ExitCode != 0) throw new IOException(r.Error.Trim());
            return r.Output.Replace("\r\n", "\n");
        }

        internal Adb.Result Run(params string[] args)
        {
            var all = new List<string> { "-s", SerialNumber };
            all.AddRange(args);
            return Adb.Run(adbPath, all.ToArray());
        }
    }

    public sealed class FileEntry
    {
        internal FileEntry(string fullPath, bool isDirectory) { FullPath = fullPath; IsDirectory = isDirectory; }

        public string FullPath { get; private set; }
        internal bool IsDirectory { get; private set; }

        internal string Name { get { var p = FullPath.TrimEnd('/'); return p.Substring(p.LastIndexOf('/') + 1); } }

        // A line of "ls -l": "<mode> <size> <date> <time> <name>".
        internal static FileEntry Parse(string line, string parent)
        {
            var f = line.Split(new[] { ' ' }, 5);
            if (f.Length < 5 || line.StartsWith("ls:")) return null;
            return new FileEntry(parent == null ? f[4] : parent.TrimEnd('/') + "/" + f[4], f[0].StartsWith("d"));
        }
    }

    public sealed class FileListingService
    {
        readonly Device device;
        internal FileListingService(Device d) { device = d; }

        // Nothing when the path does not exist on the device.
        public FileEntry FindFileEntry(string path)
        {
            return FileEntry.Parse(device.Shell("ls -l -d " + Adb.ShellQuote(path)).Split('\n')[0], null);
        }

        /// <summary>
        /// useCache and receiver are ignored: each call runs ls -l on the device again, where the
        /// library can answer from its cached listing.
        /// </summary>
        public FileEntry[] GetChildren(FileEntry entry, bool useCache, object receiver)
        {
            if (entry == null) throw new ArgumentNullException("entry");
            var list = new List<FileEntry>();
            foreach (var line in device.Shell("ls -l " + Adb.ShellQuote(entry.FullPath)).Split('\n'))
            {
                var e = FileEntry.Parse(line, entry.FullPath);
                if (e != null) list.Add(e);
            }
            return list.ToArray();
        }
    }

    public sealed class FileSystem
    {
        readonly Device device;
        internal FileSystem(Device d) { device = d; }

        public bool Exists(string path) { return FileEntry.Parse(device.Shell("ls -l -d " + path).Split('\n')[0], null) != null; }

        public void Delete(string path)
        {
            string output = device.Shell("rm -r " + path);
            if (output.Length > 0) throw new IOException(output.Trim());
        }
    }

    public sealed class SyncService
    {
        readonly Device device;
        internal SyncService(Device d) { device = d; }

        /// <summary>
        /// The monitor is ignored here and in PushFile and Pull. The library reports transfer
        /// progress to it, but this stub sends no notices; each transfer is one adb run whose exit
        /// code and error text make the SyncResult.
        /// </summary>
        public SyncResult PullFile(string remoteFilepath, string localFilename, ISyncProgressMonitor monitor)
        {
            return Result(device.Run("pull", remoteFilepath, localFilename));
        }

        public SyncResult PushFile(string local, string remote, ISyncProgressMonitor monitor)
        {
            return Result(device.Run("push", local, remote));
        }

        // Each entry (file or folder) is copied into localPath under its own name.
        public SyncResult Pull(IEnumerable<FileEntry> entries, string localPath, ISyncProgressMonitor monitor)
        {
            foreach (var e in entries)
            {
                var r = Result(device.Run("pull", e.FullPath, localPath.TrimEnd('\\', '/') + "/" + e.Name));
                if (r.Code != 0) return r;
            }
            return new SyncResult(0, "");
        }

        static SyncResult Result(Adb.Result r)
        {
            return new SyncResult(r.ExitCode, r.ExitCode == 0 ? "" : r.Error.Trim());
        }
    }

    public sealed class SyncResult
    {
        internal SyncResult(int code, string message) { Code = code; Message = message; }
        public int Code { get; private set; }
        public string Message { get; private set; }
    }

    public interface ISyncProgressMonitor { }

    public sealed class NullSyncProgressMonitor : ISyncProgressMonitor { }

    public interface IShellOutputReceiver
    {
        void AddOutput(string output);
    }

    public sealed class NullOutputReceiver : IShellOutputReceiver
    {
        public static readonly NullOutputReceiver Instance = new NullOutputReceiver();
        public void AddOutput(string output) { }
    }

    // Runs the adb program and collects its answer.
    internal static class Adb
    {
        internal sealed class Result
        {
            public int ExitCode;
            public string Output, Error;
        }

        internal static Result Run(string adbPath, params string[] args)
        {
            var cmd = new StringBuilder();
            foreach (var a in args) cmd.Append(cmd.Length > 0 ? " " : "").Append(Quote(a));
            var p = new Process();
            p.StartInfo.FileName = adbPath;
            p.StartInfo.Arguments = cmd.ToString();
            p.StartInfo.UseShellExecute = false;
            p.StartInfo.RedirectStandardOutput = true;
            p.StartInfo.RedirectStandardError = true;
            p.StartInfo.StandardOutputEncoding = Encoding.UTF8;
            p.Start();
            var err = p.StandardError.ReadToEndAsync();
            var r = new Result { Output = p.StandardOutput.ReadToEnd() };
            p.WaitForExit();
            r.Error = err.Result;
            r.ExitCode = p.ExitCode;
            return r;
        }

        // One program argument, always in quotes: Mono's parser takes a bare "\" as an escape.
        static string Quote(string a)
        {
            var sb = new StringBuilder("\"");
            int bs = 0;
            foreach (char c in a)
            {
                if (c == '\\') { bs++; continue; }
                sb.Append('\\', c == '"' ? bs * 2 + 1 : bs).Append(c);
                bs = 0;
            }
            return sb.Append('\\', bs * 2).Append('"').ToString();
        }

        // A literal path for the device shell.
        internal static string ShellQuote(string s) { return "'" + s.Replace("'", "'\\''") + "'"; }
    }
}
