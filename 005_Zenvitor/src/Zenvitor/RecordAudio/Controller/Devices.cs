/*
 * Stand-in for the sound card: there is no capture device to enumerate here, so the scan reports
 * one default recording device (microphone) and one default playback device (whose sound is
 * recorded as "system sound"). SilenceCapture records from them.
 */
namespace Zenvitor.RecordAudio.Controller
{
    internal static class Devices
    {
        public static RecAudio.AudioDevice[] Scan()
        {
            return new RecAudio.AudioDevice[]
            {
                new RecAudio.AudioDevice("Default", enumAudioDeviceType.Record, true),
                new RecAudio.AudioDevice("Default", enumAudioDeviceType.PlayBack, true)
            };
        }
    }
}
