// Stand-in for the outside ObjectListView library (BrightIdeasSoftware.DataListView): an
// ObjectListView bound to a data source (a list of objects, a DataTable/DataView/DataSet or any
// IListSource). Setting DataSource adds a column for each property/data column that no column
// shows yet, then shows the source's rows; a binding list's changes rebuild the rows.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace BrightIdeasSoftware
{
    public class DataListView : ObjectListView
    {
        private object dataSource;
        private IBindingList boundList;

        [AttributeProvider(typeof(IListSource)), RefreshProperties(RefreshProperties.Repaint)]
        public virtual object DataSource
        {
            get { return dataSource; }
            set
            {
                dataSource = value;
                RebindDataSource();
            }
        }

        protected virtual void RebindDataSource()
        {
            if (boundList != null) boundList.ListChanged -= BoundListChanged;
            boundList = null;
            if (dataSource == null)
            {
                SetObjects(null);
                return;
            }
            // The source is resolved with no data member, unlike the library's DataListView, whose
            // DataMember property picks which table or list of a source such as a DataSet is
            // shown.
            IEnumerable rows = ListBindingHelper.GetList(dataSource) as IEnumerable;
            // Columns are added whenever the list is not in design mode; the library's
            // DataListView adds them only while its AutoGenerateColumns property is true.
            if (!DesignMode) CreateColumnsFromSource(rows);
            boundList = rows as IBindingList;
            if (boundList != null) boundList.ListChanged += BoundListChanged;
            SetObjects(rows, true);
        }

        /// <summary>The properties of the rows: a typed list's (DataView), else those of the element type, else of the first row.</summary>
        private static PropertyDescriptorCollection GetRowProperties(IEnumerable rows)
        {
            var typed = rows as ITypedList;
            if (typed != null) return typed.GetItemProperties(null);
            if (rows == null) return PropertyDescriptorCollection.Empty;
            foreach (Type type in rows.GetType().GetInterfaces())
            {
                if (type.IsGenericType && type.GetGenericTypeDefinition() == typeof(IEnumerable<>))
                {
                    Type itemType = type.GetGenericArguments()[0];
                    if (itemType != typeof(object)) return TypeDescriptor.GetProperties(itemType);
                }
            }
            foreach (object row in rows)
                if (row != null) return TypeDescriptor.GetProperties(row);
            return PropertyDescriptorCollection.Empty;
        }

        private void CreateColumnsFromSource(IEnumerable rows)
        {
            PropertyDescriptorCollection properties = GetRowProperties(rows);
            bool added = false;
            foreach (PropertyDescriptor property in properties)
            {
                if (AllColumns.Exists(c => c.AspectName == property.Name)) continue;
                if (typeof(IBindingList).IsAssignableFrom(property.PropertyType)) continue;
                var column = new OLVColumn(ColumnTitle(property.DisplayName), property.Name)
                {
                    IsEditable = !property.IsReadOnly,
                    CheckBoxes = property.PropertyType == typeof(bool)
                };
                AllColumns.Add(column);
                added = true;
            }
            if (added)
            {
                if (AllColumns.Exists(c => c.CheckBoxes)) UseSubItemCheckBoxes = true;
                RebuildColumns();
            }
        }

        /// <summary>"TranslationPrim" and "Translation_Prim" become "Translation Prim".</summary>
        private static string ColumnTitle(string name)
        {
            return Regex.Replace((name ?? string.Empty).Replace('_', ' '), "(?<=[a-z0-9])(?=[A-Z])", " ");
        }

        private void BoundListChanged(object sender, ListChangedEventArgs e)
        {
            if (e.ListChangedType == ListChangedType.PropertyDescriptorAdded ||
                e.ListChangedType == ListChangedType.PropertyDescriptorDeleted ||
                e.ListChangedType == ListChangedType.PropertyDescriptorChanged)
            {
                RebindDataSource();
                return;
            }
            if (IsCellEditing) return;
            if (e.ListChangedType == ListChangedType.ItemChanged && e.NewIndex >= 0 && e.NewIndex < boundList.Count)
            {
                RefreshObject(boundList[e.NewIndex]);
                return;
            }
            SetObjects(boundList, true);
        }
    }
}
