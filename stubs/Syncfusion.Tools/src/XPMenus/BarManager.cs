// Stand-in for Syncfusion.Windows.Forms.Tools.XPMenus.BarManager and BarItem (Syncfusion.Tools), as
// 032's MenuExtractor fills them at design time: a menu manager with named categories and its
// command items (ID, text, tooltip, image, shortcut). The manager draws no menus here.
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Tools.XPMenus
{
    public class BarManager : Component
    {
        public BarManager()
        {
        }

        public BarManager(IContainer container)
        {
            container.Add(this);
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public StringCollection Categories { get; } = new StringCollection();

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public BarItems Items { get; } = new BarItems();
    }

    public class BarItems : ICollection
    {
        private readonly ArrayList _items = new ArrayList();

        public int Count => _items.Count;

        bool ICollection.IsSynchronized => false;

        object ICollection.SyncRoot => _items;

        void ICollection.CopyTo(System.Array array, int index)
        {
            _items.CopyTo(array, index);
        }

        public BarItem this[int index] => (BarItem)_items[index];

        public void Add(BarItem item)
        {
            _items.Add(item);
        }

        public void AddRange(ICollection items)
        {
            foreach (BarItem item in items)
                _items.Add(item);
        }

        public void Clear()
        {
            _items.Clear();
        }

        public IEnumerator GetEnumerator()
        {
            return _items.GetEnumerator();
        }
    }

    public class BarItem : Component
    {
        public string ID { get; set; } = "";

        public string Text { get; set; } = "";

        public string Tooltip { get; set; } = "";

        public int CategoryIndex { get; set; } = -1;

        public ImageList ImageList { get; set; }

        public int ImageIndex { get; set; } = -1;

        public Shortcut Shortcut { get; set; }

        // The host asks the command's UpdateUI message for its state.
        public bool UpdateUIRequired { get; set; }
    }
}
