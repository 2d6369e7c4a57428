' Sidebar display options for the voting grid, held as auto-properties whose initializers supply
' the defaults. Several of the choices are integer codes explained beside them.
Imports System.Windows.Media
#Region "TownVote-Settings"
Public Class VotingGridSideBarSettings
    Public Property ShowAvatar As Boolean = True
    Public Property ShowKeypadID As Boolean = True
    Public Property ShowNames As Boolean = True
    Public Property ShowTotal As Boolean = True
    Public Property GroupAnswers As Boolean = False
    Public Property ShowSubTotal As Boolean = True
    ''' <summary>
    ''' TopicText, ListDirection and ResultsDisplay accept any Integer; nothing here limits them to
    ''' the listed codes.
    ''' </summary>
    Public Property TopicText As Integer = 0    '0 - normal, 1 - ALLCAPS, 2 - allLowerCase
    Public Property ShowVotes As Boolean = True
    Public Property ShowStatusBar As Boolean = True
    Public Property TruncateText As Boolean = True
    Public Property ShowIndicator As Boolean = False
    Public Property ListDirection As Integer = 1     'down=1, up=0, left=2, right=3
    Public Property FontColor As Color = Colors.Black
    ''' <summary>
    ''' Both colors are parsed from hex strings each time an instance is created; the ConvertFrom
    ''' result is an Object that is converted implicitly to Color.
    ''' </summary>
    Public Property BackColor As Color = New ColorConverter().ConvertFrom("#FFFFFF")
    Public Property IndicatorColor As Color = ColorConverter.ConvertFromString("#0000FF")
    Public Property IsCompactLayout As Boolean = False
    Public Property DontShowSidebarOnStart As Boolean = False
    Public Property DelayResults As Boolean = True
    Public Property ResultsDisplay As Integer = 1    '0= dont show, 1 individual-answer, 2= subtotal-answer
    Public Property Force100Percent As Boolean = False
    Public Property ShowHeader As Boolean = True
    Public Property ShowChart As Boolean = True
    Public Property DelaySubtotal As Boolean = True
    Public Property NoOfDecimalPlaces As Integer = 2
    Public Property ShowColorBlind As Boolean = False
    Public Property HighlightWinner As Boolean = True
    Public Property SortParticipants As Boolean = True
    Public Property CategoryFontSize As Double = 40
End Class
#End Region
