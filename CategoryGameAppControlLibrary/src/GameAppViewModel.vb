' Holds the observable state of a question game board window and turns it into values the UI can
' bind to. Every property setter stores its value and raises PropertyChanged. The CurrentView and
' GameBoardStyle setters also push derived values into other properties, so setting one of them
' raises several notifications. Themes are read from subfolders on disk, but only after Initialize
' has supplied the Computer object that LoadThemes uses. OrderSlidesToGameView arranges slides
' into SlideTiles in board order, ConvertSlideIDToItemsListIndex maps a slide index to its place
' in that list, and UnpolledSlidesCount reports how many scoring tiles remain.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows
Imports ARModels

Public Class GameAppViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Property names are passed here as string literals, so renaming a property also means
    ''' changing the string its setter passes, or listeners will not see the change.
    ''' </summary>
    Public Sub OnPropertyChanged(PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    ''' <summary>
    ''' Filled by LoadThemes and searched by ActivateTheme. Replacing the whole list raises
    ''' PropertyChanged, while the Add calls in LoadThemes rely on BindingList's own list-change
    ''' events instead.
    ''' </summary>
    Private _Themes As New BindingList(Of Theme)
    Public Property Themes() As BindingList(Of Theme)
        Get
            Return _Themes
        End Get
        Set(ByVal value As BindingList(Of Theme))
            _Themes = value
            OnPropertyChanged("Themes")
        End Set
    End Property
    Private _ActiveTheme As Theme
    Public Property ActiveTheme() As Theme
        Get
            Return _ActiveTheme
        End Get
        Set(ByVal value As Theme)
            _ActiveTheme = value
            OnPropertyChanged("ActiveTheme")
        End Set
    End Property
    ''' <summary>
    ''' Identifies the screens the app can show. The CurrentView setter maps each value to one or
    ''' two visibility flags, and CreateQuestionsView, LoadQuestionsView and PlayGameView all show
    ''' the same game setup view.
    ''' </summary>
    Enum AppViewTypeEnumeration
        CreateQuestionsView
        LoadQuestionsView
        LoadQuestionsSlideSettingsView
        PlayGameView
        PlayGameSetupConfirmationView
        QuestionListView
        TeamSlidePollingView
        PollingView
        ScoresView
        WinnersView
        TitleScreenView
    End Enum
    ''' <summary>
    ''' The default is assigned to the field, so the setter's visibility logic does not run at
    ''' construction. The visibility fields below therefore start in the matching state by hand,
    ''' with only GameSetupViewVisibility visible and the dimmer at 0.4.
    ''' </summary>
    Private _CurrentView As AppViewTypeEnumeration = AppViewTypeEnumeration.PlayGameView
    Public Property CurrentView() As AppViewTypeEnumeration
        Get
            Return _CurrentView
        End Get
        Set(ByVal value As AppViewTypeEnumeration)
            _CurrentView = value
            OnPropertyChanged("CurrentView")

            ' Every flag is collapsed and the dimmer is reset before the Select Case runs, so only
            ' the flags for the new view end up visible and nothing from the previous view stays
            ' on screen.
            GameSetupViewVisibility = Visibility.Collapsed
            SlideSettingsViewVisibility = Visibility.Collapsed
            SessionSetupViewVisibility = Visibility.Collapsed
            SessionSetupConfirmationViewVisibility = Visibility.Collapsed
            QuestionListViewVisibility = Visibility.Collapsed
            PollingViewVisibility = Visibility.Collapsed
            ScoresViewVisibility = Visibility.Collapsed
            TeamSlidePollingViewVisibility = Visibility.Collapsed
            WinnersViewVisibility = Visibility.Collapsed
            TitleScreenViewVisibility = Visibility.Collapsed
            ' 0.4 is the normal dim level, and only WinnersView overrides it, with 0.0.
            GameBackgroundDimmerOpacity = 0.4

            Select Case _CurrentView
                Case AppViewTypeEnumeration.CreateQuestionsView
                    GameSetupViewVisibility = Visibility.Visible
                Case AppViewTypeEnumeration.LoadQuestionsView
                    GameSetupViewVisibility = Visibility.Visible
                Case AppViewTypeEnumeration.LoadQuestionsSlideSettingsView
                    SlideSettingsViewVisibility = Visibility.Visible
                Case AppViewTypeEnumeration.PlayGameView
                    GameSetupViewVisibility = Visibility.Visible
                Case AppViewTypeEnumeration.PlayGameSetupConfirmationView
                    SessionSetupConfirmationViewVisibility = Visibility.Visible
                Case AppViewTypeEnumeration.QuestionListView
                    QuestionListViewVisibility = Visibility.Visible
                ' This is the only view that turns on two panels at once: the team polling panel
                ' and the general polling panel.
                Case AppViewTypeEnumeration.TeamSlidePollingView
                    TeamSlidePollingViewVisibility = Visibility.Visible
                    PollingViewVisibility = Visibility.Visible
                Case AppViewTypeEnumeration.PollingView
                    PollingViewVisibility = Visibility.Visible
                Case AppViewTypeEnumeration.ScoresView
                    ScoresViewVisibility = Visibility.Visible
                Case AppViewTypeEnumeration.WinnersView
                    GameBackgroundDimmerOpacity = 0.0
                    WinnersViewVisibility = Visibility.Visible
                Case AppViewTypeEnumeration.TitleScreenView
                    TitleScreenViewVisibility = Visibility.Visible
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Defaults to 4x4. The initial GridColumnCount of 4 and GridRowCount of 5 are set directly on
    ''' their fields to match, because the setter does not run for this initializer.
    ''' </summary>
    Private _GameBoardStyle As GameBoardStyle.GameBoardStyleEnumeration = ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._4x4
    Public Property GameBoardStyle() As GameBoardStyle.GameBoardStyleEnumeration
        Get
            Return _GameBoardStyle
        End Get
        Set(ByVal value As GameBoardStyle.GameBoardStyleEnumeration)
            _GameBoardStyle = value
            OnPropertyChanged("GameBoardStyle")

            ' Each style gets one more row than it has columns (3 by 4, 4 by 5, 5 by 6). That
            ' gives columns*(columns+1) tiles, the minimum slide count OrderSlidesToGameView
            ' checks: 12, 20 or 30.
            Select Case _GameBoardStyle
                Case ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._3x3
                    GridColumnCount = 3
                    GridRowCount = 4
                Case ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._4x4
                    GridColumnCount = 4
                    GridRowCount = 5
                Case ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._5x5
                    GridColumnCount = 5
                    GridRowCount = 6
            End Select
        End Set
    End Property
    Private _GameBoardStyleList As New List(Of GameBoardStyle)
    Public Property GameBoardStyleList() As List(Of GameBoardStyle)
        Get
            Return _GameBoardStyleList
        End Get
        Set(ByVal value As List(Of GameBoardStyle))
            _GameBoardStyleList = value
            OnPropertyChanged("GameBoardStyleList")
        End Set
    End Property
    Private _GameBackgroundDimmerOpacity As Single = 0.4
    Public Property GameBackgroundDimmerOpacity() As Single
        Get
            Return _GameBackgroundDimmerOpacity
        End Get
        Set(ByVal value As Single)
            _GameBackgroundDimmerOpacity = value
            OnPropertyChanged("GameBackgroundDimmerOpacity")
        End Set
    End Property
    Private _GridColumnCount As Integer = 4
    Public Property GridColumnCount() As Integer
        Get
            Return _GridColumnCount
        End Get
        Set(ByVal value As Integer)
            _GridColumnCount = value
            OnPropertyChanged("GridColumnCount")
        End Set
    End Property
    Private _GridRowCount As Integer = 5
    Public Property GridRowCount() As Integer
        Get
            Return _GridRowCount
        End Get
        Set(ByVal value As Integer)
            _GridRowCount = value
            OnPropertyChanged("GridRowCount")
        End Set
    End Property
    Private _FixedNumberOfAnswers As Integer = 0
    Public Property FixedNumberOfAnswers() As Integer
        Get
            Return _FixedNumberOfAnswers
        End Get
        Set(ByVal value As Integer)
            _FixedNumberOfAnswers = value
            OnPropertyChanged("FixedNumberOfAnswers")
        End Set
    End Property
    ''' <summary>
    ''' Rebuilt by OrderSlidesToGameView and counted by UnpolledSlidesCount. Its order is the board
    ''' order that ConvertSlideIDToItemsListIndex computes positions for.
    ''' </summary>
    Private _SlideTiles As New BindingList(Of SlideTile)
    Public Property SlideTiles() As BindingList(Of SlideTile)
        Get
            Return _SlideTiles
        End Get
        Set(ByVal value As BindingList(Of SlideTile))
            _SlideTiles = value
            OnPropertyChanged("SlideTiles")
        End Set
    End Property
    ''' <summary>
    ''' Starts as an empty SlideTile rather than Nothing, so readers of its members get an object
    ''' before any tile is assigned.
    ''' </summary>
    Private _ActiveSlideTile As New SlideTile
    Public Property ActiveSlideTile() As SlideTile
        Get
            Return _ActiveSlideTile
        End Get
        Set(ByVal value As SlideTile)
            _ActiveSlideTile = value
            OnPropertyChanged("ActiveSlideTile")
        End Set
    End Property
    ''' <summary>
    ''' LoadThemes copies this value into each Theme it creates, so changing it afterwards does not
    ''' alter themes that are already loaded through this class.
    ''' </summary>
    Private _SoundsEnabled As Boolean = True
    Public Property SoundsEnabled() As Boolean
        Get
            Return _SoundsEnabled
        End Get
        Set(ByVal value As Boolean)
            _SoundsEnabled = value
            OnPropertyChanged("SoundsEnabled")
        End Set
    End Property
    Private _GameSetupViewVisibility As Visibility = Visibility.Visible
    Public Property GameSetupViewVisibility() As Visibility
        Get
            Return _GameSetupViewVisibility
        End Get
        Set(ByVal value As Visibility)
            _GameSetupViewVisibility = value
            OnPropertyChanged("GameSetupViewVisibility")
        End Set
    End Property
    Private _SlideSettingsViewVisibility As Visibility = Visibility.Collapsed
    Public Property SlideSettingsViewVisibility() As Visibility
        Get
            Return _SlideSettingsViewVisibility
        End Get
        Set(ByVal value As Visibility)
            _SlideSettingsViewVisibility = value
            OnPropertyChanged("SlideSettingsViewVisibility")
        End Set
    End Property
    Private _SessionSetupViewVisibility As Visibility = Visibility.Collapsed
    Public Property SessionSetupViewVisibility() As Visibility
        Get
            Return _SessionSetupViewVisibility
        End Get
        Set(ByVal value As Visibility)
            _SessionSetupViewVisibility = value
            OnPropertyChanged("SessionSetupViewVisibility")
        End Set
    End Property
    Private _SessionSetupConfirmationViewVisibility As Visibility = Visibility.Collapsed
    Public Property SessionSetupConfirmationViewVisibility() As Visibility
        Get
            Return _SessionSetupConfirmationViewVisibility
        End Get
        Set(ByVal value As Visibility)
            _SessionSetupConfirmationViewVisibility = value
            OnPropertyChanged("SessionSetupConfirmationViewVisibility")
        End Set
    End Property
    Private _QuestionListViewVisibility As Visibility = Visibility.Collapsed
    Public Property QuestionListViewVisibility() As Visibility
        Get
            Return _QuestionListViewVisibility
        End Get
        Set(ByVal value As Visibility)
            _QuestionListViewVisibility = value
            OnPropertyChanged("QuestionListViewVisibility")
        End Set
    End Property
    Private _TeamSlidePollingViewVisibility As Visibility = Visibility.Collapsed
    Public Property TeamSlidePollingViewVisibility() As Visibility
        Get
            Return _TeamSlidePollingViewVisibility
        End Get
        Set(ByVal value As Visibility)
            _TeamSlidePollingViewVisibility = value
            OnPropertyChanged("TeamSlidePollingViewVisibility")
        End Set
    End Property
    Private _PollingViewVisibility As Visibility = Visibility.Collapsed
    Public Property PollingViewVisibility() As Visibility
        Get
            Return _PollingViewVisibility
        End Get
        Set(ByVal value As Visibility)
            _PollingViewVisibility = value
            OnPropertyChanged("PollingViewVisibility")
        End Set
    End Property
    Private _ScoresViewVisibility As Visibility = Visibility.Collapsed
    Public Property ScoresViewVisibility() As Visibility
        Get
            Return _ScoresViewVisibility
        End Get
        Set(ByVal value As Visibility)
            _ScoresViewVisibility = value
            OnPropertyChanged("ScoresViewVisibility")
        End Set
    End Property
    Private _WinnersViewVisibility As Visibility = Visibility.Collapsed
    Public Property WinnersViewVisibility() As Visibility
        Get
            Return _WinnersViewVisibility
        End Get
        Set(ByVal value As Visibility)
            _WinnersViewVisibility = value
            OnPropertyChanged("WinnersViewVisibility")
        End Set
    End Property
    Private _TitleScreenViewVisibility As Visibility = Visibility.Collapsed
    Public Property TitleScreenViewVisibility() As Visibility
        Get
            Return _TitleScreenViewVisibility
        End Get
        Set(ByVal value As Visibility)
            _TitleScreenViewVisibility = value
            OnPropertyChanged("TitleScreenViewVisibility")
        End Set
    End Property
    Private _CreateQuestionsTip As String = "Choose # of questions in the game." & vbNewLine &
        "Then click button to launch template questions to edit in PowerPoint." & vbNewLine
    Public Property CreateQuestionsTip() As String
        Get
            Return _CreateQuestionsTip
        End Get
        Set(ByVal value As String)
            _CreateQuestionsTip = value
            OnPropertyChanged("CreateQuestionsTip")
        End Set
    End Property
    Private _LoadQuestionsTip As String = "Give game a name.  " & vbNewLine &
        "Then click button to import questions from the PowerPoint presentation you have prepared."
    Public Property LoadQuestionsTip() As String
        Get
            Return _LoadQuestionsTip
        End Get
        Set(ByVal value As String)
            _LoadQuestionsTip = value
            OnPropertyChanged("LoadQuestionsTip")
        End Set
    End Property
    Private _PlayGameTip As String = "Select a game to play now." & vbNewLine &
        "You will be able to alter team info before the game starts." & vbNewLine
    Public Property PlayGameTip() As String
        Get
            Return _PlayGameTip
        End Get
        Set(ByVal value As String)
            _PlayGameTip = value
            OnPropertyChanged("PlayGameTip")
        End Set
    End Property
    ''' <summary>
    ''' Set only by Initialize and used by LoadThemes to list directories, so Initialize must run
    ''' first. Otherwise LoadThemes hits a null reference, which its Catch passes to the helper.
    ''' </summary>
    Private MyComputer As Microsoft.VisualBasic.Devices.Computer
    ''' <summary>
    ''' Every Catch in this class passes the exception and a method label to this helper. The third
    ''' argument is False in the setup and theme methods and True in the board methods.
    ''' </summary>
    Private MyHelper As New Helper

    ''' <summary>
    ''' Field initializers have already created the list by the time this body runs, so
    ''' LoadGameBoardStyleList can fill it directly.
    ''' </summary>
    Sub New()
        LoadGameBoardStyleList()
    End Sub
    Sub Initialize(AppDataRootPath As String, ThisComputer As Microsoft.VisualBasic.Devices.Computer)
        Try
            MyComputer = ThisComputer
        Catch ex As Exception
            MyHelper.HandleException(ex, "GameAppViewModel.Initialize()", False)
        End Try
    End Sub
    Sub LoadThemes(AppDataRootPath As String)
        Try
            Dim TempTheme As Theme
            ' Each direct subfolder of AppDataRootPath\Themes becomes one theme. Its Name is the
            ' text after the last backslash, and its ThemeFolderPath is the folder path plus a
            ' trailing backslash, so a folder ending in \Themes\Ocean gets the Name Ocean. Themes
            ' is not cleared first, so calling this twice adds duplicates. If the Themes folder is
            ' missing, GetDirectories throws and nothing is added.
            For Each ThemeFolderPath In MyComputer.FileSystem.GetDirectories(AppDataRootPath & "\Themes")
                TempTheme = New Theme
                TempTheme.Name = ThemeFolderPath.Substring(ThemeFolderPath.LastIndexOf("\") + 1)
                TempTheme.ThemeFolderPath = ThemeFolderPath & "\"
                TempTheme.SoundsEnabled = SoundsEnabled
                Themes.Add(TempTheme)
            Next

        Catch ex As Exception
            MyHelper.HandleException(ex, "GameAppViewModel.LoadThemes()", False)
        End Try
    End Sub
    Sub ActivateTheme(TargetThemeName As String)
        Try
            ' Names are compared without regard to case by upper-casing both sides. The loop does
            ' not stop at a match, so among duplicate names the last one wins, and when nothing
            ' matches ActiveTheme keeps its previous value.
            For Each ThisTheme In Themes
                If ThisTheme.Name.ToUpper = TargetThemeName.ToUpper Then
                    ActiveTheme = ThisTheme
                End If
            Next
        Catch ex As Exception
            MyHelper.HandleException(ex, "GameAppViewModel.ActivateTheme()", False)
        End Try
    End Sub
    Sub OrderSlidesToGameView(TargetSlides As BindingList(Of Slide))
        Try
            Dim TempSupportingItemsList As New BindingList(Of Slide)
            ' SlideTiles is cleared before the size checks run. When there are too few slides, the
            ' board is therefore left empty, and the thrown exception goes to HandleException
            ' instead of the caller.
            SlideTiles.Clear()
            Dim TempSlideTile As SlideTile
            Dim ItemsPerRow As Integer
            ' ItemsPerRow is the column count. Only the first columns*(columns+1) slides are read,
            ' and any extra slides in TargetSlides are ignored.
            Select Case GameBoardStyle
                Case ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._3x3
                    If TargetSlides.Count >= 12 Then
                        ItemsPerRow = 3
                    Else
                        Throw New Exception("There are not enough slides to create 3x3 gameboard.")
                    End If
                Case ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._4x4
                    If TargetSlides.Count >= 20 Then
                        ItemsPerRow = 4
                    Else
                        Throw New Exception("There are not enough slides to create 4x4 gameboard.")
                    End If
                Case ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._5x5
                    If TargetSlides.Count >= 30 Then
                        ItemsPerRow = 5
                    Else
                        Throw New Exception("There are not enough slides to create 5x5 gameboard.")
                    End If
            End Select
            ' Slides are read as consecutive runs of ItemsPerRow + 1, and the inclusive outer
            ' bound gives one pass per position within a run. SlideTiles ends up holding slide c +
            ' r*(ItemsPerRow+1) at position c*ItemsPerRow + r. For 3x3, with runs of 4, the list
            ' order is slides 0,4,8, 1,5,9, 2,6,10, 3,7,11, so each group of three consecutive
            ' tiles takes the same position from each run.
            For ColumnIteration = 0 To ItemsPerRow
                For RowIteration = 0 To ItemsPerRow - 1
                    TempSlideTile = New SlideTile
                    TempSlideTile.Slide = TargetSlides(ColumnIteration + (RowIteration * (ItemsPerRow + 1)))

                    ' MaxPoints becomes the highest AnswerPoints among the slide's answers,
                    ' starting from the value the new SlideTile already holds. A tile whose best
                    ' answer scores above zero is marked pollable and not yet polled. A tile with
                    ' no positive answer keeps SlideTile's own defaults for those flags.
                    For Each ThisAnswer In TempSlideTile.Slide.Question.Answers
                        If ThisAnswer.AnswerPoints > TempSlideTile.MaxPoints Then
                            TempSlideTile.MaxPoints = ThisAnswer.AnswerPoints
                        End If
                    Next
                    If TempSlideTile.MaxPoints > 0 Then
                        TempSlideTile.IsPollable = True
                        TempSlideTile.IsPolled = False
                    End If
                    SlideTiles.Add(TempSlideTile)
                Next
            Next

        Catch ex As Exception
            MyHelper.HandleException(ex, "GameAppViewModel.OrderSlidesToGameView()", True)
        End Try
    End Sub
    ''' <summary>
    ''' Reverses the ordering of OrderSlidesToGameView: it takes a slide's index in the original
    ''' slide list and returns that slide's position in SlideTiles. The ID is split into a run
    ''' number (RowLocationIndex) and a position within the run (ColumnLocationIndex), where runs
    ''' are columns+1 long, and the result is ColumnLocationIndex*columns + RowLocationIndex. For
    ''' example, on a 4x4 board ID 7 falls in 5 To 9, giving run 1 and position 2, so the result is
    ''' 2*4 + 1 = 9, which is where slide 7 was placed.
    ''' </summary>
    Public Function ConvertSlideIDToItemsListIndex(TargetSlideID As Object) As Integer
        ' -1 is returned only when an exception is raised before the final assignment.
        Dim IndexLookupValue As Integer = -1

        Dim RowLocationIndex As Integer
        Dim ColumnLocationIndex As Integer
        Dim TotalColumnCount As Integer
        Try

            Select Case GameBoardStyle
                Case ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._3x3
                    TotalColumnCount = 3
                    ' TargetSlideID is an Object, so the range cases and the subtractions are
                    ' evaluated on its runtime value. An ID outside every range leaves both
                    ' indexes at 0, so the function returns 0.
                    Select Case TargetSlideID
                        Case 0 To 3
                            RowLocationIndex = 0
                            ColumnLocationIndex = TargetSlideID - 0
                        Case 4 To 7
                            RowLocationIndex = 1
                            ColumnLocationIndex = TargetSlideID - 4
                        Case 8 To 11
                            RowLocationIndex = 2
                            ColumnLocationIndex = TargetSlideID - 8

                    End Select
                Case ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._4x4
                    TotalColumnCount = 4
                    Select Case TargetSlideID
                        Case 0 To 4
                            RowLocationIndex = 0
                            ColumnLocationIndex = TargetSlideID - 0
                        Case 5 To 9
                            RowLocationIndex = 1
                            ColumnLocationIndex = TargetSlideID - 5
                        Case 10 To 14
                            RowLocationIndex = 2
                            ColumnLocationIndex = TargetSlideID - 10
                        Case 15 To 19
                            RowLocationIndex = 3
                            ColumnLocationIndex = TargetSlideID - 15
                    End Select
                Case ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._5x5
                    TotalColumnCount = 5
                    Select Case TargetSlideID
                        Case 0 To 5
                            RowLocationIndex = 0
                            ColumnLocationIndex = TargetSlideID - 0
                        Case 6 To 11
                            RowLocationIndex = 1
                            ColumnLocationIndex = TargetSlideID - 6
                        Case 12 To 17
                            RowLocationIndex = 2
                            ColumnLocationIndex = TargetSlideID - 12
                        Case 18 To 23
                            RowLocationIndex = 3
                            ColumnLocationIndex = TargetSlideID - 18
                        Case 24 To 29
                            RowLocationIndex = 4
                            ColumnLocationIndex = TargetSlideID - 24
                    End Select
            End Select
            IndexLookupValue = (ColumnLocationIndex * TotalColumnCount) + RowLocationIndex

        Catch ex As Exception
            MyHelper.HandleException(ex, "GameAppViewModel.ConvertSlideIDToItemsListIndex()", True)
        End Try
        Return IndexLookupValue

    End Function
    ''' <summary>
    ''' Counts tiles still left to play: those marked pollable because their best answer is worth
    ''' points, and not yet polled. An empty board gives 0.
    ''' </summary>
    Public Function UnpolledSlidesCount() As Integer
        Dim UnpolledItemsCount As Integer = 0
        Try
            For Each ThisSlideTile In SlideTiles
                If ThisSlideTile.IsPollable AndAlso Not ThisSlideTile.IsPolled Then
                    UnpolledItemsCount += 1
                End If

            Next
        Catch ex As Exception
            MyHelper.HandleException(ex, "GameAppViewModel.UnpolledSlidesCount()", True)
        End Try
        Return UnpolledItemsCount
    End Function
    Private Sub LoadGameBoardStyleList()
        ' Clearing first keeps the list at exactly three entries, in 3x3, 4x4, 5x5 order, even if
        ' this method runs again.
        GameBoardStyleList.Clear()
        GameBoardStyleList.Add(New GameBoardStyle(ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._3x3))
        GameBoardStyleList.Add(New GameBoardStyle(ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._4x4))
        GameBoardStyleList.Add(New GameBoardStyle(ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._5x5))
    End Sub
End Class
