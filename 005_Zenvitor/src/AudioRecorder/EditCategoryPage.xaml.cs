/*
 * Lets the user add and delete categories held by CategoryManager. The list is bound to the
 * manager's edit view models. Selecting an entry enables or disables the delete button, and
 * "Default" can never be deleted. A popup collects new names and keeps the rest of the page inert
 * while open. Done returns either by going back or by navigating to MainPage, depending on the
 * SOURCE_PAGE_ID query value.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;
using Microsoft.Phone.Controls;
using Microsoft.Phone.Shell;
using System.IO.IsolatedStorage;
using System.ComponentModel;

namespace AudioRecorder
{
    public partial class EditCategoryPage : PhoneApplicationPage
    {
        private CategoryEditViewModel _selectedItem;
        private string m_sourcePageId = "";
        /// <summary>
        /// Index into ApplicationBar.Buttons. Reordering the app bar buttons in XAML would make
        /// selection toggle the wrong button.
        /// </summary>
        const int APP_DELETE_BUTTON_ID = 2;

        // Constructor
        public EditCategoryPage()
        {
            InitializeComponent();
            this.editCategoryListBox.ItemsSource = CategoryManager.Instance().CategoryEditViewList;
            // Selecting index 0 raises SelectionChanged, which sets the delete button's enabled
            // state for the first entry.
            this.editCategoryListBox.SelectedIndex = 0;
        }
        protected override void OnNavigatedTo(NavigationEventArgs e)
        {
            if (NavigationContext.QueryString.ContainsKey("SOURCE_PAGE_ID"))
            {
                m_sourcePageId = NavigationContext.QueryString["SOURCE_PAGE_ID"];
            }
            else
            {
                // Resetting to "" on every navigation stops a stale id from an earlier visit from
                // choosing GoBack.
                m_sourcePageId = "";
            }
        }
        protected override void OnBackKeyPress(CancelEventArgs e)
        {
            // When the popup is open, Back only closes it. Cancelling keeps the user on this page.
            base.OnBackKeyPress(e);
            if (NewCategoryInputPrompt.IsOpen)
            {
                CloseNewCategoryPrompt();
                e.Cancel = true;
            }
        }
        void NavigateToMainPage()
        {
            // Only the caller id "1247" with a back entry returns by GoBack. Any other case pushes
            // a new MainPage onto the back stack.
            if (m_sourcePageId.CompareTo("1247") == 0 && NavigationService.CanGoBack)
            {
                NavigationService.GoBack();
            }
            else
            {
                NavigationService.Navigate(new Uri("/AudioRecorder;component/MainPage.xaml", UriKind.Relative));
            }
        }
        void PopupNewCategoryPrompt()
        {
            if (!NewCategoryInputPrompt.IsOpen)
            {
                textNewCategoryInput.Text = "";
                // Disabling hit testing on ContentPanel stops taps from reaching the list behind
                // the popup. CloseNewCategoryPrompt restores it.
                ContentPanel.IsHitTestVisible = false;
                NewCategoryInputPrompt.IsOpen = true;
            }
        }
        void CloseNewCategoryPrompt()
        {
            NewCategoryInputPrompt.IsOpen = false;

            ContentPanel.IsHitTestVisible = true;
        }
        private void buttonOkTagName_Click(object sender, RoutedEventArgs e)
        {
            // Checks run in order after trimming: not empty, starts with a letter, not already
            // listed, then AddCategory succeeds. For example, "  9 Notes " becomes "9 Notes" and
            // is rejected at the letter check.
            string category = textNewCategoryInput.Text.Trim();
            if (category.Length == 0)
            {
                MessageBox.Show("Category name cannot be empty",
                    "New Category", MessageBoxButton.OK);
                // Each failed check returns with the popup still open and the text kept, so the
                // user can correct it.
                return;
            }
            if (!Char.IsLetter(category[0]))
            {
                MessageBox.Show("Category name should begin with an alphabet",
                    "New Category", MessageBoxButton.OK);
                return;
            }
            if (CategoryManager.Instance().CategoryList.Contains(category))
            {
                MessageBox.Show("Category with same name already exists",
                    "New Category", MessageBoxButton.OK);
                return;
            }
            if (!CategoryManager.Instance().AddCategory(category))
            {
                MessageBox.Show("Cannot add '" + category + "' category",
                    "Add Category", MessageBoxButton.OK);
                return;
            }
            // Selecting the new entry reruns SelectionChanged, so the delete button is enabled for
            // it.
            this.editCategoryListBox.SelectedItem = CategoryManager.Instance().
                GetEditViewModel(category);
            CloseNewCategoryPrompt();
        }

        private void buttonCancelTagName_Click(object sender, RoutedEventArgs e)
        {
            CloseNewCategoryPrompt();
        }

        private void done_Click(object sender, System.EventArgs e)
        {
            NavigateToMainPage();
        }

        private void editCategoryListBox_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
        {
            _selectedItem = this.editCategoryListBox.SelectedItem as CategoryEditViewModel;
            if (_selectedItem != null)
            {
                bool bEnable = true;
                // "Default" is protected, so its delete button is disabled. delete_Click checks
                // the name again.
                if (_selectedItem.Name.CompareTo("Default") == 0)
                {
                    bEnable = false;
                }
                (this.ApplicationBar.Buttons[APP_DELETE_BUTTON_ID] as ApplicationBarIconButton).IsEnabled = bEnable;
            }
            // Focus returns to the list, so it keeps keyboard and selection focus after app bar
            // changes.
            this.editCategoryListBox.Focus();
        }

        private void add_Click(object sender, System.EventArgs e)
        {
            PopupNewCategoryPrompt();
        }

        private void delete_Click(object sender, System.EventArgs e)
        {
            // Nothing is selected yet, for example before the list has items.
            if (_selectedItem == null)
            {
                return;
            }
            if (_selectedItem.Name.CompareTo("Default") == 0)
            {
                // cannot delete Default category
                return;
            }

            MessageBoxResult ret = MessageBox.Show("Confirm Delete?\n(recordings will be moved to 'Default' category)",
                "Delete Category", MessageBoxButton.OKCancel);
            
            if (ret == MessageBoxResult.Cancel)
            {
                return;
            }
            // If the manager refuses, the selection stays on the item and an error is shown.
            if (!CategoryManager.Instance().DeleteCategory(_selectedItem.Name))
            {
                MessageBox.Show("Cannot delete '" + _selectedItem.Name + "' category",
                    "Delete Category", MessageBoxButton.OK);
                return;
            }
            // After a deletion the selection moves to the first entry, which reruns
            // SelectionChanged and updates the delete button.
            this.editCategoryListBox.SelectedIndex = 0;
        }
    }
}
