/*
 * ScheduledTask passes Datetime to GenerateFileName when naming task recordings.
 */
using System.Web;
using Zenvitor.CommUtilities;

namespace Zenvitor.AudioRecorder.Processors
{
    public enum FileNameRule
    {
        Simple, Datetime, Number, Pattern
    }
}
