/*
 * Popup of the record page's source button: the playback devices whose sound is recorded and the
 * microphones, from RecordEnv.AudioDevices, the ones in use checked. A click makes that device the
 * one RecordEnv uses for the next recording.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Zenvitor.AudioRecorder.Recording;
using Zenvitor.CommUtilities;
using Zenvitor.RecordAudio;

namespace Zenvitor.AudioRecorder.Forms
{
    public class RecVolumeForm : ChoicePopupForm
    {
        public RecVolumeForm()
        {
            AddTitle(Lang.Get("SystemSound"));
            AddDevices(enumAudioDeviceType.PlayBack, RecordEnv.UsingSystemSoundDevice, device => RecordEnv.UsingSystemSoundDevice = device);
            AddTitle(Lang.Get("Microphone"));
            AddDevices(enumAudioDeviceType.Record, RecordEnv.UsingMicrophoneDevice, device => RecordEnv.UsingMicrophoneDevice = device);
        }

        private void AddDevices(enumAudioDeviceType type, RecAudio.AudioDevice inUse, Action<RecAudio.AudioDevice> use)
        {
            List<RecAudio.AudioDevice> devices = RecordEnv.AudioDevices.Where(d => d != null && d.Type == type).ToList();
            AddChoices(devices.Select(d => d.ToString()).ToArray(), devices.IndexOf(inUse), index => use(devices[index]));
        }
    }
}
