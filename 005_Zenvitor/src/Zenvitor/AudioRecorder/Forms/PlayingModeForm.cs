/*
 * Popup of the player bar's play-mode button: the modes of PlayMode, the one in use checked. A click
 * stores the choice in AppConfig, where PlayerProcessor reads it when a track ends by itself.
 */
using System;
using System.Linq;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    public class PlayingModeForm : ChoicePopupForm
    {
        public PlayingModeForm()
        {
            AddTitle(Lang.Get("PlayMode"));
            AddChoices(Enum.GetNames(typeof(PlayMode)).Select(name => Lang.Get("PlayMode" + name)).ToArray(), (int)AppConfig.PlayMode, index =>
            {
                AppConfig.PlayMode = (PlayMode)index;
                AppConfig.SaveConfigs();
            });
        }
    }
}
