' Holds what a video report viewer needs: the video path, series titles and colours, and data
' points and keypad responses grouped under ULong keys.
Imports System.Collections.Concurrent

Public Class VideoReportViewerDataModel
    Public VideoPath As String = String.Empty
    Public Series As New List(Of SeriesInfo)
    ''' <summary>
    ''' Both dictionaries map a ULong key to a list and allow access from several threads at once.
    ''' </summary>
    Public DataPoints As New ConcurrentDictionary(Of ULong, List(Of DataPointInfo))
    Public ResponseInfo As New ConcurrentDictionary(Of ULong, List(Of ResponseInfo))

    Public UseWindowsMediaPlayer As Boolean

End Class

Public Class DataPointInfo
    Public PointValue As Double = 0.0
    Public SeriesTitle As String = String.Empty
End Class

Public Class SeriesInfo
    Public SeriesTitle As String = String.Empty
    ''' <summary>
    ''' A series with no colour set is drawn with a white brush.
    ''' </summary>
    Public SeriesColor As Windows.Media.Brush = Windows.Media.Brushes.White
End Class

Public Class ResponseInfo
    Public KeypadId As String = String.Empty
    Public SelectedOption As Integer = 0
    Public GroupName As String = String.Empty
End Class
