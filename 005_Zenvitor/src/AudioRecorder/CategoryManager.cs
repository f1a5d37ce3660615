/*
 * Maintains the recording categories and the per-category lists of recordings shown in the UI.
 * Category names persist in application settings under one key, next to the current category,
 * which starts as Show All. On first use the pivot list gets a Show All entry followed by one per
 * stored category, and every AudioFile from AudioFileFactory is added, newest FileTime first, to
 * Show All and to its own category's list, while a parallel list of edit view models mirrors the
 * names. Adds, deletes and moves keep these collections and the settings in step.
 */
using System;
using System.IO.IsolatedStorage;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace AudioRecorder
{
    public class CategoryManager
    {
        private const string CATEGORY_LIST_KEY = "_KEY_LIST_CATEGORY";
        private const string CURRENT_CATEGORY_KEY = "_KEY_CURRENT_CATEGORY";
        public const string CATEGORY_DEFAULT = "Default";
        public const string CATEGORY_ALL = "Show All";
        /// <summary>
        /// Direct references to the Show All and Default pivots; every file added or removed also
        /// goes through the Show All one.
        /// </summary>
        private CategoryPivotViewModel _defaultCategoryViewModel = null;
        private CategoryPivotViewModel _showAllCategoryViewModel = null;

        public ObservableCollection<CategoryPivotViewModel> AudioCategoryViewList { get; private set; }
        public ObservableCollection<CategoryEditViewModel> CategoryEditViewList { get; private set; } 
        public ObservableCollection<string> CategoryList { get; private set; }

        private static CategoryManager _instance = null;
        public static CategoryManager Instance()
        {
            if (_instance == null)
            {
                _instance = new CategoryManager();
            }
            return _instance;
        }

        private CategoryManager()
        {
            if (!App._appSettings.Contains(CURRENT_CATEGORY_KEY))
            {
                App._appSettings.Add(CURRENT_CATEGORY_KEY, CATEGORY_ALL);
            }
            LoadCategories();
        }

        private void LoadCategories()
        {
            if (App._appSettings.Contains(CATEGORY_LIST_KEY))
            {
                // The stored collection itself becomes CategoryList, so later edits to it followed
                // by Save persist without writing the key again.
                CategoryList = (ObservableCollection<string>)App._appSettings[CATEGORY_LIST_KEY];
            }
            else
            {
                CategoryList = new ObservableCollection<string>();
                CategoryList.Add(CATEGORY_DEFAULT);
                App._appSettings.Add(CATEGORY_LIST_KEY, CategoryList);
                App._appSettings.Save();
            }

            AudioCategoryViewList = new ObservableCollection<CategoryPivotViewModel>();
            // Show All is never in CategoryList; it is added first, so it is always at index 0 of
            // the pivots.
            _showAllCategoryViewModel = new CategoryPivotViewModel(CATEGORY_ALL);
            AudioCategoryViewList.Add(_showAllCategoryViewModel);

            foreach (string s in CategoryList)
            {
                AudioCategoryViewList.Add(new CategoryPivotViewModel(s));
            }

            _defaultCategoryViewModel = GetPivotViewModel(CATEGORY_DEFAULT);

            // add child AudioFiles to associated category
            IEnumerable<AudioFile> afColl = from n in AudioFileFactory.Instance().AudioFileList.Values orderby n.MetaData.FileTime descending select n;

            // Each file's category must name a pivot built above, since GetPivotViewModel returns
            // null for an unknown name.
            foreach (AudioFile af in afColl)
            {
                _showAllCategoryViewModel.AudioFileViewList.Add(af.ViewItem);
                GetPivotViewModel(af.MetaData.Category).AudioFileViewList.Add(af.ViewItem);
            }

            CategoryEditViewList = new ObservableCollection<CategoryEditViewModel>();
            foreach(string s in CategoryList)
            {
                CategoryEditViewList.Add(new CategoryEditViewModel(s));
            }
        }

        public bool IsReadOnly(string name)
        {
            // Show All and Default can be neither added nor deleted through AddCategory and
            // DeleteCategory.
            return name.CompareTo(CATEGORY_ALL) == 0 || name.CompareTo(CATEGORY_DEFAULT) == 0;
        }

        public bool AddCategory(string name)
        {
            // Reserved or existing names return false and leave all lists unchanged; otherwise the
            // name is appended to the three lists and saved.
            if (IsReadOnly(name)) return false;
            if (CategoryList.Contains(name)) return false;

            CategoryList.Add(name);
            AudioCategoryViewList.Add(new CategoryPivotViewModel(name));
            CategoryEditViewList.Add(new CategoryEditViewModel(name));

            App._appSettings.Save();
            return true;
        }

        // delete category will merge all child audioFiles to default category
        public bool DeleteCategory(string name)
        {
            if (IsReadOnly(name)) return false;

            CategoryPivotViewModel pivotToBeDeleted = GetPivotViewModel(name);
            CategoryPivotViewModel defaultPivot = GetPivotViewModel(CATEGORY_DEFAULT);

            // Only items whose Category still equals the deleted name move; each is inserted at
            // the head of Default, and Sort then restores newest-first order.
            foreach(AudioFileViewModel v in pivotToBeDeleted.AudioFileViewList)
            {
                if (v.Category.CompareTo(name) == 0)
                {
                    v.Category = CATEGORY_DEFAULT;
                    _defaultCategoryViewModel.AudioFileViewList.Insert(0, v);
                }
            }

            Sort(CATEGORY_DEFAULT);

            // The pivot is detached only after its items have moved, and if it was the current
            // category the selection falls back to Default.
            AudioCategoryViewList.Remove(pivotToBeDeleted);
            CategoryEditViewList.Remove(GetEditViewModel(name));
            CategoryList.Remove(name);
            App._appSettings.Save();

            if (name.CompareTo(GetCurrentCategory()) == 0)
            {
                UpdateCurrentCategory(CATEGORY_DEFAULT);
            }
            
            return true;
        }

        public CategoryPivotViewModel UpdateCurrentCategory(string category)
        {
            // Saves only when the name has a pivot and differs from the stored one; an unknown
            // name returns null and leaves the setting as it was. For example, with Show All
            // current, passing Default saves Default and returns its pivot.
            CategoryPivotViewModel vm = GetPivotViewModel(category);
            if (vm != null && category.CompareTo(GetCurrentCategory()) != 0)
            {
                App._appSettings[CURRENT_CATEGORY_KEY] = category;
                App._appSettings.Save();
            }
            return vm;
        }

        public string GetCurrentCategory()
        {
            return App._appSettings[CURRENT_CATEGORY_KEY] as string;
        }

        public CategoryPivotViewModel GetCurrentPivotViewModel()
        {
            return GetPivotViewModel(GetCurrentCategory());
        }

        public void AddAudioFile(AudioFile af, bool sort)
        {
            // Inserting at index 0 puts the file first in both lists; pass sort true to reorder
            // both by FileTime descending instead of relying on that position.
            _showAllCategoryViewModel.AudioFileViewList.Insert(0, af.ViewItem);
            GetPivotViewModel(af.MetaData.Category).AudioFileViewList.Insert(0, af.ViewItem);

            if (sort)
            {
                Sort(CATEGORY_ALL);
                Sort(af.MetaData.Category);
            }
        }

        public void RemoveAudioFile(AudioFile af)
        {
            _showAllCategoryViewModel.AudioFileViewList.Remove(af.ViewItem);
            // The category list is found through ViewItem.Category, the value DeleteCategory
            // rewrites when it moves items to Default.
            GetPivotViewModel(af.ViewItem.Category).AudioFileViewList.Remove(af.ViewItem);
        }

        public CategoryPivotViewModel GetPivotViewModel(string name)
        {
            // Linear search by exact name; returns null when no pivot matches.
            foreach (CategoryPivotViewModel v in AudioCategoryViewList)
            {
                if (name.CompareTo(v.Name) == 0)
                {
                    return v;
                }
            }

            return null;
        }

        public CategoryEditViewModel GetEditViewModel(string name)
        {
            foreach(CategoryEditViewModel v in CategoryEditViewList)
            {
                if (name.CompareTo(v.Name) == 0)
                {
                    return v;
                }
            }

            return null;
        }

        public void Sort(string name)
        {
            CategoryPivotViewModel vm = GetPivotViewModel(name);
            // Builds a new collection in FileTime descending order and assigns it, so anyone
            // holding the old AudioFileViewList instance keeps the unsorted one. For example,
            // items with times 3, 9, 5 come out as 9, 5, 3.
            ObservableCollection<AudioFileViewModel> sortColl = new ObservableCollection<AudioFileViewModel>();

            IEnumerable<AudioFileViewModel> afColl = from n in vm.AudioFileViewList orderby n.AudioFileInstance.MetaData.FileTime descending select n;
            foreach(AudioFileViewModel v in afColl)
            {
                sortColl.Add(v);
            }

            vm.AudioFileViewList = sortColl;
        }

        public void SelectItem(AudioFileViewModel v)
        {
            // Both this and PivotViewEnable act on whichever pivot matches the stored current
            // category.
            GetCurrentPivotViewModel().SelectedItem = v;
        }

        public void PivotViewEnable(bool b)
        {
            GetCurrentPivotViewModel().IsEnabled = b;
        }
    }
}
