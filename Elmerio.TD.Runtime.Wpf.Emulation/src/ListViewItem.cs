using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Media;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    /// <summary>
    /// An item of the emulated list view: its text, image, check box and colours. The list view's
    /// templates bind to these properties.
    /// </summary>
    public class ListViewItem : INotifyPropertyChanged
    {
        private string text;
        private int imageIndex = -1;
        private bool selected;
        private bool isChecked;
        private bool isEditable;
        private Visibility checkBoxVisibility = Visibility.Collapsed;
        private Visibility iconVisibility = Visibility.Visible;
        private ImageSource smallImage;
        private ImageSource largeImage;
        private Brush foreground;
        private List<string> smallPaths;
        private List<string> largePaths;

        public ListViewItem() { ImageList = new ObservableCollection<object>(); }

        public ListViewItem(string text) : this() { this.text = text; }

        public event PropertyChangedEventHandler PropertyChanged;

        private void Set<T>(ref T field, T value, [CallerMemberName] string name = null)
        {
            field = value;
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(name));
        }

        public string Text { get { return text; } set { Set(ref text, value); } }
        public object Tag { get; set; }
        public ListView ListView { get; set; }
        public bool Selected { get { return selected; } set { Set(ref selected, value); } }
        public bool Checked { get { return isChecked; } set { Set(ref isChecked, value); } }
        /// <summary>While set, the label shows an editor.</summary>
        public bool IsEditable { get { return isEditable; } set { Set(ref isEditable, value); } }
        public Visibility CheckBoxVisibility { get { return checkBoxVisibility; } set { Set(ref checkBoxVisibility, value); } }
        public Visibility IconVisibility { get { return iconVisibility; } set { Set(ref iconVisibility, value); } }
        public ImageSource SmallImage { get { return smallImage; } set { Set(ref smallImage, value); } }
        public ImageSource LargeImage { get { return largeImage; } set { Set(ref largeImage, value); } }
        public Brush Foreground { get { return foreground; } set { Set(ref foreground, value); } }

        /// <summary>The item's own images, by index; an image here takes the place of the list view's.</summary>
        public ObservableCollection<object> ImageList { get; private set; }

        /// <summary>The index of the image, in the item's own images or else the list view's.</summary>
        public int ImageIndex
        {
            get { return imageIndex; }
            set
            {
                Set(ref imageIndex, value);
                ResolveImages(smallPaths, largePaths);
            }
        }

        public System.Drawing.Color ForeColor
        {
            get { return Utils.ToColor(Foreground); }
            set { Foreground = Utils.ToBrush(value); }
        }

        /// <summary>Takes the small and large image of its index from the list view's image paths.</summary>
        public void ResolveImages(List<string> smallPaths, List<string> largePaths)
        {
            this.smallPaths = smallPaths;
            this.largePaths = largePaths;
            if (imageIndex >= 0 && imageIndex < ImageList.Count && ImageList[imageIndex] != null)
            {
                SmallImage = LargeImage = Utils.GetImageSource(ImageList[imageIndex]);
                return;
            }
            SmallImage = smallPaths != null && imageIndex >= 0 && imageIndex < smallPaths.Count ? Utils.LoadImage(smallPaths[imageIndex]) : null;
            LargeImage = largePaths != null && imageIndex >= 0 && imageIndex < largePaths.Count ? Utils.LoadImage(largePaths[imageIndex]) : null;
        }

        public override string ToString() { return text; }

        /// <summary>The items of a list view.</summary>
        public class ListViewItemCollection : ObservableCollection<ListViewItem>
        {
            public ListViewItemCollection(ListView owner) { Owner = owner; }

            public ListView Owner { get; private set; }

            public ListViewItem Add(string text)
            {
                var item = new ListViewItem(text);
                Add(item);
                return item;
            }
        }
    }
}
