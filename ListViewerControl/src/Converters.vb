' Converts bound values for WPF bindings into visibility states, margins, list heights, scaled
' sizes and bitmap images. The multi-value converters read their inputs by position, so the order
' of the bindings feeding them matters. Option Compare Text makes the "True" string tests below
' case-insensitive. Without Option Strict, the arithmetic and method calls on Object values are
' resolved at run time. Only the generic boolean and scaling converters implement ConvertBack; the
' others throw, so they suit one-way bindings only.
Option Compare Text

Option Explicit On

Imports System
Imports System.Globalization
Imports System.ComponentModel
Imports System.IO

Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

'A boolean to visibility converter
Friend Class GenericBooleanConverter
    Implements IValueConverter
    ''' <summary>
    ''' Values returned for true and false; each is run through the target type's TypeDescriptor
    ''' converter, so a string such as "Collapsed" becomes a Visibility when the target is
    ''' Visibility.
    ''' </summary>
    Public Property TrueValue As Object
    Public Property FalseValue As Object
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' CBool(Nothing) is False, so a null source yields FalseValue.
        Return TypeDescriptor.GetConverter(targetType).ConvertFrom(If(CBool(value), TrueValue, FalseValue))
    End Function
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Yields True only when the incoming value equals TrueValue converted to the target type;
        ' every other value, including FalseValue, yields False.
        Return TypeDescriptor.GetConverter(targetType).ConvertFrom(TrueValue).Equals(value)
    End Function
End Class

'A multivalueconverter for the Image left space and image available space
Friend Class ImageLeftSpaceToMarginConvertor
    Implements IMultiValueConverter
    ''' <summary>
    ''' values(0) is the available space and values(1) is the image's left space, in that order.
    ''' </summary>
    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        Dim dblCornerMargin As Double = 0
        Dim dblAvailableSpace As Double = CDbl(values(0))
        Dim dblImageLeftSpace As Double = CDbl(values(1))

        ' A zero in either input skips the centring math and gives a left margin of 0.
        If dblImageLeftSpace = 0 OrElse dblAvailableSpace = 0 Then Return New Thickness(dblCornerMargin, -1, 0, 0)

        ' Centres the gap, less a fixed 3.3 offset: available 100 and left space 60 give (100 -
        ' 60) / 2 - 3.3 = 16.7, with the top always pulled up by 1.
        dblCornerMargin = (dblAvailableSpace - dblImageLeftSpace) / 2 - 3.3

        Return New Thickness(dblCornerMargin, -1, 0, 0)

    End Function
    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class

'A boolean to collapsedvisibility converter
Friend Class InverseBooleanToVisibiltyCollapsedConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim boolConvert As Object
        If value IsNot Nothing Then
            ' With Option Compare Text, "true" and "TRUE" also match, and any other text counts as
            ' false.
            If value.ToString = "True" Then
                boolConvert = Visibility.Collapsed
            Else
                boolConvert = Visibility.Visible
            End If
        Else
            ' Null hides the element, the same as a true value.
            boolConvert = Visibility.Collapsed
        End If

        Return boolConvert
    End Function
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class

'A boolean to collapsedvisibility converter
Friend Class BooleanToVisibiltyCollapsedConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim boolConvert As Object
        If value IsNot Nothing Then
            If value.ToString = "True" Then
                boolConvert = Visibility.Visible
            Else
                boolConvert = Visibility.Collapsed
            End If
        Else
            ' Null is treated the same as false.
            boolConvert = Visibility.Collapsed
        End If

        Return boolConvert
    End Function
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class

'A boolean to visibility converter
Friend Class BooleanToVisibiltyConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim boolConvert As Object
        If value IsNot Nothing Then
            If value.ToString = "True" Then
                boolConvert = Visibility.Visible
            Else
                ' False uses Hidden, which keeps the element's layout space, while null uses
                ' Collapsed, which frees it.
                boolConvert = Visibility.Hidden
            End If
        Else
            boolConvert = Visibility.Collapsed
        End If

        Return boolConvert
    End Function
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class

Friend Class ListViewerLbxHeightConverter
    Implements IMultiValueConverter
    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        Dim height As Object

        ' Subtracts values(1) from values(0) at run time: 300 and 50 give 250, while 40 and 50
        ' give -10, which is replaced by 0.
        If values(0) - values(1) > -1 Then
            height = values(0) - values(1)
        Else
            height = 0
        End If

        Return height

    End Function
    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class

Friend Class Point2Converter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Scales to a fifth, so 500 becomes 100; ConvertBack divides by the same factor to turn
        ' 100 back into 500.
        Return value * 0.2
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return value / 0.2
    End Function
End Class

Friend Class Point3Converter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Scales by 0.33, so 300 becomes 99; ConvertBack turns 99 back into 300.
        Return value * 0.33
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return value / 0.33
    End Function
End Class

Friend Class BMapToBMapImageConverter
    Implements IValueConverter

    ''' <summary>
    ''' Re-encodes a System.Drawing bitmap as PNG in memory so WPF can decode it as a BitmapImage.
    ''' </summary>
    Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        Dim myStream As New MemoryStream
        value.Save(myStream, System.Drawing.Imaging.ImageFormat.Png)
        Dim myImage As New BitmapImage
        myImage.BeginInit()
        ' Rewinds after Save, which leaves the position at the end; otherwise the BitmapImage
        ' would read from the end and find no image data.
        myStream.Seek(0, SeekOrigin.Begin)
        myImage.StreamSource = myStream
        ' EndInit decodes the stream, and the image is then returned.
        myImage.EndInit()

        Return myImage

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
