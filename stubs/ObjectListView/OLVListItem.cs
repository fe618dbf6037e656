// Stand-in for the outside ObjectListView library (BrightIdeasSoftware.OLVListItem and
// OLVListSubItem): list rows that remember the model object they show.
using System.Windows.Forms;

namespace BrightIdeasSoftware
{
    public class OLVListItem : ListViewItem
    {
        public OLVListItem(object rowObject)
        {
            RowObject = rowObject;
        }

        /// <summary>The model object this row shows.</summary>
        public object RowObject { get; set; }

        public OLVListSubItem GetSubItem(int index)
        {
            return index >= 0 && index < SubItems.Count ? SubItems[index] as OLVListSubItem : null;
        }
    }

    public class OLVListSubItem : ListViewItem.ListViewSubItem
    {
        public OLVListSubItem(object modelValue, string text, object imageSelector)
        {
            ModelValue = modelValue;
            Text = text;
            ImageSelector = imageSelector;
        }

        /// <summary>The aspect value the cell shows.</summary>
        public object ModelValue { get; set; }
        /// <summary>Image index, image key or Image of the cell, or null.</summary>
        public object ImageSelector { get; set; }
        /// <summary>The link of a hyperlink cell.</summary>
        public string Url { get; set; }
    }
}
