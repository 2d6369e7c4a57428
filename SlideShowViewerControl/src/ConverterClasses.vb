' Defines WPF binding value converters that turn bound values into visibility, corner-radius text,
' margin text or scaled numbers. Each class is stateless and independent of the others. A binding
' calls Convert on the way to the view and ConvertBack on the way back. The margin and scaling
' converters do late-bound arithmetic on the Object value, so the result type follows the runtime
' type of what is bound. The corner and margin converters hand back strings rather than typed
' structures.
Imports System.Windows
Imports System.Windows.Data
Imports System.Globalization

''' <summary>
''' Maps True to Visible and False to Hidden. Hidden keeps the element's layout space, unlike
''' Collapsed, so surrounding elements don't shift when it toggles.
''' </summary>
Public Class BooleanToVisibilityConverterMultiSeries
    Implements IValueConverter

    Public Function Convert(ByVal value As Object,
                            ByVal targetType As Type,
                            ByVal parameter As Object,
                            ByVal culture As CultureInfo) As Object _
        Implements IValueConverter.Convert
        ' CBool accepts a Boolean, a number (nonzero is True) or text such as "True". Nothing
        ' converts to False and so yields Hidden, while text that isn't a Boolean or a number
        ' throws InvalidCastException.
        If CBool(value) Then
            Return Visibility.Visible
        Else
            Return Visibility.Hidden
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object,
                                ByVal targetType As Type,
                                ByVal parameter As Object,
                                ByVal culture As CultureInfo) As Object _
        Implements IValueConverter.ConvertBack
        ' Only Visible maps back to True; Hidden and Collapsed both give False. A round trip that
        ' starts at Collapsed therefore comes back as Hidden.
        If value.Equals(Visibility.Visible) Then
            Return True
        Else
            Return False
        End If
    End Function

End Class

''' <summary>
''' Inverse of the class above: True hides the element and False shows it, again using Hidden rather
''' than Collapsed.
''' </summary>
Public Class ReverseBooleanToVisibilityConverterMultiSeries
    Implements IValueConverter

    Public Function Convert(ByVal value As Object,
                            ByVal targetType As Type,
                            ByVal parameter As Object,
                            ByVal culture As CultureInfo) As Object _
        Implements IValueConverter.Convert
        If CBool(value) Then
            Return Visibility.Hidden
        Else
            Return Visibility.Visible
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object,
                                ByVal targetType As Type,
                                ByVal parameter As Object,
                                ByVal culture As CultureInfo) As Object _
        Implements IValueConverter.ConvertBack
        ' Visible gives False and every other Visibility gives True, mirroring Convert so that
        ' False goes to Visible and back to False.
        If value.Equals(Visibility.Visible) Then
            Return False
        Else
            Return True
        End If
    End Function

End Class

''' <summary>
''' Builds corner-radius text that rounds only the right side. In the order top-left, top-right,
''' bottom-right, bottom-left, a value of 8 gives "0, 8, 8, 0".
''' </summary>
Friend Class RightCornerRadiusConverter
    Implements IValueConverter
    Public Function Convert(value As Object,
                            targetType As Type,
                            parameter As Object,
                            culture As Globalization.CultureInfo) _
       As Object _
       Implements IValueConverter.Convert
        ' The value is formatted with the current culture, so a whole number such as 8 appears
        ' exactly as bound.
        Return String.Format("0, {0}, {0}, 0", value)
    End Function

    Public Function ConvertBack(ByVal value As Object,
                                targetType As Type,
                                ByVal parameter As Object,
                                Culture As CultureInfo) _
       As Object _
       Implements IValueConverter.ConvertBack
        Return DirectCast(value, Integer)
    End Function
End Class

''' <summary>
''' Rounds only the top corners, so a value of 6 gives "6, 6, 0, 0" and the bottom edge stays
''' square.
''' </summary>
Friend Class TopCornerRadiusConverter
    Implements IValueConverter

    Public Function Convert(value As Object,
                            targetType As Type,
                            parameter As Object,
                            culture As Globalization.CultureInfo) _
        As Object _
        Implements IValueConverter.Convert
        'top left, top right, bottom right, bottom left
        Return String.Format("{0}, {0}, 0, 0", value)
    End Function

    Public Function ConvertBack(value As Object,
                                targetType As Type,
                                parameter As Object,
                                culture As Globalization.CultureInfo) _
        As Object _
        Implements IValueConverter.ConvertBack
        Return DirectCast(value, Integer)
    End Function
End Class

'Used to position text after calculating half of the text block
Friend Class IntegerToHorizontalMarginConverter
    Implements IValueConverter

    ''' <summary>
    ''' Dividing the late-bound value by 2 yields a Double, so 30 gives "15,0,15,0" and 7 gives
    ''' "3.5,0,3.5,0" in every culture.
    ''' </summary>
    Public Function Convert(value As Object,
                            targetType As Type,
                            parameter As Object,
                            culture As Globalization.CultureInfo) _
        As Object _
        Implements IValueConverter.Convert
        ' left, top , right, bottom 
        Return String.Format(CultureInfo.InvariantCulture, "{0},0,{0},0", value / 2)
    End Function

    Public Function ConvertBack(value As Object,
                                targetType As Type,
                                parameter As Object,
                                culture As Globalization.CultureInfo) _
        As Object _
        Implements IValueConverter.ConvertBack
        Return DirectCast(value, Integer)
    End Function

End Class

'Used to position text after calculating half of the text block
Friend Class IntegerToVerticalMarginConverter
    Implements IValueConverter

    ''' <summary>
    ''' Vertical counterpart of the horizontal margin converter. Half the value goes to the top and
    ''' bottom, so 30 gives "0,15,0,15" and 7 gives "0,3.5,0,3.5". The invariant culture keeps the
    ''' decimal separator a dot.
    ''' </summary>
    Public Function Convert(value As Object,
                            targetType As Type,
                            parameter As Object,
                            culture As Globalization.CultureInfo) _
        As Object _
        Implements IValueConverter.Convert
        ' left, top , right, bottom 
        Return String.Format(CultureInfo.InvariantCulture, "0,{0},0,{0}", value / 2)
    End Function

    Public Function ConvertBack(value As Object,
                                targetType As Type,
                                parameter As Object,
                                culture As Globalization.CultureInfo) _
        As Object _
        Implements IValueConverter.ConvertBack
        Return DirectCast(value, Integer)
    End Function
End Class

''' <summary>
''' Scales the bound value by 0.1 and divides by 0.1 on the way back, so 50 becomes 5 and 5 returns
''' to about 50. Late binding makes an Integer input come out as a Double.
''' </summary>
Friend Class Point15Converter
    Implements IValueConverter

    Public Function Convert(value As Object,
                            targetType As Type,
                            parameter As Object,
                            culture As Globalization.CultureInfo) _
        As Object _
        Implements IValueConverter.Convert
        Return value * 0.1
    End Function

    Public Function ConvertBack(value As Object,
                                targetType As Type,
                                parameter As Object,
                                culture As Globalization.CultureInfo) _
        As Object _
        Implements IValueConverter.ConvertBack
        Return value / 0.1
    End Function
End Class

''' <summary>
''' Same pattern with a factor of 0.2: 40 becomes 8, and 8 returns to about 40.
''' </summary>
Friend Class Point2Converter
    Implements IValueConverter

    Public Function Convert(value As Object,
                            targetType As Type,
                            parameter As Object,
                            culture As Globalization.CultureInfo) _
        As Object _
        Implements IValueConverter.Convert
        Return value * 0.2
    End Function

    Public Function ConvertBack(value As Object,
                                targetType As Type,
                                parameter As Object,
                                culture As Globalization.CultureInfo) _
        As Object _
        Implements IValueConverter.ConvertBack
        Return value / 0.2
    End Function
End Class

''' <summary>
''' Same pattern with 0.9: 100 becomes 90. Because ConvertBack divides by 0.9, inputs that aren't
''' multiples of 0.9 come back as fractions, for example 10 becomes about 11.11.
''' </summary>
Friend Class Point9Converter
    Implements IValueConverter

    Public Function Convert(value As Object,
                            targetType As Type,
                            parameter As Object,
                            culture As Globalization.CultureInfo) _
        As Object _
        Implements IValueConverter.Convert
        Return value * 0.9
    End Function

    Public Function ConvertBack(value As Object,
                                targetType As Type,
                                parameter As Object,
                                culture As Globalization.CultureInfo) _
       As Object _
       Implements IValueConverter.ConvertBack
        Return value / 0.9
    End Function
End Class
