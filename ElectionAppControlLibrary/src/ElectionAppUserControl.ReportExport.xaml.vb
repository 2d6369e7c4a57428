' Saves the participant list for reports, exports vote data as JPG screenshots, and renders an
' element into a JPG file. Saves run one at a time under _SaveParticipantsSemaphore. Callers can
' either wait for a running save or skip when one is busy. The paged export steps through the
' participant view one page at a time, writes a numbered image for each page, updates
' ScreenshotProgress, and returns to page 1 when done.
#Region "Imports"
#If DEBUG Then
Imports System.Diagnostics
#End If
Imports System.Drawing.Printing
Imports System.IO
Imports System.Printing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports PollHubProxyForWPF
Imports PollModels

#End Region

Partial Public Class ElectionAppUserControl
        Inherits UserControl

#Region "Private Methods"
        ''' <summary>
        ''' When waitForCurrentSave is False, the zero-timeout Wait returns at once if another save
        ''' holds the semaphore, so overlapping background saves are dropped rather than queued. The
        ''' semaphore is released only when this call actually took it.
        ''' </summary>
        Private Async Function SaveParticipantsForReportsAsync(waitForCurrentSave As Boolean) As Task
            Dim lockTaken As Boolean = False
            Try
                If waitForCurrentSave Then
                    Await _SaveParticipantsSemaphore.WaitAsync()
                    lockTaken = True
                Else
                    lockTaken = _SaveParticipantsSemaphore.Wait(0)
                    If lockTaken = False Then
                        Exit Function
                    End If
                End If

                ' The list is copied on the calling thread so that the background task saves a
                ' fixed snapshot and never enumerates MyParticipants itself.
                Dim CapturedParticipants = MyParticipants.ToList

                ' If there is no polling session, the null-conditional operator passes Nothing as
                ' the session key.
                Await Task.Run(Sub() SaveParticipantsInfo(_MyPollingSession?.SessionKey, CapturedParticipants))
            Finally
                If lockTaken Then
                    _SaveParticipantsSemaphore.Release()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Stops any pending debounced save first, then waits for any save already running before
        ''' saving, so the data on disk is current when this returns.
        ''' </summary>
        Private Async Function FlushParticipantsForReportsAsync() As Task

            If _saveDebounceTimer IsNot Nothing Then
                _saveDebounceTimer.Stop()
            End If
            Await SaveParticipantsForReportsAsync(True)
        End Function

        Private Async Function ExportVoteDataAsScreenShotsAsync(ExportFolder As String) As Task
            Try

                Dim ProgressActivity As Integer = 0

                If Not Directory.Exists(ExportFolder) Then
                    Directory.CreateDirectory(ExportFolder)
                End If

                CurrentPage = 1

                Await Task.Delay(10)

                LoadParticipantView(FirstParticipantOrdinalToDisplay, NumberOfParticipantsToDisplay, True)
                ' Progress counts pages already shown. With TotalPages = 4, it starts at 25,
                ' reaches 50 after Image1, and after Image4 is capped by Math.Min at 100 instead
                ' of 125.
                ScreenshotProgress = 1 / CDbl(TotalPages) * 100
                Await Task.Delay(10)

                ' Fixes the loop bound at the page count taken before the loop.
                Dim SaveTotalPagesClosure As Integer = TotalPages
                Dim TotalScreens As Integer

                For TotalScreens = 1 To SaveTotalPagesClosure
                    ProgressActivity += 1

                    ' The files are named Image1.jpg, Image2.jpg and so on in page order.
                    ' File.Create overwrites any files of the same name from an earlier export.
                    Await SaveElementContentToJPGFileAsync(ElementDefiningScreenShotArea, ExportFolder & "\Image" & CStr(ProgressActivity) & ".jpg")
                    DisplayNextPageOfParticipants(True)
                    ScreenshotProgress = Math.Min((CDbl(ProgressActivity + 1) / TotalPages) * 100, 100)

                Next

                CurrentPage = 1
                LoadParticipantView(FirstParticipantOrdinalToDisplay, NumberOfParticipantsToDisplay, True)

            Catch ex As Exception
                ' Errors are handed to HandleException and not rethrown, so the awaiting caller
                ' sees a normal completion.
                HandleException(ex, "ExportVoteDataAsScreenShotsAsync()", False)
            End Try

        End Function

        ''' <summary>
        ''' Captures the answer grid as one image, Image1.jpg, with no paging; progress goes
        ''' straight from 50 to 100.
        ''' </summary>
        Private Async Function ExportAnswerGridVoteDataAsScreenShotsAsync(ExportFolder As String) As Task
            Try
                Dim ProgressActivity As Integer = 0

                Await Task.Delay(10)

                If Not Directory.Exists(ExportFolder) Then
                    Directory.CreateDirectory(ExportFolder)
                End If

                ScreenshotProgress = 50

                Dim PageCnt = 1
                Await SaveElementContentToJPGFileAsync(ElementDefiningScreenShotArea, ExportFolder & "\Image" & CStr(PageCnt) & ".jpg")

                ScreenshotProgress = 100
                Await Task.Delay(10)

            Catch ex As Exception
                HandleException(ex, "ExportAnswerGridVoteDataAsScreenShotsAsync()", False)
            End Try
        End Function

        ''' <summary>
        ''' Screenshots a control wrapped within a viewbox as a jpg or jpeg.
        ''' </summary>
        ''' <param name="TargetUIElement">This is the control you want screenshot </param>
        ''' <param name="JPGFullPathFileName">           The file path where the image will be saved </param>
        ''' <remarks> </remarks>
        Public Async Function SaveElementContentToJPGFileAsync(TargetUIElement As UIElement, JPGFullPathFileName As String) As Task
            Try
                Dim mybounds As Rect
                ' Bounds are read through the dispatcher at Background priority, so queued layout
                ' and render work of higher priority runs first.
                Await Dispatcher.BeginInvoke(Sub()
                                                 mybounds = VisualTreeHelper.GetDescendantBounds(TargetUIElement)
                                             End Sub, Windows.Threading.DispatcherPriority.Background)

                ' The bitmap is sized from the descendant bounds at 96 DPI, so one
                ' device-independent unit maps to one pixel; CInt rounds fractional sizes.
                Dim MyImageRenderer As RenderTargetBitmap = New RenderTargetBitmap(CInt(mybounds.Width), CInt(mybounds.Height), 96, 96, PixelFormats.Pbgra32)
                'Render-control to the renderbitmap.
                MyImageRenderer.Render(TargetUIElement)
                'Convert render bitmap to jpeg (or another format)
                Dim SnapshotImageJpegCreator As New System.Windows.Media.Imaging.JpegBitmapEncoder
                SnapshotImageJpegCreator.Frames.Add(System.Windows.Media.Imaging.BitmapFrame.Create(MyImageRenderer))
                'Write images to jpg (or another format)
                Dim AsSaved As Stream = System.IO.File.Create(JPGFullPathFileName)
                Try
                    SnapshotImageJpegCreator.Save(AsSaved)
                Finally
                    ' The stream is closed in Finally, so the file handle is released even if
                    ' encoding fails.
                    AsSaved.Close()
                End Try
            Catch ex As Exception
                ' Failures are logged here and not rethrown, so the export loops carry on to the
                ' next page.
                HandleException(ex, "SaveElementContentToJPGFileAsync()", False)
            End Try
        End Function


#End Region


End Class
