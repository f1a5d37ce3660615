/*
 * Popup of the record page's input button: the inputs from RecordEnv.AudioInputs, the one in use
 * checked. A click stores the choice in AppConfig.RecAudioInput, which RecordEnv.UsingAudioInput
 * reads for the next recording.
 */
using System;
using Zenvitor.AudioRecorder.Recording;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    public class RecAudioInputForm : ChoicePopupForm
    {
        public RecAudioInputForm()
        {
            string[] inputs = RecordEnv.AudioInputs;
            AddTitle(Lang.Get("Input"));
            AddChoices(inputs, Array.IndexOf(inputs, RecordEnv.UsingAudioInput.ToString()), index =>
            {
                AppConfig.RecAudioInput = inputs[index];
                AppConfig.SaveConfigs();
            });
        }
    }
}
