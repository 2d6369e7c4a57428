// A stand-in for Extended.Wpf.Toolkit (Xceed.Wpf.Toolkit, not served), not the real thing: plain WPF controls
// with the members the election library's XAML and code use (CheckComboBox, ColorPicker, ColorCanvas, IntegerUpDown).
using System.Collections;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using System.Windows.Media;
using Xceed.Wpf.Toolkit.Primitives;

[assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit")]
[assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit.Primitives")]

namespace Xceed.Wpf.Toolkit.Primitives
{
    public class ItemSelectionChangedEventArgs : RoutedEventArgs
    {
        public ItemSelectionChangedEventArgs(RoutedEvent routedEvent, object source, object item, bool isSelected)
            : base(routedEvent, source)
        {
            Item = item;
            IsSelected = isSelected;
        }

        public object Item { get; private set; }
        public bool IsSelected { get; private set; }
    }

    public delegate void ItemSelectionChangedEventHandler(object sender, ItemSelectionChangedEventArgs e);
}

namespace Xceed.Wpf.Toolkit
{
    /// <summary>A combo box whose items are checked on and off; SelectedItems holds the checked ones.</summary>
    public class CheckComboBox : ItemsControl
    {
        public static readonly RoutedEvent ItemSelectionChangedEvent = EventManager.RegisterRoutedEvent(
            "ItemSelectionChanged", RoutingStrategy.Bubble, typeof(ItemSelectionChangedEventHandler), typeof(CheckComboBox));

        /// <summary>
        /// Only stored in this stub; nothing reads it. In the real control it governs how the
        /// Select All item selects items.
        /// </summary>
        public static readonly DependencyProperty SelectItemsOnSelectAllProperty = DependencyProperty.Register(
            "SelectItemsOnSelectAll", typeof(bool), typeof(CheckComboBox), new PropertyMetadata(false));

        private readonly ObservableCollection<object> _selectedItems = new ObservableCollection<object>();

        /// <summary>
        /// The stub shows no check boxes or drop-down, unlike the real CheckComboBox. Items are
        /// checked only by code changing SelectedItems, and each item added or removed raises one
        /// ItemSelectionChanged.
        /// </summary>
        public CheckComboBox()
        {
            _selectedItems.CollectionChanged += (s, e) =>
            {
                if (e.NewItems != null)
                    foreach (var item in e.NewItems) RaiseEvent(new ItemSelectionChangedEventArgs(ItemSelectionChangedEvent, this, item, true));
                if (e.OldItems != null)
                    foreach (var item in e.OldItems) RaiseEvent(new ItemSelectionChangedEventArgs(ItemSelectionChangedEvent, this, item, false));
            };
        }

        public IList SelectedItems { get { return _selectedItems; } }

        public bool SelectItemsOnSelectAll
        {
            get { return (bool)GetValue(SelectItemsOnSelectAllProperty); }
            set { SetValue(SelectItemsOnSelectAllProperty, value); }
        }

        public event ItemSelectionChangedEventHandler ItemSelectionChanged
        {
            add { AddHandler(ItemSelectionChangedEvent, value); }
            remove { RemoveHandler(ItemSelectionChangedEvent, value); }
        }
    }

    /// <summary>Holds a chosen colour; SelectedColorChanged tells of each change.</summary>
    public class ColorCanvas : Control
    {
        /// <summary>
        /// The stub draws nothing, and neither it nor ColorPicker offers the real controls' colour
        /// editor or drop-down. The colour changes only through SelectedColor, and each change
        /// raises SelectedColorChanged.
        /// </summary>
        public static readonly RoutedEvent SelectedColorChangedEvent = EventManager.RegisterRoutedEvent(
            "SelectedColorChanged", RoutingStrategy.Bubble, typeof(RoutedPropertyChangedEventHandler<Color?>), typeof(ColorCanvas));

        public static readonly DependencyProperty SelectedColorProperty = DependencyProperty.Register(
            "SelectedColor", typeof(Color?), typeof(ColorCanvas),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, OnSelectedColorChanged));

        public Color? SelectedColor
        {
            get { return (Color?)GetValue(SelectedColorProperty); }
            set { SetValue(SelectedColorProperty, value); }
        }

        public event RoutedPropertyChangedEventHandler<Color?> SelectedColorChanged
        {
            add { AddHandler(SelectedColorChangedEvent, value); }
            remove { RemoveHandler(SelectedColorChangedEvent, value); }
        }

        private static void OnSelectedColorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var control = (UIElement)d;
            control.RaiseEvent(new RoutedPropertyChangedEventArgs<Color?>((Color?)e.OldValue, (Color?)e.NewValue, SelectedColorChangedEvent));
        }
    }

    /// <summary>A drop-down colour chooser: the same chosen colour as ColorCanvas.</summary>
    public class ColorPicker : ColorCanvas
    {
    }

    /// <summary>A whole-number box with Minimum and Maximum; Value is Nothing when empty.</summary>
    public class IntegerUpDown : Control
    {
        /// <summary>
        /// No text box or spin buttons here, unlike the real IntegerUpDown. Value changes only
        /// through code or binding, and CoerceValue clamps it to Minimum and Maximum: with Maximum
        /// 10, setting 12 stores 10.
        /// </summary>
        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register(
            "Value", typeof(int?), typeof(IntegerUpDown),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, null, CoerceValue));

        public static readonly DependencyProperty MinimumProperty = DependencyProperty.Register(
            "Minimum", typeof(int), typeof(IntegerUpDown), new PropertyMetadata(int.MinValue));

        public static readonly DependencyProperty MaximumProperty = DependencyProperty.Register(
            "Maximum", typeof(int), typeof(IntegerUpDown), new PropertyMetadata(int.MaxValue));

        public int? Value
        {
            get { return (int?)GetValue(ValueProperty); }
            set { SetValue(ValueProperty, value); }
        }

        public int Minimum
        {
            get { return (int)GetValue(MinimumProperty); }
            set { SetValue(MinimumProperty, value); }
        }

        public int Maximum
        {
            get { return (int)GetValue(MaximumProperty); }
            set { SetValue(MaximumProperty, value); }
        }

        private static object CoerceValue(DependencyObject d, object value)
        {
            if (value == null) return null;
            var box = (IntegerUpDown)d;
            var number = (int)value;
            if (number < box.Minimum) return box.Minimum;
            if (number > box.Maximum) return box.Maximum;
            return number;
        }
    }
}
