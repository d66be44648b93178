/*
 * Stand-in for the program's audio-device wrapper (namespaces AudioTunningWizard and CoreAudio),
 * which enumerates playback and capture devices and their volumes through Windows Core Audio and
 * is not in the repository. Written from its callers (DSRecorder.BaseRecorder and
 * RecorderControl.RecordingController), with only the members they call. There is no Core Audio
 * here: it finds no devices, reports no defaults and raises no notifications.
 */
using System.Collections.Generic;
using DirectShowLib;

namespace CoreAudio
{
    public class IMMDeviceEnumeratorClass
    {
        public enum EDataFlow { eRender }
        public enum ERole { eConsole }
    }

    public class ImmNotificationClientClass
    {
        public struct PROPERTYKEY
        {
            public System.Guid fmtid;
            public int pid;
        }
    }

    public enum DeviceStates { DeviceStateActive = 1 }
}

namespace AudioTunningWizard
{
    public enum AudioDeviceType { Render }

    /// <summary>A device named in a notification.</summary>
    public class DeviceDetails
    {
        public CoreAudio.IMMDeviceEnumeratorClass.EDataFlow DeviceType;
        public string DeviceName;
        public string DeviceGuid;
    }

    /// <summary>The default capture devices: microphones, speakers (loopback) and a video device name.</summary>
    public class DeviceInfo
    {
        public List<DeviceEnumerator.AudioDeviceInfo> MicrophoneDeviceInfo;
        public List<DeviceEnumerator.AudioDeviceInfo> SpeakerDeviceInfo;
        public string Devices;
    }

    public delegate void DefaultDeviceChangedHandler(CoreAudio.IMMDeviceEnumeratorClass.EDataFlow flow, CoreAudio.IMMDeviceEnumeratorClass.ERole role, DeviceDetails defaultDevice);
    public delegate void DeviceHandler(DeviceDetails device);
    public delegate void DeviceStateChangedHandler(DeviceDetails device, CoreAudio.DeviceStates state);
    public delegate void PropertyValueChangedHandler(DeviceDetails device, CoreAudio.ImmNotificationClientClass.PROPERTYKEY key);

#pragma warning disable 67 // no device changes here, so the events are never raised
    public class DeviceEnumerator
    {
        /// <summary>A device as its friendly name, its id and its DirectShow filter. Equal when name and id are.</summary>
        public struct AudioDeviceInfo
        {
            public string DeviceFriendlyName;
            public string DeviceGuid;
            public IBaseFilter DeviceFilter;

            public static bool operator ==(AudioDeviceInfo a, AudioDeviceInfo b) =>
                a.DeviceFriendlyName == b.DeviceFriendlyName && a.DeviceGuid == b.DeviceGuid;
            public static bool operator !=(AudioDeviceInfo a, AudioDeviceInfo b) => !(a == b);
            public override bool Equals(object obj) => obj is AudioDeviceInfo other && this == other;
            public override int GetHashCode() => (DeviceFriendlyName ?? "").GetHashCode() ^ (DeviceGuid ?? "").GetHashCode();
        }

        public event DefaultDeviceChangedHandler NotifyDefaultDeviceChanged;
        public event DeviceHandler NotifyDeviceAdded;
        public event DeviceHandler NotifyDeviceRemoved;
        public event DeviceStateChangedHandler NotifyDeviceStateChanged;
        public event PropertyValueChangedHandler NotifyPropertyValueChanged;

        public List<AudioDeviceInfo> GetAudioDeviceInfo(AudioDeviceType type) => new List<AudioDeviceInfo>();
        public bool IsDefaultAudioDevice(AudioDeviceType type, string deviceGuid) => false;
        public AudioDeviceInfo RetrieveDefaultPlaybackDevice() => new AudioDeviceInfo();
        public DeviceInfo RetrieveDefaultCaptureDevice() => new DeviceInfo();
        public static bool IsSPDIFRecordingDevicePresent() => false;
        public void RegisterDeviceNotifications() { }
        public void UnregisterDeviceNotifications() { }
    }
#pragma warning restore 67

    /// <summary>Capture lines and their volumes; none here.</summary>
    public class VolumeController
    {
        public void SelectLine(string deviceName, string deviceGuid) { }
        public int[] RefreshVolumes() => null;
        public bool IsDevicePresent(string deviceName, string deviceGuid) => false;
        public void ReleaseResources() { }
    }
}
