/*
 * Bindable item for the category edit list: a name and the visibility of its delete button, each
 * change announced through PropertyChanged.
 */
using System;
using System.ComponentModel;
using System.Windows;

namespace AudioRecorder
{
    public class CategoryEditViewModel : INotifyPropertyChanged
    {
        private String _name = "";
        private Visibility _visibility;

        public CategoryEditViewModel(string name)
        {
            // Because _name starts as "", passing "" raises no notification. The visibility is set
            // on the field, so the constructor never announces it.
            Name = name;
            _visibility = Visibility.Collapsed;
        }
        public String Name
        {
            get { return _name; }
            set
            {
                if (_name.CompareTo(value) != 0)
                {
                    _name = value;
                    NotifyPropertyChanged("Name");
                }
            }
        }
        public Visibility ShowDeleteButton
        {
            get { return _visibility; }
            set
            {
                if (_visibility != value)
                {
                    _visibility = value;
                    NotifyPropertyChanged("ShowDeleteButton");
                }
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
