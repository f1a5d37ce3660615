/*
 * Wraps one AudioFile for list binding. Its display text, date and size are read from the file's
 * metadata. Detail and multi-select states drive derived visibility and width values. Every change
 * is announced through PropertyChanged. AudioFile calls FileSizeChanged after it updates the size,
 * because that value changes outside this class.
 */
using System;
using System.ComponentModel;
using System.Windows;

namespace AudioRecorder
{
    public class AudioFileViewModel : INotifyPropertyChanged
    {
        public AudioFile AudioFileInstance { get; private set; }
        private bool _showDetails;
        private bool _selectedInMultiMode;
        /// <summary>
        /// Shown layout is 53 + 330 = 383 and hidden layout is 1 + 380 = 381, so the name column
        /// gives up most of the space the checkbox takes.
        /// </summary>
        int SHOW_CHECKBOX_WIDTH = 53;
        int HIDE_CHECKBOX_WIDTH = 1;
        int SHORT_NAME_WIDTH = 330;
        int LONG_NAME_WIDTH = 380;
        private int _checkBoxWidth;
        private int _nameWidth;

        public AudioFileViewModel(AudioFile parent)
        {
            AudioFileInstance = parent;
            this.ShowDetails = false;
            this.SelectedInMultiMode = false;
            // Both widths start at 0, so this sets them to 1 and 380 and raises both notifications
            // before any binding exists.
            ShowCheckBox(false);
        }
        public String DisplayName
        {
            // An empty or null tag falls back to the file name, so setting the name to "" shows
            // the file name again.
            get
            {
                if (AudioFileInstance.MetaData.TagName != null
                    && AudioFileInstance.MetaData.TagName.Length > 0)
                {
                    return AudioFileInstance.MetaData.TagName;
                }
                else
                {
                    return AudioFileInstance.MetaData.FileName;
                }
            }
            set
            {
                // The value is stored as TagName, not as the file name. A null TagName compares as
                // unequal to any non-null value, so the first tag is always stored.
                if (value.CompareTo(AudioFileInstance.MetaData.TagName) != 0)
                {
                    AudioFileInstance.MetaData.TagName = value;
                    NotifyPropertyChanged("DisplayName");
                }
            }
        }
        public String CreatedDateTime
        {
            get { 
                // FileTime was produced by DateTime.ToFileTime, and FromFileTime turns it back
                // into local time.
                DateTime dt = DateTime.FromFileTime(AudioFileInstance.MetaData.FileTime);
                String str = dt.ToShortDateString() + " " + dt.ToShortTimeString();
                return str;
            }
        }
        public string FileSize
        {
            get { return AudioFileInstance.MetaData.Size.ToString(); }
        }
        public bool ShowDetails
        {
            get { return _showDetails; }
            set
            {
                if (value != _showDetails)
                {
                    _showDetails = value;
                    // Only the two derived Visibility properties are announced, because bindings
                    // use those rather than ShowDetails itself.
                    NotifyPropertyChanged("ShowExpandButton");
                    NotifyPropertyChanged("ShowCollapseButton");
                }
            }
        }
        /// <summary>
        /// Always the opposite of ShowCollapseButton, so exactly one of the two buttons is visible.
        /// </summary>
        public Visibility ShowExpandButton
        {
            get
            {
                if (_showDetails)
                {
                    return Visibility.Collapsed;
                }
                else
                {
                    return Visibility.Visible;
                }
            }
        }
        public Visibility ShowCollapseButton
        {
            get
            {
                if (_showDetails)
                {
                    return Visibility.Visible;
                }
                else
                {
                    return Visibility.Collapsed;
                }
            }
        }
        public AudioFileViewModel ItemInstance
        {
            // Returns the view model itself, so an item template can bind a whole item, for
            // example as a command parameter.
            get { return this; }
        }
        public string Category
        {
            get { return AudioFileInstance.MetaData.Category; }
            set 
            {
                if (value.CompareTo(AudioFileInstance.MetaData.Category) != 0)
                {
                    AudioFileInstance.MetaData.Category = value;
                    NotifyPropertyChanged("Category");
                }
            }
        }
        public bool SelectedInMultiMode
        {
            get { return _selectedInMultiMode; }
            set
            {
                // Notifies even when the value is unchanged, unlike the other setters.
                _selectedInMultiMode = value;
                NotifyPropertyChanged("SelectedInMultiMode");
            }
        }
        public int DisplayNameWidth
        {
            get { return _nameWidth; }
            private set
            {
                if (_nameWidth != value)
                {
                    _nameWidth = value;
                    NotifyPropertyChanged("DisplayNameWidth");
                }
            }
        }
        public int MultiSelectCheckBoxWidth
        {
            get { return _checkBoxWidth; }
            private set
            {
                if (_checkBoxWidth != value)
                {
                    _checkBoxWidth = value;
                    NotifyPropertyChanged("MultiSelectCheckBoxWidth");
                }
            }
        }
        /// <summary>
        /// Sets the checkbox width and the name width as a pair, so the row keeps about the same
        /// total width.
        /// </summary>
        public void ShowCheckBox(bool bShow)
        {
            if (bShow)
            {
                this.MultiSelectCheckBoxWidth = SHOW_CHECKBOX_WIDTH;
                this.DisplayNameWidth = SHORT_NAME_WIDTH;
            }
            else
            {
                this.MultiSelectCheckBoxWidth = HIDE_CHECKBOX_WIDTH;
                this.DisplayNameWidth = LONG_NAME_WIDTH;
            }
        }
        public void FileSizeChanged()
        {
            // Size is changed directly on the metadata by AudioFile.UpdateAudioLength, so bindings
            // only refresh when this is called.
            NotifyPropertyChanged("FileSize");
        }
        public event PropertyChangedEventHandler PropertyChanged;
        private void NotifyPropertyChanged(String propertyName)
        {
            if (null != PropertyChanged)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
