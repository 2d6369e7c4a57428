// A stand-in for De.TorstenMandelkow.MetroChart (charting library, not served), not the real thing:
// PieChart, ClusteredColumnChart and ClusteredBarChart show each series as a list of "label value" bars.
using System.Collections;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace De.TorstenMandelkow.MetroChart
{
    /// <summary>Palette entries: one ResourceDictionary per colour.</summary>
    public class ResourceDictionaryCollection : ObservableCollection<ResourceDictionary>
    {
    }

    public class ChartSeries : FrameworkElement
    {
        public static readonly DependencyProperty ItemsSourceProperty =
            DependencyProperty.Register("ItemsSource", typeof(IEnumerable), typeof(ChartSeries),
                new FrameworkPropertyMetadata(null, OnSeriesChanged));
        public static readonly DependencyProperty DisplayMemberProperty =
            DependencyProperty.Register("DisplayMember", typeof(string), typeof(ChartSeries),
                new FrameworkPropertyMetadata(null, OnSeriesChanged));
        public static readonly DependencyProperty ValueMemberProperty =
            DependencyProperty.Register("ValueMember", typeof(string), typeof(ChartSeries),
                new FrameworkPropertyMetadata(null, OnSeriesChanged));
        public static readonly DependencyProperty SeriesTitleProperty =
            DependencyProperty.Register("SeriesTitle", typeof(string), typeof(ChartSeries),
                new FrameworkPropertyMetadata(null, OnSeriesChanged));
        public static readonly DependencyProperty BorderBrushProperty =
            DependencyProperty.Register("BorderBrush", typeof(Brush), typeof(ChartSeries));

        public IEnumerable ItemsSource { get { return (IEnumerable)GetValue(ItemsSourceProperty); } set { SetValue(ItemsSourceProperty, value); } }
        public string DisplayMember { get { return (string)GetValue(DisplayMemberProperty); } set { SetValue(DisplayMemberProperty, value); } }
        public string ValueMember { get { return (string)GetValue(ValueMemberProperty); } set { SetValue(ValueMemberProperty, value); } }
        public string SeriesTitle { get { return (string)GetValue(SeriesTitleProperty); } set { SetValue(SeriesTitleProperty, value); } }
        public Brush BorderBrush { get { return (Brush)GetValue(BorderBrushProperty); } set { SetValue(BorderBrushProperty, value); } }

        internal ChartBase Owner { get; set; }

        private static void OnSeriesChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var series = (ChartSeries)d;
            if (e.OldValue is INotifyCollectionChanged oldItems) oldItems.CollectionChanged -= series.OnItemsChanged;
            if (e.Property == ItemsSourceProperty && e.NewValue is INotifyCollectionChanged newItems) newItems.CollectionChanged += series.OnItemsChanged;
            series.Owner?.Redraw();
        }

        private void OnItemsChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            Owner?.Redraw();
        }
    }

    public abstract class ChartBase : UserControl
    {
        private readonly StackPanel _panel = new StackPanel();

        protected ChartBase()
        {
            Series = new ObservableCollection<ChartSeries>();
            Series.CollectionChanged += (s, e) =>
            {
                if (e.NewItems != null)
                {
                    foreach (ChartSeries series in e.NewItems)
                    {
                        series.Owner = this;
                        AddLogicalChild(series);
                    }
                }
                Redraw();
            };
            Content = _panel;
        }

        public ObservableCollection<ChartSeries> Series { get; private set; }

        internal void Redraw()
        {
            _panel.Children.Clear();
            foreach (var series in Series)
            {
                if (!string.IsNullOrEmpty(series.SeriesTitle))
                    _panel.Children.Add(new TextBlock { Text = series.SeriesTitle, FontWeight = FontWeights.Bold });
                if (series.ItemsSource == null) continue;
                foreach (var item in series.ItemsSource)
                {
                    var label = Read(item, series.DisplayMember);
                    var value = Read(item, series.ValueMember);
                    double width;
                    double.TryParse(value?.ToString(), out width);
                    var row = new StackPanel { Orientation = Orientation.Horizontal };
                    row.Children.Add(new TextBlock { Text = (label ?? item)?.ToString(), MinWidth = 40 });
                    // Each bar is simply its value times two pixels wide, with no scaling to the
                    // largest value, and all three chart types draw alike, whereas MetroChart
                    // sizes its shapes against the data and draws real pies, columns and bars.
                    row.Children.Add(new Border { Width = System.Math.Max(0, width) * 2, Height = 12, Background = Brushes.SteelBlue, Margin = new Thickness(4, 0, 4, 0) });
                    row.Children.Add(new TextBlock { Text = value?.ToString() });
                    _panel.Children.Add(row);
                }
            }
        }

        private static object Read(object item, string member)
        {
            if (item == null || string.IsNullOrEmpty(member)) return null;
            var property = item.GetType().GetProperty(member);
            return property?.GetValue(item, null);
        }
    }

    public class PieChart : ChartBase { }

    public class ClusteredColumnChart : ChartBase { }

    public class ClusteredBarChart : ChartBase { }
}
