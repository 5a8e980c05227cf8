// Small replacement of the ObjectListView library (BrightIdeasSoftware, not served by NuGet): a
// list of model objects shown through a WinForms ListView. Columns read their cell values from the
// model by AspectName or AspectGetter, check boxes follow a getter/putter pair or a bool property,
// a model filter hides rows, and the column layout can be saved and restored. Only the members
// that the flow collector console (050) and the table helpers (052) call.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;

namespace BrightIdeasSoftware
{
    public delegate object AspectGetterDelegate(object rowObject);
    public delegate bool BooleanCheckStateGetterDelegate(object rowObject);
    public delegate bool BooleanCheckStatePutterDelegate(object rowObject, bool newValue);

    /// <summary>Decides whether a model object is shown.</summary>
    public interface IModelFilter
    {
        bool Filter(object modelObject);
    }

    /// <summary>Draws cells; this replacement draws with the ListView itself.</summary>
    public interface IRenderer
    {
    }

    /// <summary>Text drawn over an empty list.</summary>
    public class TextOverlay
    {
        public string Text { get; set; }
    }

    /// <summary>A column that reads its value from the row's model object.</summary>
    public class OLVColumn : ColumnHeader
    {
        private bool _isVisible = true;

        public string AspectName { get; set; }
        public AspectGetterDelegate AspectGetter { get; set; }
        public bool CheckBoxes { get; set; }
        /// <summary>
        /// MinimumWidth, MaximumWidth and FillsFreeSpace are only stored in this stub and nothing
        /// reads them, so a column is never clamped or stretched, unlike the library, which
        /// enforces the limits and sizes free-space columns.
        /// </summary>
        public int MinimumWidth { get; set; } = -1;
        public int MaximumWidth { get; set; } = -1;
        public bool UseInitialLetterForGroup { get; set; }
        public bool Groupable { get; set; } = true;
        public bool FillsFreeSpace { get; set; }
        public bool Hyperlink { get; set; }
        public bool IsEditable { get; set; } = true;
        public bool AutoCompleteEditor { get; set; } = true;
        public AutoCompleteMode AutoCompleteEditorMode { get; set; }
        public IRenderer Renderer { get; set; }

        public bool IsVisible
        {
            get { return _isVisible; }
            set { _isVisible = value; }
        }

        /// <summary>The cell value: AspectGetter first, else the (dotted) property path AspectName.</summary>
        public object GetValue(object rowObject)
        {
            if (rowObject == null)
                return null;
            if (AspectGetter != null)
                return AspectGetter(rowObject);
            if (string.IsNullOrEmpty(AspectName))
                return null;
            object value = rowObject;
            foreach (string part in AspectName.Split('.'))
            {
                if (value == null)
                    return null;
                // Only properties and public fields are followed along the dotted path in this
                // stub, so an aspect naming a parameterless method gives null here, whereas the
                // library's aspect lookup also calls such methods.
                PropertyInfo pi = value.GetType().GetProperty(part);
                if (pi != null)
                {
                    value = pi.GetValue(value, null);
                    continue;
                }
                FieldInfo fi = value.GetType().GetField(part);
                if (fi == null)
                    return null;
                value = fi.GetValue(value);
            }
            return value;
        }

        public string GetStringValue(object rowObject)
        {
            object value = GetValue(rowObject);
            return value == null ? string.Empty : Convert.ToString(value);
        }
    }

    /// <summary>A list row that remembers its model object.</summary>
    public class OLVListItem : ListViewItem
    {
        public OLVListItem(object rowObject)
        {
            RowObject = rowObject;
        }

        public object RowObject { get; private set; }
    }

    /// <summary>A ListView that shows a list of model objects.</summary>
    public class ObjectListView : ListView, ISupportInitialize
    {
        public enum CellEditActivateMode { None, SingleClick, DoubleClick, F2Only }
        public enum ColumnSelectBehaviour { None, InlineMenu, Submenu, ModelDialog }

        private readonly List<object> _objects = new List<object>();
        private IModelFilter _modelFilter;
        private bool _building;

        public ObjectListView()
        {
            AllColumns = new List<OLVColumn>();
            OverlayText = new TextOverlay();
            ItemCheck += OnItemCheck;
            SelectedIndexChanged += (s, e) => OnSelectionChanged(EventArgs.Empty);
        }

        public event EventHandler SelectionChanged;

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public List<OLVColumn> AllColumns { get; private set; }

        public BooleanCheckStateGetterDelegate BooleanCheckStateGetter { get; set; }
        public BooleanCheckStatePutterDelegate BooleanCheckStatePutter { get; set; }
        public string CheckedAspectName { get; set; }
        public IRenderer DefaultRenderer { get; set; }
        public TextOverlay OverlayText { get; private set; }

        /// <summary>
        /// UseFiltering is only stored here: the ModelFilter below hides rows whatever its value,
        /// whereas the library applies a model filter only while UseFiltering is true.
        /// </summary>
        public bool UseFiltering { get; set; }
        /// <summary>
        /// These flags and the menu labels below are only stored; nothing in this stub reads them,
        /// so theme, hyperlinks, tri-state boxes, grouping, command menus and column-select menus
        /// do not appear as they would with the library.
        /// </summary>
        public bool UseExplorerTheme { get; set; }
        public bool UseHyperlinks { get; set; }
        public bool TriStateCheckBoxes { get; set; }
        public bool ShowCommandMenuOnRightClick { get; set; }
        public bool RenderNonEditableCheckboxesAsDisabled { get; set; }
        public bool SortGroupItemsByPrimaryColumn { get; set; }
        public bool ShowItemCountOnGroups { get; set; }
        public bool IncludeHiddenColumnsInDataTransfer { get; set; }
        public bool SelectColumnsMenuStaysOpen { get; set; }
        public bool SelectColumnsOnRightClick { get; set; }
        public ColumnSelectBehaviour SelectColumnsOnRightClickBehaviour { get; set; }
        /// <summary>
        /// No cell editor is ever opened in this stub, so CellEditActivation and each column's
        /// IsEditable and auto-complete settings have no effect.
        /// </summary>
        public CellEditActivateMode CellEditActivation { get; set; }

        public string MenuLabelGroupBy { get; set; }
        public string MenuLabelLockGroupingOn { get; set; }
        public string MenuLabelSortAscending { get; set; }
        public string MenuLabelSortDescending { get; set; }
        public string MenuLabelTurnOffGroups { get; set; }
        public string MenuLabelUnlockGroupingOn { get; set; }
        public string MenuLabelUnsort { get; set; }

        /// <summary>All model objects, shown or filtered out.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public IEnumerable Objects
        {
            get { return _objects.ToList(); }
            set { SetObjects(value); }
        }

        /// <summary>Hides the models it rejects; null shows all.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public IModelFilter ModelFilter
        {
            get { return _modelFilter; }
            set { _modelFilter = value; BuildList(); }
        }

        /// <summary>The shown columns in the order the user sees them.</summary>
        public List<OLVColumn> ColumnsInDisplayOrder
        {
            get { return Columns.OfType<OLVColumn>().OrderBy(c => c.DisplayIndex).ToList(); }
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public object SelectedObject
        {
            get
            {
                OLVListItem item = SelectedItems.Count == 1 ? SelectedItems[0] as OLVListItem : null;
                return item == null ? null : item.RowObject;
            }
            set
            {
                SelectedItems.Clear();
                SelectObject(value);
            }
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public IList SelectedObjects
        {
            get { return SelectedItems.OfType<OLVListItem>().Select(i => i.RowObject).ToList(); }
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public int SelectedIndex
        {
            get { return SelectedIndices.Count == 1 ? SelectedIndices[0] : -1; }
            set
            {
                SelectedItems.Clear();
                if (value >= 0 && value < Items.Count)
                    Items[value].Selected = true;
            }
        }

        public void SetObjects(IEnumerable collection)
        {
            _objects.Clear();
            if (collection != null)
                _objects.AddRange(collection.Cast<object>());
            BuildList();
        }

        public void AddObject(object modelObject)
        {
            _objects.Add(modelObject);
            BuildList();
        }

        public void RemoveObjects(ICollection modelObjects)
        {
            foreach (object o in modelObjects.Cast<object>().ToList())
                _objects.Remove(o);
            BuildList();
        }

        public void SelectObject(object modelObject)
        {
            OLVListItem item = ItemFor(modelObject);
            if (item != null)
            {
                item.Selected = true;
                item.Focused = true;
            }
        }

        public void EnsureModelVisible(object modelObject)
        {
            OLVListItem item = ItemFor(modelObject);
            if (item != null)
                item.EnsureVisible();
        }

        public void RefreshObject(object modelObject)
        {
            OLVListItem item = ItemFor(modelObject);
            if (item != null)
                FillItem(item);
        }

        public OLVColumn GetColumn(int index)
        {
            return (OLVColumn)Columns[index];
        }

        /// <summary>Rebuilds the rows from the model objects, keeping the selection.</summary>
        public void BuildList()
        {
            List<object> selected = SelectedObjects.Cast<object>().ToList();
            _building = true;
            BeginUpdate();
            try
            {
                Items.Clear();
                foreach (object model in _objects)
                {
                    if (_modelFilter != null && !_modelFilter.Filter(model))
                        continue;
                    OLVListItem item = new OLVListItem(model);
                    FillItem(item);
                    Items.Add(item);
                    if (selected.Contains(model))
                        item.Selected = true;
                }
            }
            finally
            {
                EndUpdate();
                _building = false;
            }
        }

        /// <summary>The column order and widths as bytes, for RestoreState.</summary>
        public byte[] SaveState()
        {
            StringBuilder sb = new StringBuilder();
            foreach (OLVColumn c in AllColumns)
                sb.AppendFormat("{0}|{1}|{2}\n", AllColumns.IndexOf(c), c.DisplayIndex, c.Width);
            return Encoding.UTF8.GetBytes(sb.ToString());
        }

        public bool RestoreState(byte[] state)
        {
            // Only the text lines that this stub's SaveState writes can be read. A malformed line
            // throws from int.Parse, and the result is true even when lines are skipped. The
            // library's RestoreState returns false for state it cannot deserialize or for state
            // saved with a different number of columns.
            foreach (string line in Encoding.UTF8.GetString(state).Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string[] parts = line.Split('|');
                int index = int.Parse(parts[0]);
                if (index < 0 || index >= AllColumns.Count || AllColumns[index].ListView != this)
                    continue;
                AllColumns[index].Width = int.Parse(parts[2]);
                int display = int.Parse(parts[1]);
                if (display >= 0 && display < Columns.Count)
                    AllColumns[index].DisplayIndex = display;
            }
            return true;
        }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        protected virtual void OnSelectionChanged(EventArgs e)
        {
            SelectionChanged?.Invoke(this, e);
        }

        private OLVListItem ItemFor(object modelObject)
        {
            return Items.OfType<OLVListItem>().FirstOrDefault(i => Equals(i.RowObject, modelObject));
        }

        private void FillItem(OLVListItem item)
        {
            bool wasBuilding = _building;
            _building = true;
            try
            {
                FillTexts(item);
                if (CheckBoxes)
                    item.Checked = GetChecked(item.RowObject);
            }
            finally
            {
                _building = wasBuilding;
            }
        }

        /// <summary>One cell a shown column, each set in place from that column's aspect.</summary>
        private void FillTexts(OLVListItem item)
        {
            List<OLVColumn> columns = Columns.OfType<OLVColumn>().OrderBy(c => c.Index).ToList();
            while (item.SubItems.Count > Math.Max(columns.Count, 1))
                item.SubItems.RemoveAt(item.SubItems.Count - 1);
            for (int i = 0; i < columns.Count; i++)
            {
                string text = columns[i].GetStringValue(item.RowObject);
                if (i < item.SubItems.Count)
                    item.SubItems[i].Text = text;
                else
                    item.SubItems.Add(text);
            }
        }

        private bool GetChecked(object model)
        {
            if (BooleanCheckStateGetter != null)
                return BooleanCheckStateGetter(model);
            if (!string.IsNullOrEmpty(CheckedAspectName))
            {
                PropertyInfo pi = model.GetType().GetProperty(CheckedAspectName);
                if (pi != null)
                    return Convert.ToBoolean(pi.GetValue(model, null));
            }
            return false;
        }

        private void OnItemCheck(object sender, ItemCheckEventArgs e)
        {
            if (_building)
                return;
            OLVListItem item = Items[e.Index] as OLVListItem;
            if (item == null)
                return;
            bool newValue = e.NewValue == CheckState.Checked;
            if (BooleanCheckStatePutter != null)
            {
                newValue = BooleanCheckStatePutter(item.RowObject, newValue);
                e.NewValue = newValue ? CheckState.Checked : CheckState.Unchecked;
            }
            else if (!string.IsNullOrEmpty(CheckedAspectName))
            {
                PropertyInfo pi = item.RowObject.GetType().GetProperty(CheckedAspectName);
                if (pi != null && pi.CanWrite)
                    pi.SetValue(item.RowObject, newValue, null);
            }
            // A cell whose aspect follows the check state reads the new state.
            FillTexts(item);
        }
    }

    /// <summary>A typed view of an ObjectListView's models.</summary>
    public class TypedObjectListView<T> where T : class
    {
        private readonly ObjectListView _olv;

        public TypedObjectListView(ObjectListView olv)
        {
            _olv = olv;
        }

        public ObjectListView ListView
        {
            get { return _olv; }
        }

        public T SelectedObject
        {
            get { return _olv.SelectedObject as T; }
            set { _olv.SelectedObject = value; }
        }

        public IList<T> Objects
        {
            get { return _olv.Objects.Cast<T>().ToList(); }
        }
    }

    /// <summary>Shows the models whose text in any shown column contains the given text.</summary>
    public class TextMatchFilter : IModelFilter
    {
        private readonly ObjectListView _olv;
        private readonly string _text;
        private readonly StringComparison _comparison;

        public TextMatchFilter(ObjectListView olv, string text)
            : this(olv, text, StringComparison.InvariantCultureIgnoreCase)
        {
        }

        public TextMatchFilter(ObjectListView olv, string text, StringComparison comparison)
        {
            _olv = olv;
            _text = text ?? string.Empty;
            _comparison = comparison;
        }

        public bool Filter(object modelObject)
        {
            return _olv.Columns.OfType<OLVColumn>().Any(c => c.GetStringValue(modelObject).IndexOf(_text, _comparison) >= 0);
        }
    }

    /// <summary>Marks the text of a TextMatchFilter; kept for its filter only.</summary>
    public class HighlightTextRenderer : IRenderer
    {
        public HighlightTextRenderer(TextMatchFilter filter)
        {
            Filter = filter;
        }

        public TextMatchFilter Filter { get; set; }
    }

    /// <summary>Draws a check box for a bool cell; this replacement leaves it to the ListView.</summary>
    public class CheckStateRenderer : IRenderer
    {
    }

    /// <summary>Labels of the column filter menu, shared by every list.</summary>
    public class FilterMenuBuilder
    {
        public static string APPLY_LABEL = "Apply";
        public static string CLEAR_ALL_FILTERS_LABEL = "Clear All Filters";
        public static string FILTERING_LABEL = "Filtering";
        public static string SELECT_ALL_LABEL = "Select All";
    }
}
