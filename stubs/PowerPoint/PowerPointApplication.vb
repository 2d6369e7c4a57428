' A stand-in for OfficeAutomationLibrary.PowerPointApplication, which renders slides through
' PowerPoint (a host program that is not here). This is not the real thing: it writes one blank
' image per slide of the given deck, sized after the deck's slide size.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO.Compression
Imports System.Text.RegularExpressions
Imports System.Xml.Linq

Public Class PowerPointApplication

    ''' <summary>
    ''' Writes Slide1.JPG, Slide2.JPG, ... into the folder and returns the slide count.
    ''' </summary>
    Public Function CreateImageFilesFromSlides(ByVal PowerPointFileFullPathName As String, ByVal OutputFolderName As String,
                                               ByVal ClearOutputFolderFirst As Boolean) As Integer
        Return CreateBlankSlideImages(PowerPointFileFullPathName, OutputFolderName, ClearOutputFolderFirst, ImageFormat.Jpeg, ".JPG")
    End Function

    Public Shared Function CreateBlankSlideImages(ByVal deckPath As String, ByVal folder As String, ByVal clearFolderFirst As Boolean,
                                                  ByVal format As ImageFormat, ByVal extension As String) As Integer
        If Not File.Exists(deckPath) Then Throw New FileNotFoundException("No presentation: " & deckPath, deckPath)
        If clearFolderFirst AndAlso Directory.Exists(folder) Then
            For Each oldImage In Directory.GetFiles(folder, "Slide*" & extension)
                File.Delete(oldImage)
            Next
        End If
        Directory.CreateDirectory(folder)

        Dim slideCount As Integer
        Dim width As Integer = 960
        Dim height As Integer = 720
        Using deck As ZipArchive = ZipFile.OpenRead(deckPath)
            slideCount = deck.Entries.Where(Function(e) Regex.IsMatch(e.FullName, "^ppt/slides/slide\d+\.xml$")).Count()
            Dim presentationEntry = deck.GetEntry("ppt/presentation.xml")
            If presentationEntry IsNot Nothing Then
                Using stream = presentationEntry.Open()
                    Dim slideSize = XDocument.Load(stream).Descendants().FirstOrDefault(Function(x) x.Name.LocalName = "sldSz")
                    ' EMU to pixels at 96 dpi.
                    If slideSize IsNot Nothing Then
                        width = CInt(CLng(slideSize.Attribute("cx").Value) \ 9525)
                        height = CInt(CLng(slideSize.Attribute("cy").Value) \ 9525)
                    End If
                End Using
            End If
        End Using

        For slideNumber As Integer = 1 To slideCount
            Using image As New Bitmap(width, height)
                Using canvas As Graphics = Graphics.FromImage(image)
                    canvas.Clear(Color.White)
                End Using
                ' Through a managed stream, so that the folder's path is read as the rest of the program reads it.
                Using imageFile As FileStream = File.Create(Path.Combine(folder, "Slide" & slideNumber & extension))
                    image.Save(imageFile, format)
                End Using
            End Using
        Next
        Return slideCount
    End Function
End Class
