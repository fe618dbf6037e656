// Stand-in for the outside ObjectListView library (BrightIdeasSoftware.OLVColumn): a column that
// reads its cell values from the row object by the aspect name (property, field or parameterless
// method; dotted names follow the path) and turns them into text and images.
using System;
using System.ComponentModel;
using System.Globalization;
using System.Reflection;
using System.Windows.Forms;

namespace BrightIdeasSoftware
{
    public delegate string AspectToStringConverterDelegate(object value);
    public delegate object ImageGetterDelegate(object rowObject);

    public class OLVColumn : ColumnHeader
    {
        private int minimumWidth = -1;
        private string headerImageKey;

        public OLVColumn()
        {
            IsEditable = true;
            IsVisible = true;
            Sortable = true;
            Groupable = true;
        }

        public OLVColumn(string title, string aspectName) : this()
        {
            Text = title;
            AspectName = aspectName;
        }

        public string AspectName { get; set; }
        public AspectToStringConverterDelegate AspectToStringConverter { get; set; }
        public ImageGetterDelegate ImageGetter { get; set; }

        /// <summary>Cells of this column show a check box for their (Boolean) aspect, when the list's UseSubItemCheckBoxes is on.</summary>
        public bool CheckBoxes { get; set; }
        public bool IsEditable { get; set; }
        public bool IsVisible { get; set; }
        public bool Sortable { get; set; }
        public bool Groupable { get; set; }
        /// <summary>Cells of this column are shown and handled as links, when the list's UseHyperlinks is on.</summary>
        public bool Hyperlink { get; set; }
        public string ToolTipText { get; set; }

        public string HeaderImageKey
        {
            get { return headerImageKey; }
            set { headerImageKey = value; ImageKey = value ?? string.Empty; }
        }

        public int MinimumWidth
        {
            get { return minimumWidth; }
            set
            {
                minimumWidth = value;
                if (value >= 0 && Width < value) Width = value;
            }
        }

        /// <summary>The width raised to MinimumWidth.</summary>
        internal int ClampWidth(int width)
        {
            if (minimumWidth >= 0 && width < minimumWidth) width = minimumWidth;
            return width;
        }

        /// <summary>The aspect value of the row object for this column.</summary>
        public object GetValue(object rowObject)
        {
            // Values come only through AspectName in this stub; the library's OLVColumn calls its
            // AspectGetter delegate instead when one is set.
            if (rowObject == null || string.IsNullOrEmpty(AspectName)) return null;
            object target = rowObject;
            foreach (string part in AspectName.Split('.'))
            {
                if (target == null || target == DBNull.Value) return null;
                target = ReadMember(target, part);
            }
            return target;
        }

        public string ValueToString(object value)
        {
            if (AspectToStringConverter != null) return AspectToStringConverter(value) ?? string.Empty;
            if (value == null || value == DBNull.Value) return string.Empty;
            // There is no AspectToStringFormat step here, so a value with no converter is only
            // turned into text in the current culture; the library's column formats it with
            // AspectToStringFormat when that string is set.
            return Convert.ToString(value, CultureInfo.CurrentCulture);
        }

        /// <summary>The image selector (index, key or Image) of the cell, or null.</summary>
        public object GetImage(object rowObject)
        {
            return ImageGetter != null ? ImageGetter(rowObject) : null;
        }

        /// <summary>Writes a new aspect value into the row object.</summary>
        public void PutValue(object rowObject, object newValue)
        {
            // Writes go only through AspectName in this stub; the library's OLVColumn calls its
            // AspectPutter delegate instead when one is set.
            if (rowObject == null || string.IsNullOrEmpty(AspectName)) return;
            string[] parts = AspectName.Split('.');
            object target = rowObject;
            for (int i = 0; i < parts.Length - 1; i++)
            {
                target = ReadMember(target, parts[i]);
                if (target == null || target == DBNull.Value) return;
            }
            WriteMember(target, parts[parts.Length - 1], newValue);
        }

        /// <summary>True when the aspect can be written back.</summary>
        internal bool CanPutValue(object rowObject)
        {
            if (rowObject == null || string.IsNullOrEmpty(AspectName)) return false;
            string[] parts = AspectName.Split('.');
            object target = rowObject;
            for (int i = 0; i < parts.Length - 1; i++)
            {
                target = ReadMember(target, parts[i]);
                if (target == null || target == DBNull.Value) return false;
            }
            string name = parts[parts.Length - 1];
            PropertyDescriptor pd = TypeDescriptor.GetProperties(target)[name];
            if (pd != null) return !pd.IsReadOnly;
            FieldInfo fi = target.GetType().GetField(name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
            return fi != null && !fi.IsInitOnly;
        }

        private static object ReadMember(object target, string name)
        {
            // TypeDescriptor also covers DataRowView (the rows of a DataTable/DataView source).
            PropertyDescriptor pd = TypeDescriptor.GetProperties(target)[name];
            if (pd != null) return pd.GetValue(target);
            Type t = target.GetType();
            const BindingFlags flags = BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase;
            PropertyInfo pi = t.GetProperty(name, flags);
            if (pi != null && pi.GetIndexParameters().Length == 0) return pi.GetValue(target, null);
            FieldInfo fi = t.GetField(name, flags);
            if (fi != null) return fi.GetValue(target);
            MethodInfo mi = t.GetMethod(name, flags, null, Type.EmptyTypes, null);
            if (mi != null) return mi.Invoke(target, null);
            return null;
        }

        private static void WriteMember(object target, string name, object value)
        {
            PropertyDescriptor pd = TypeDescriptor.GetProperties(target)[name];
            if (pd != null)
            {
                if (!pd.IsReadOnly) pd.SetValue(target, ConvertTo(value, pd.PropertyType, pd.Converter));
                return;
            }
            FieldInfo fi = target.GetType().GetField(name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
            if (fi != null && !fi.IsInitOnly) fi.SetValue(target, ConvertTo(value, fi.FieldType, TypeDescriptor.GetConverter(fi.FieldType)));
        }

        private static object ConvertTo(object value, Type type, TypeConverter converter)
        {
            if (value == null || value == DBNull.Value)
                return type.IsValueType && Nullable.GetUnderlyingType(type) == null ? Activator.CreateInstance(type) : null;
            if (type.IsInstanceOfType(value)) return value;
            string s = value as string;
            if (s != null && converter != null && converter.CanConvertFrom(typeof(string)))
                return converter.ConvertFromString(null, CultureInfo.CurrentCulture, s);
            return Convert.ChangeType(value, Nullable.GetUnderlyingType(type) ?? type, CultureInfo.CurrentCulture);
        }
    }
}
