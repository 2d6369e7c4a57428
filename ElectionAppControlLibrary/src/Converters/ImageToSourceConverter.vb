Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media.Imaging

Namespace Converters
''' <summary>
''' Turns a file name or URI string into a BitmapImage for an image source.
''' </summary>
Public Class ImageToSourceConverter
    Implements IValueConverter
    ''' <summary>
    ''' A non-null value must be a String, because any other type throws at the DirectCast below.
    ''' </summary>
    Private Function IValueConverter_Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        ' Because the filename can be empty we need to make sure that you check this or you'll get an error that
        ' the URI cannot be relative if this is empty.
        If value Is Nothing OrElse value Is String.Empty Then
            ' Returning Nothing leaves the image empty instead of failing the binding.
            Return Nothing
        End If

        ' Assuming that the value is the filename, an URI object is created with the filename. This means
        ' you have to store your images in XAML applications in the root of the application and just write
        ' down the name of the image in the series ImageUri property. UriKind.RelativeOrAbsolute takes assure
        ' that the URI class assumes no default scheme.
        Dim imageSource = New Uri(DirectCast(value, String), UriKind.RelativeOrAbsolute)

        ' Return a new BitmapImage with the URI specified above.
        Return New BitmapImage(imageSource)
    End Function

    Private Function IValueConverter_ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

End Class
End Namespace
