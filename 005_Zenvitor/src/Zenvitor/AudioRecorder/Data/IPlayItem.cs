namespace Zenvitor.AudioRecorder.Data
{
    /// <summary>
    /// Something PlayerProcessor can play: a Track, a search result or a radio station.
    /// </summary>
    public interface IPlayItem
    {
    }
}
