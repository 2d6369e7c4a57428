// A stand-in for WpfChosenControl.ChosenControl (third-party "Chosen" multi-select, not served), not the real thing:
// a list of check-able items; every change of the checked set is reported with the checked items.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace WpfChosenControl
{
    public delegate void ChosenSelectionChangedEventHandler(List<object> selectedItems);

    public class ChosenControl : UserControl
    {
        public static readonly DependencyProperty ItemsSourceProperty =
            DependencyProperty.Register("ItemsSource", typeof(IEnumerable), typeof(ChosenControl),
                new FrameworkPropertyMetadata(null, (d, e) => ((ChosenControl)d)._list.ItemsSource = (IEnumerable)e.NewValue));

        public static readonly DependencyProperty DisplayMemberPathProperty =
            DependencyProperty.Register("DisplayMemberPath", typeof(string), typeof(ChosenControl),
                new FrameworkPropertyMetadata(string.Empty, (d, e) => ((ChosenControl)d)._list.DisplayMemberPath = (string)e.NewValue));

        private readonly ListBox _list = new ListBox { SelectionMode = SelectionMode.Multiple };

        public event ChosenSelectionChangedEventHandler SelectionChanged;

        public ChosenControl()
        {
            Content = _list;
            _list.SelectionChanged += (s, e) => SelectionChanged?.Invoke(SelectedItems);
        }

        public IEnumerable ItemsSource
        {
            get { return (IEnumerable)GetValue(ItemsSourceProperty); }
            set { SetValue(ItemsSourceProperty, value); }
        }

        public string DisplayMemberPath
        {
            get { return (string)GetValue(DisplayMemberPathProperty); }
            set { SetValue(DisplayMemberPathProperty, value); }
        }

        public List<object> SelectedItems
        {
            get { return _list.SelectedItems.Cast<object>().ToList(); }
        }
    }
}
