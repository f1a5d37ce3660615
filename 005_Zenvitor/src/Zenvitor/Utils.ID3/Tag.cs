using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;

namespace Zenvitor.Utils.ID3
{
    /// <summary>
    /// Reads, writes and removes the tags of audio files (ID3 for MP3, the native tag of other formats).
    /// </summary>
    public static class Tag
    {
        /// <summary>
        /// Extensions (without dot) whose tags can be edited.
        /// </summary>
        public static string[] SupportedAudioFormats
        {
            get { return new[] { "mp3", "mp2", "m4a", "aac", "wma", "flac", "ogg", "oga", "wav", "aiff", "ape" }; }
        }

        static Tag()
        {
            // ID3 v2.3 is what Windows reads best.
            TagLib.Id3v2.Tag.DefaultVersion = 3;
            TagLib.Id3v2.Tag.ForceDefaultVersion = true;
        }

        /// <summary>
        /// The tag of the file, with its pictures when includePictures is set; Nothing when the file
        /// can't be read.
        /// </summary>
        public static ID3Tag GetTag(string file, bool includePictures)
        {
            try
            {
                using (TagLib.File f = TagLib.File.Create(file))
                {
                    TagLib.Tag t = f.Tag;
                    return new ID3Tag
                    {
                        Title = t.Title,
                        Album = t.Album,
                        AlbumArtist = t.FirstAlbumArtist,
                        Performer = t.JoinedPerformers,
                        Genre = t.FirstGenre,
                        Year = t.Year,
                        Pictures = includePictures ? t.Pictures.Select(ToImage).Where(i => i != null).ToArray() : null,
                        AudioDuration = f.Properties == null ? "" : ((long)f.Properties.Duration.TotalSeconds).ToString()
                    };
                }
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Writes the tag into the file; Nothing for Pictures removes the pictures. False on failure.
        /// </summary>
        public static bool SaveTag(string file, ID3Tag tag)
        {
            if (tag == null)
            {
                return false;
            }
            try
            {
                using (TagLib.File f = TagLib.File.Create(file))
                {
                    TagLib.Tag t = f.Tag;
                    t.Title = tag.Title;
                    t.Album = tag.Album;
                    t.AlbumArtists = Split(tag.AlbumArtist);
                    t.Performers = Split(tag.Performer);
                    t.Genres = Split(tag.Genre);
                    t.Year = tag.Year;
                    t.Pictures = (tag.Pictures ?? new Image[0]).Where(i => i != null).Select(ToPicture).ToArray();
                    f.Save();
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Removes every tag of the file. False on failure.
        /// </summary>
        public static bool RemoveTag(string file)
        {
            try
            {
                using (TagLib.File f = TagLib.File.Create(file))
                {
                    f.RemoveTags(TagLib.TagTypes.AllTags);
                    f.Save();
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        private static string[] Split(string text)
        {
            return string.IsNullOrWhiteSpace(text) ? new string[0] : text.Split(';').Select(s => s.Trim()).Where(s => s != "").ToArray();
        }

        private static Image ToImage(TagLib.IPicture picture)
        {
            try
            {
                using (var stream = new MemoryStream(picture.Data.Data))
                using (Image image = Image.FromStream(stream))
                {
                    // A copy, so the image doesn't need the stream any more.
                    return new Bitmap(image);
                }
            }
            catch (Exception)
            {
                return null;
            }
        }

        private static TagLib.IPicture ToPicture(Image image)
        {
            using (var stream = new MemoryStream())
            using (var copy = new Bitmap(image))
            {
                copy.Save(stream, ImageFormat.Jpeg);
                return new TagLib.Picture(new TagLib.ByteVector(stream.ToArray()))
                {
                    Type = TagLib.PictureType.FrontCover,
                    MimeType = "image/jpeg"
                };
            }
        }
    }

    /// <summary>
    /// Genre names of audio files (the ID3 list).
    /// </summary>
    public static class Genres
    {
        public static string[] Audio
        {
            get { return TagLib.Genres.Audio; }
        }
    }
}
