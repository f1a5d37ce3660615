using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;

namespace AudioRecorder
{
    /// <summary>
    /// Holds one category's list of recording view models and the item selected in it. SetAllMarks
    /// and ShowCheckBoxForMultiSelect apply a multi-select state to every item in the list. The
    /// Name, list, selection and enabled flag each raise PropertyChanged for binding.
    /// </summary>
    public class CategoryPivotViewModel : INotifyPropertyChanged
    {
        private String _name;
        private ObservableCollection<AudioFileViewModel> _viewList;
        private AudioFileViewModel _selectedItem;
        private bool _enabled;

        public CategoryPivotViewModel(String name)
        {
            Name = name;
            // The new collection is empty, so the setter selects nothing. Items added later
            // through the collection do not run the setter and are not auto-selected.
            AudioFileViewList = new ObservableCollection<AudioFileViewModel>();

            _selectedItem = null;
            IsEnabled = true;
        }
        /// <summary>
        /// Name can only be set here. A null _name compares below any non-null value, so the first
        /// assignment is always stored.
        /// </summary>
        public String Name
        {
            get { return _name; }
            private set
            {
                if (value.CompareTo(_name) != 0)
                {
                    _name = value;
                    NotifyPropertyChanged("Name");
                }
            }
        }
        public ObservableCollection<AudioFileViewModel> AudioFileViewList
        {
            get { return _viewList; }
            set
            {
                _viewList = value;
                this.NotifyPropertyChanged("AudioFileViewList");

                if (_viewList != null && _viewList.Count > 0)
                {
                    // Replacing the list selects its first item. An empty or null list leaves the
                    // previous selection in place.
                    this.SelectedItem = _viewList[0];
                }
            }
        }
        public AudioFileViewModel SelectedItem
        {
            get { return _selectedItem; }
            set
            {
                // Notifies even when the same item is set again.
                _selectedItem = value;
                NotifyPropertyChanged("SelectedItem");
            }
        }
        public bool IsEnabled
        {
            get { return _enabled; }
            set
            {
                _enabled = value;
                NotifyPropertyChanged("IsEnabled");
            }
        }
        public void SetAllMarks(bool bChecked)
        {
            // Both loops walk the current list only, so items added afterwards keep their old
            // checkbox state.
            foreach (AudioFileViewModel item in this.AudioFileViewList)
            {
                item.SelectedInMultiMode = bChecked;
            }
        }
        public void ShowCheckBoxForMultiSelect(bool bShow)
        {
            foreach (AudioFileViewModel item in this.AudioFileViewList)
            {
                item.ShowCheckBox(bShow);
            }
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
