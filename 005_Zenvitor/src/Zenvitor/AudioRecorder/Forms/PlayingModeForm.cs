/*
 * Popup of the player bar's play-mode button. PlayerProcessor has no play modes yet (it plays one
 * item at a time), so the popup shows its title only; the play-list job adds the modes as choices.
 */
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Forms
{
    public class PlayingModeForm : ChoicePopupForm
    {
        public PlayingModeForm()
        {
            AddTitle(Lang.Get("PlayMode"));
        }
    }
}
