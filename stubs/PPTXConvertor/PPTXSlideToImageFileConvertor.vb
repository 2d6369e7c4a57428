' A stand-in for PPTXConvertor.PPTXSlideToImageFileConvertor, which renders slides through a
' PowerPoint process (a host program that is not here). This is not the real thing: it writes one
' blank image per slide of the given deck.
Imports System.Drawing.Imaging
Imports PPTXConvertor.ConvertorEnums

Namespace ConvertorEnums
    Public Enum ImageFileType
        JPG
        Jpeg = JPG
        PNG
    End Enum
End Namespace

Public Class PPTXSlideToImageFileConvertor
    Private _FileName As String

    Public Sub SetFileName(ByVal PPTXFileName As String)
        _FileName = PPTXFileName
    End Sub

    ''' <summary>
    ''' Writes Slide1.JPG (or .PNG), Slide2, ... into the folder and returns the slide count.
    ''' </summary>
    Public Function CreateImageFilesFromSlides(ByVal OutputFolderName As String, ByVal ClearOutputFolderFirst As Boolean,
                                               Optional ByVal FileType As ImageFileType = ImageFileType.JPG) As Integer
        If FileType = ImageFileType.PNG Then
            Return OfficeAutomationLibrary.PowerPointApplication.CreateBlankSlideImages(_FileName, OutputFolderName, ClearOutputFolderFirst, ImageFormat.Png, ".PNG")
        End If
        Return OfficeAutomationLibrary.PowerPointApplication.CreateBlankSlideImages(_FileName, OutputFolderName, ClearOutputFolderFirst, ImageFormat.Jpeg, ".JPG")
    End Function

    ''' <summary>
    ''' There is no PowerPoint process to close.
    ''' </summary>
    Public Sub ClosePPTProcessSafely()
    End Sub
End Class
