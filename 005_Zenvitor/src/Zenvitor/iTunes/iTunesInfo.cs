namespace Zenvitor.iTunes
{
    /// <summary>
    /// What iTunes reports about itself.
    /// </summary>
    public class iTunesInfo
    {
        public string Version { get; internal set; }
    }
}
