// Stands in for Infragistics.Win's value lists (IValueList, ValueList, its items) and UIElement, the hit-test result of a grid.
using System;
using System.Collections.Generic;
using System.Drawing;

namespace Infragistics.Win
{
    /// <summary>What a grid column can take as its list of choices: a ValueList or an UltraDropDown.</summary>
    public interface IValueList
    {
    }

    public class ValueListItem
    {
        public ValueListItem(object dataValue, string displayText)
        {
            DataValue = dataValue;
            DisplayText = displayText;
        }

        public object DataValue { get; }
        public string DisplayText { get; }
    }

    public class ValueListItemsCollection
    {
        internal readonly List<ValueListItem> Items = new List<ValueListItem>();

        public ValueListItem Add(object dataValue, string displayText)
        {
            var item = new ValueListItem(dataValue, displayText);
            Items.Add(item);
            return item;
        }
    }

    public class ValueList : IValueList
    {
        public ValueList(string key) { Key = key; }

        public string Key { get; }
        public ValueListItemsCollection ValueListItems { get; } = new ValueListItemsCollection();
    }

    public class ValueListsCollection
    {
        private readonly List<ValueList> lists = new List<ValueList>();

        public ValueList this[string key]
        {
            get
            {
                foreach (var list in lists)
                    if (string.Equals(list.Key, key, StringComparison.OrdinalIgnoreCase)) return list;
                throw new ArgumentException("Key not found: " + key, nameof(key));
            }
        }

        public ValueList Add(string key)
        {
            if (Exists(key)) throw new ArgumentException("Key already exists: " + key, nameof(key));
            var list = new ValueList(key);
            lists.Add(list);
            return list;
        }

        public bool Exists(string key)
        {
            return lists.Exists(l => string.Equals(l.Key, key, StringComparison.OrdinalIgnoreCase));
        }
    }

    /// <summary>A place in a grid: the grid itself, or a row and cell found by ElementFromPoint.</summary>
    public class UIElement
    {
        private readonly Func<Point, UIElement> hitTest;
        private readonly object[] context;

        internal UIElement(Func<Point, UIElement> hitTest, params object[] context)
        {
            this.hitTest = hitTest;
            this.context = context;
        }

        /// <summary>The element at a point in the control's client coordinates.</summary>
        public UIElement ElementFromPoint(Point point)
        {
            return hitTest != null ? hitTest(point) : null;
        }

        /// <summary>The row, cell or column this element shows, or null when it shows none of that type.</summary>
        public object GetContext(Type type)
        {
            foreach (var o in context)
                if (o != null && type.IsInstanceOfType(o)) return o;
            return null;
        }
    }
}

namespace Infragistics.Win.Misc
{
    /// <summary>Stands in for Infragistics' UltraLabel: a WinForms label.</summary>
    public class UltraLabel : System.Windows.Forms.Label
    {
    }

    /// <summary>Stands in for Infragistics' UltraButton: a WinForms button.</summary>
    public class UltraButton : System.Windows.Forms.Button
    {
    }
}
