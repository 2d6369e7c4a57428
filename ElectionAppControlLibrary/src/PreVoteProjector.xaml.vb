' Code-behind for a projector view whose UpdateFontSize steps the topic font one unit at a time
' until its height fits just under 18% of the given height.
Imports System.Windows
Public Class PreVoteProjector
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    
    Public Sub UpdateFontSize(windowWidth As Double, height As Double)
        Dim blockHeightAvailable As Double = height * 0.18
        Dim counter As Integer = 0
        preVoteTopic.Width = windowWidth + 100
        Do
            counter += 1
            ' Stops after 200 tries in case one font step jumps past the whole band.
            If counter > 200 Then
                Exit Do
            End If
            
            preVoteTopic.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            Dim desiredSize = preVoteTopic.DesiredSize
            
                ' Height 500 gives a target of 90: under 80 grows, over 90 shrinks, and 80 to 90
                ' stops.
                If desiredSize.Height < blockHeightAvailable - 10 Then
                    preVoteTopic.FontSize += 1
                ElseIf (desiredSize.Height > blockHeightAvailable) Then
                    preVoteTopic.FontSize -= 1
                ElseIf (blockHeightAvailable - desiredSize.Height) <= 10 And (blockHeightAvailable - desiredSize.Height) >= 0 Then
                    Exit Do
                End If
            
        Loop

    End Sub




End Class
