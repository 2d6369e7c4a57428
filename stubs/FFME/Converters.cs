// A stand-in for the value converters of Unosquare FFME (ffme.win, not served), not the real thing:
// the five that the WelneVex player markup names, each usable as a markup extension.
using System;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using System.Windows.Markup;

namespace Unosquare.FFME.Controls.Converters
{
    public abstract class ConverterExtension : MarkupExtension
    {
        public override object ProvideValue(IServiceProvider serviceProvider) { return this; }
    }

    /// <summary>True gives TrueOutput, anything else FalseOutput, as the target type.</summary>
    public class BooleanConverter : ConverterExtension, IValueConverter
    {
        public object TrueOutput { get; set; }
        public object FalseOutput { get; set; }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            var output = value is bool && (bool)value ? TrueOutput : FalseOutput;
            if (output is string && targetType != typeof(string) && targetType != typeof(object))
                return System.ComponentModel.TypeDescriptor.GetConverter(targetType).ConvertFromInvariantString((string)output);
            return output;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture) { throw new NotSupportedException(); }
    }

    /// <summary>A media state as the text of its button.</summary>
    public class EnumToIconConverter : ConverterExtension, IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return value == null ? string.Empty : value.ToString();
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture) { throw new NotSupportedException(); }
    }

    /// <summary>Visible only when every value is Visible or True.</summary>
    public class MultiplyVisibilityConverter : ConverterExtension, IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            var visible = values.All(v => (v is Visibility && (Visibility)v == Visibility.Visible) || (v is bool && (bool)v));
            return visible ? Visibility.Visible : Visibility.Collapsed;
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture) { throw new NotSupportedException(); }
    }

    /// <summary>A position as seconds for a slider.</summary>
    public class ProgressToPositionConverter : ConverterExtension, IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return value is TimeSpan ? ((TimeSpan)value).TotalSeconds : 0d;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return TimeSpan.FromSeconds(System.Convert.ToDouble(value, CultureInfo.InvariantCulture));
        }
    }

    /// <summary>A position or duration as h:mm:ss.</summary>
    public class TimeSpanFormatConverter : ConverterExtension, IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value is Duration) value = ((Duration)value).HasTimeSpan ? ((Duration)value).TimeSpan : TimeSpan.Zero;
            return value is TimeSpan ? ((TimeSpan)value).ToString(@"h\:mm\:ss", CultureInfo.InvariantCulture) : string.Empty;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture) { throw new NotSupportedException(); }
    }
}
