// Stand-in for the PowerPacks DataRepeater: one item per data row, cloned from ItemTemplate, DrawItem raised per item.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Microsoft.VisualBasic.PowerPacks
{
    public delegate void DataRepeaterItemEventHandler(object sender, DataRepeaterItemEventArgs e);

    public class DataRepeaterItemEventArgs : EventArgs
    {
        public DataRepeaterItemEventArgs(DataRepeaterItem item) { DataRepeaterItem = item; }
        public DataRepeaterItem DataRepeaterItem { get; }
    }

    public class DataRepeaterItem : Panel
    {
        public int ItemIndex { get; internal set; } = -1;
    }

    public class DataRepeater : Panel
    {
        private object dataSource;

        public DataRepeater()
        {
            AutoScroll = true;
            ItemTemplate = new DataRepeaterItem();
        }

        public event DataRepeaterItemEventHandler DrawItem;

        public DataRepeaterItem ItemTemplate { get; }

        public bool AllowUserToAddItems { get; set; }
        public bool AllowUserToDeleteItems { get; set; }
        public bool ItemHeaderVisible { get; set; }
        public bool VirtualMode { get; set; }

        public int CurrentItemIndex { get; private set; } = -1;

        // Setting the source, even to the same object again, rebuilds the items from the rows it holds now.
        public object DataSource
        {
            get { return dataSource; }
            set { dataSource = value; Rebuild(); }
        }

        private void Rebuild()
        {
            SuspendLayout();
            while (Controls.Count > 0) { var old = Controls[0]; Controls.RemoveAt(0); old.Dispose(); }
            IList rows = dataSource is IListSource ls ? ls.GetList() : dataSource as IList;
            int count = rows == null ? 0 : rows.Count;
            CurrentItemIndex = count > 0 ? 0 : -1;
            for (int i = 0; i < count; i++)
            {
                var item = new DataRepeaterItem { ItemIndex = i };
                Copy(ItemTemplate, item);
                item.Location = new Point(0, i * ItemTemplate.Height);
                item.Width = Math.Max(ItemTemplate.Width, ClientSize.Width - SystemInformation.VerticalScrollBarWidth);
                foreach (Control c in ItemTemplate.Controls) item.Controls.Add(CloneControl(c, i));
                Controls.Add(item);
                DrawItem?.Invoke(this, new DataRepeaterItemEventArgs(item));
            }
            ResumeLayout();
        }

        private Control CloneControl(Control source, int index)
        {
            var copy = (Control)Activator.CreateInstance(source.GetType());
            Copy(source, copy);
            if (source is ToolStrip strip)
                foreach (ToolStripItem t in strip.Items) ((ToolStrip)copy).Items.Add(CloneItem(t, index));
            if (source is ShapeContainer shapes)
                foreach (Shape s in shapes.Shapes) ((ShapeContainer)copy).Shapes.Add(s.Clone());
            foreach (Control c in source.Controls) copy.Controls.Add(CloneControl(c, index));
            return copy;
        }

        // A click on an item's copy selects that item, then runs the handlers bound to the template's own button.
        private ToolStripItem CloneItem(ToolStripItem source, int index)
        {
            var copy = (ToolStripItem)Activator.CreateInstance(source.GetType());
            Copy(source, copy);
            copy.Click += (s, e) => { CurrentItemIndex = index; source.PerformClick(); };
            return copy;
        }

        private static void Copy(object source, object target)
        {
            foreach (PropertyDescriptor p in TypeDescriptor.GetProperties(source))
            {
                if (p.IsReadOnly || p.SerializationVisibility != DesignerSerializationVisibility.Visible || !p.ShouldSerializeValue(source)) continue;
                try { p.SetValue(target, p.GetValue(source)); } catch (Exception) { } // a value the copy refuses keeps its default
            }
        }
    }
}
