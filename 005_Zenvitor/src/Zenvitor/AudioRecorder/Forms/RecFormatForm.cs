/*
 * Popup of the record page's format button: the output formats from RecordEnv.AudioFormats and the
 * qualities from RecordEnv.AudioQualities, the ones in use checked. A click stores the choice in
 * AppConfig (the format upper-cased, as RecordEnv.UsingAudioFormat compares it).
 */
using System;
using Zenvitor.AudioRecorder.Recording;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    public class RecFormatForm : ChoicePopupForm
    {
        public RecFormatForm()
        {
            string[] formats = RecordEnv.AudioFormats;
            string format = RecordEnv.UsingAudioFormat;
            AddTitle(Lang.Get("Format"));
            AddChoices(formats, Array.FindIndex(formats, f => string.Equals(f, format, StringComparison.OrdinalIgnoreCase)), index =>
            {
                AppConfig.RecAudioFormat = formats[index].ToUpper();
                AppConfig.SaveConfigs();
            });

            string[] qualities = RecordEnv.AudioQualities;
            AddTitle(Lang.Get("AudioQuality"));
            AddChoices(qualities, Array.IndexOf(qualities, RecordEnv.UsingAudioQuality.ToString()), index =>
            {
                AppConfig.RecAudioQuality = qualities[index];
                AppConfig.SaveConfigs();
            });
        }
    }
}
