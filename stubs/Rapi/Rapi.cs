// Stand-in for the RAPI library (namespace System.Devices) through which the CE driver (015)
// reaches a Windows CE handheld: the device's storage is the local folder $RAPI_DEVICE_ROOT
// (default: device/ in the working folder); without that folder no device is connected.
// Device paths use backslashes ("My Documents\pdaControl\bookings.csv").
using System;
using System.IO;
using System.Linq;

namespace System.Devices
{
    public enum DeviceStatus { Disconnected, Connected }

    public class RapiException : Exception
    {
        public RapiException(string message, Exception inner) : base(message, inner) { }
    }

    public class RemoteDevice : IDisposable
    {
        internal readonly string Root;
        internal RemoteDevice(string root) { Root = root; }
        public DeviceStatus Status => Directory.Exists(Root) ? DeviceStatus.Connected : DeviceStatus.Disconnected;
        public void Dispose() { }

        internal string Local(string devicePath) =>
            Path.Combine(new[] { Root }.Concat(devicePath.Split(new[] { '\\', '/' }, StringSplitOptions.RemoveEmptyEntries)).ToArray());

        internal static void Io(Action action)
        {
            try { action(); }
            catch (IOException ex) { throw new RapiException("RAPI call failed", ex); }
            catch (UnauthorizedAccessException ex) { throw new RapiException("RAPI call failed", ex); }
        }
    }

    public class RemoteDeviceCollection
    {
        public RemoteDevice FirstConnectedDevice
        {
            get
            {
                var d = new RemoteDevice(Environment.GetEnvironmentVariable("RAPI_DEVICE_ROOT") ?? Path.GetFullPath("device"));
                return d.Status == DeviceStatus.Connected ? d : null;
            }
        }
    }

    public class RemoteDeviceManager : IDisposable
    {
        public RemoteDeviceCollection Devices { get; } = new RemoteDeviceCollection();
        public void Dispose() { }
    }

    public static class RemoteDirectory
    {
        public static bool Exists(RemoteDevice device, string path) => Directory.Exists(device.Local(path));

        /// <summary>Names (without folder) of the files matching pattern.</summary>
        public static string[] GetFiles(RemoteDevice device, string path, string pattern) =>
            Directory.GetFiles(device.Local(path), pattern).Select(Path.GetFileName).ToArray();

        public static void CreateDirectory(RemoteDevice device, string path) => RemoteDevice.Io(() => Directory.CreateDirectory(device.Local(path)));
    }

    public static class RemoteFile
    {
        public static void CopyFileFromDevice(RemoteDevice device, string devicePath, string localPath, bool overwrite) =>
            RemoteDevice.Io(() => File.Copy(device.Local(devicePath), localPath, overwrite));

        public static void CopyFileToDevice(RemoteDevice device, string localPath, string devicePath, bool overwrite) =>
            RemoteDevice.Io(() => File.Copy(localPath, device.Local(devicePath), overwrite));

        public static void Delete(RemoteDevice device, string devicePath) => RemoteDevice.Io(() => File.Delete(device.Local(devicePath)));
    }
}
