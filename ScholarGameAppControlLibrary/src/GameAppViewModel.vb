' Holds the bindable state behind the game app's screens, and every property setter raises
' PropertyChanged so bound controls refresh. Two setters also drive other properties: setting
' CurrentView collapses every panel visibility and then shows the one or two panels for the chosen
' view, and setting GameBoardStyle rewrites the grid column and row counts. Initialize must run
' before LoadThemes, because theme discovery reads the file system through the computer object
' that Initialize stores; ActivateTheme then picks a theme from the loaded list.
' OrderSlidesToGameView pairs the imported slides into tiles split across two columns, which
' UnpolledSlidesCount later scans, while ConvertSlideIDToItemsListIndex maps column-ordered slide
' IDs to row-ordered item positions for the current board style. Exceptions in these methods are
' caught and passed to the shared helper's HandleException.
Imports System.ComponentModel
Imports System.Windows
Imports ARModels

Public Class GameAppViewModel
    Implements INotifyPropertyChanged

#Region " OnPropertyChanged Event"

    ''' <summary>
    ''' Bound controls subscribe here, so the names passed to OnPropertyChanged must match the
    ''' public property names exactly or those bindings will not refresh.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises the event for one property name; RaiseEvent does nothing when no handler is attached,
    ''' so it can run before any binding exists. Setters call it without comparing old and new
    ''' values, so even an unchanged assignment notifies.
    ''' </summary>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Filled by LoadThemes; items added to the BindingList raise its own ListChanged notification,
    ''' while this setter's PropertyChanged fires only when the whole list is replaced.
    ''' </summary>
    Private _Themes As BindingList(Of Theme) = New BindingList(Of Theme)
    Public Property Themes As BindingList(Of Theme)
        Get
            Return _Themes
        End Get
        Set(value As BindingList(Of Theme))
            _Themes = value
            OnPropertyChanged("Themes")
        End Set
    End Property

    ''' <summary>
    ''' Set by ActivateTheme to one of the Themes entries; stays Nothing until a matching name is
    ''' activated.
    ''' </summary>
    Private _ActiveTheme As Theme
    Public Property ActiveTheme As Theme
        Get
            Return _ActiveTheme
        End Get
        Set(value As Theme)
            _ActiveTheme = value
            OnPropertyChanged("ActiveTheme")
        End Set
    End Property

    ''' <summary>
    ''' Starts at PlayGameView without running the setter, so the visibility fields below are
    ''' initialized by hand to that view's layout: dimmer and game setup Visible, everything else
    ''' Collapsed.
    ''' </summary>
    Private _CurrentView As AppViewTypeEnumeration = AppViewTypeEnumeration.PlayGameView
    Public Property CurrentView As AppViewTypeEnumeration
        Get
            Return _CurrentView
        End Get
        Set(value As AppViewTypeEnumeration)
            _CurrentView = value
            ' PropertyChanged for CurrentView is raised before the panels are updated, so a
            ' handler reacting to it still reads the previous view's visibilities.
            OnPropertyChanged("CurrentView")
            ' Every panel is collapsed first so switching views never leaves an earlier panel
            ' showing; each of these eleven assignments raises its own PropertyChanged before the
            ' chosen panels are set Visible again.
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
            GameBackgroundDimmerVisibility = Visibility.Collapsed
            ' CreateQuestionsView, LoadQuestionsView and PlayGameView all show the same game setup
            ' panel over the dimmer; the slide settings and setup confirmation views also use the
            ' dimmer; TeamSlidePollingView shows the team panel together with the polling panel;
            ' the remaining views show a single panel with no dimmer.
            Select Case _CurrentView
                Case AppViewTypeEnumeration.CreateQuestionsView
                    GameBackgroundDimmerVisibility = Visibility.Visible
                    GameSetupViewVisibility = Visibility.Visible
                Case AppViewTypeEnumeration.LoadQuestionsView
                    GameBackgroundDimmerVisibility = Visibility.Visible
                    GameSetupViewVisibility = Visibility.Visible
                Case AppViewTypeEnumeration.LoadQuestionsSlideSettingsView
                    GameBackgroundDimmerVisibility = Visibility.Visible
                    SlideSettingsViewVisibility = Visibility.Visible
                Case AppViewTypeEnumeration.PlayGameView
                    GameBackgroundDimmerVisibility = Visibility.Visible
                    GameSetupViewVisibility = Visibility.Visible
                Case AppViewTypeEnumeration.PlayGameSetupConfirmationView
                    GameBackgroundDimmerVisibility = Visibility.Visible
                    SessionSetupConfirmationViewVisibility = Visibility.Visible
                Case AppViewTypeEnumeration.QuestionListView
                    QuestionListViewVisibility = Visibility.Visible
                Case AppViewTypeEnumeration.TeamSlidePollingView
                    TeamSlidePollingViewVisibility = Visibility.Visible
                    PollingViewVisibility = Visibility.Visible
                Case AppViewTypeEnumeration.PollingView
                    PollingViewVisibility = Visibility.Visible
                Case AppViewTypeEnumeration.ScoresView
                    ScoresViewVisibility = Visibility.Visible
                Case AppViewTypeEnumeration.WinnersView
                    WinnersViewVisibility = Visibility.Visible
                Case AppViewTypeEnumeration.TitleScreenView
                    TitleScreenViewVisibility = Visibility.Visible
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 4x4 without going through the setter, which is why GridColumnCount and
    ''' GridRowCount are initialized by hand to the matching 4 and 5.
    ''' </summary>
    Private _GameBoardStyle As GameBoardStyle.GameBoardStyleEnumeration = ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._4x4
    Public Property GameBoardStyle As GameBoardStyle.GameBoardStyleEnumeration
        Get
            Return _GameBoardStyle
        End Get
        Set(value As GameBoardStyle.GameBoardStyleEnumeration)
            _GameBoardStyle = value
            OnPropertyChanged("GameBoardStyle")
            ' Each board has one more row than columns: 3x3 gives 3 columns by 4 rows, 4x4 gives 4
            ' by 5, 5x5 gives 5 by 6. These counts must agree with the slide ID ranges in
            ' ConvertSlideIDToItemsListIndex, where each column holds GridRowCount IDs.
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

    ''' <summary>
    ''' A plain List, so Add and Clear raise no notification; LoadGameBoardStyleList fills it from
    ''' the constructor before any binding can read it.
    ''' </summary>
    Private _GameBoardStyleList As List(Of GameBoardStyle) = New List(Of GameBoardStyle)
    Public Property GameBoardStyleList As List(Of GameBoardStyle)
        Get
            Return _GameBoardStyleList
        End Get
        Set(value As List(Of GameBoardStyle))
            _GameBoardStyleList = value
            OnPropertyChanged("GameBoardStyleList")
        End Set
    End Property

    ''' <summary>
    ''' This default and the row default must match the 4x4 board style default; changing one
    ''' without the others leaves the grid and the index mapping out of step until GameBoardStyle is
    ''' set.
    ''' </summary>
    Private _GridColumnCount As Integer = 4
    Public Property GridColumnCount As Integer
        Get
            Return _GridColumnCount
        End Get
        Set(value As Integer)
            _GridColumnCount = value
            OnPropertyChanged("GridColumnCount")
        End Set
    End Property

    Private _GridRowCount As Integer = 5
    Public Property GridRowCount As Integer
        Get
            Return _GridRowCount
        End Get
        Set(value As Integer)
            _GridRowCount = value
            OnPropertyChanged("GridRowCount")
        End Set
    End Property

    Private _FixedNumberOfAnswers As Integer = 0
    Public Property FixedNumberOfAnswers As Integer
        Get
            Return _FixedNumberOfAnswers
        End Get
        Set(value As Integer)
            _FixedNumberOfAnswers = value
            OnPropertyChanged("FixedNumberOfAnswers")
        End Set
    End Property

    ''' <summary>
    ''' After OrderSlidesToGameView succeeds, holds the five tiles built on even loop passes (slide
    ''' pairs 0/1, 4/5, 8/9, 12/13, 16/17), with the last one built at index 0.
    ''' </summary>
    Private _ASlideTiles As BindingList(Of SlideTile) = New BindingList(Of SlideTile)
    Public Property ASlideTiles As BindingList(Of SlideTile)
        Get
            Return _ASlideTiles
        End Get
        Set(value As BindingList(Of SlideTile))
            _ASlideTiles = value
            OnPropertyChanged("ASlideTiles")
        End Set
    End Property

    ''' <summary>
    ''' Holds the five tiles from odd loop passes (pairs 2/3, 6/7, 10/11, 14/15, 18/19), likewise
    ''' ordered with the last one built at index 0.
    ''' </summary>
    Private _BSlideTiles As BindingList(Of SlideTile) = New BindingList(Of SlideTile)
    Public Property BSlideTiles As BindingList(Of SlideTile)
        Get
            Return _BSlideTiles
        End Get
        Set(value As BindingList(Of SlideTile))
            _BSlideTiles = value
            OnPropertyChanged("BSlideTiles")
        End Set
    End Property

    ''' <summary>
    ''' Filled by the constructor with "5" down to "1", so index 0 holds the highest level.
    ''' </summary>
    Private _LevelIndicators As BindingList(Of String) = New BindingList(Of String)
    Public Property LevelIndicators As BindingList(Of String)
        Get
            Return _LevelIndicators
        End Get
        Set(value As BindingList(Of String))
            _LevelIndicators = value
            OnPropertyChanged("LevelIndicators")
        End Set
    End Property

    ''' <summary>
    ''' Created up front so OrderSlidesToGameView can assign its PollingSlide directly; it receives
    ''' the final slide of the imported list.
    ''' </summary>
    Private _TeamSlideTile As SlideTile = New SlideTile
    Public Property TeamSlideTile As SlideTile
        Get
            Return _TeamSlideTile
        End Get
        Set(value As SlideTile)
            _TeamSlideTile = value
            OnPropertyChanged("TeamSlideTile")
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty tile rather than Nothing, so bindings to its members have an object to
    ''' read before a tile is chosen.
    ''' </summary>
    Private _ActiveSlideTile As SlideTile = New SlideTile
    Public Property ActiveSlideTile As SlideTile
        Get
            Return _ActiveSlideTile
        End Get
        Set(value As SlideTile)
            _ActiveSlideTile = value
            OnPropertyChanged("ActiveSlideTile")
        End Set
    End Property

    ''' <summary>
    ''' Copied into each Theme when LoadThemes runs; changing it afterwards does not update themes
    ''' already loaded, since this setter only raises PropertyChanged.
    ''' </summary>
    Private _SoundsEnabled As Boolean = True
    Public Property SoundsEnabled As Boolean
        Get
            Return _SoundsEnabled
        End Get
        Set(value As Boolean)
            _SoundsEnabled = value
            OnPropertyChanged("SoundsEnabled")
        End Set
    End Property

    Private _GameBackgroundDimmerVisibility As Visibility = Visibility.Visible
    Public Property GameBackgroundDimmerVisibility As Visibility
        Get
            Return _GameBackgroundDimmerVisibility
        End Get
        Set(value As Visibility)
            _GameBackgroundDimmerVisibility = value
            OnPropertyChanged("GameBackgroundDimmerVisibility")
        End Set
    End Property

    Private _GameSetupViewVisibility As Visibility = Visibility.Visible
    Public Property GameSetupViewVisibility As Visibility
        Get
            Return _GameSetupViewVisibility
        End Get
        Set(value As Visibility)
            _GameSetupViewVisibility = value
            OnPropertyChanged("GameSetupViewVisibility")
        End Set
    End Property

    Private _SlideSettingsViewVisibility As Visibility = Visibility.Collapsed
    Public Property SlideSettingsViewVisibility As Visibility
        Get
            Return _SlideSettingsViewVisibility
        End Get
        Set(value As Visibility)
            _SlideSettingsViewVisibility = value
            OnPropertyChanged("SlideSettingsViewVisibility")
        End Set
    End Property

    Private _SessionSetupViewVisibility As Visibility = Visibility.Collapsed
    Public Property SessionSetupViewVisibility As Visibility
        Get
            Return _SessionSetupViewVisibility
        End Get
        Set(value As Visibility)
            _SessionSetupViewVisibility = value
            OnPropertyChanged("SessionSetupViewVisibility")
        End Set
    End Property

    Private _SessionSetupConfirmationViewVisibility As Visibility = Visibility.Collapsed
    Public Property SessionSetupConfirmationViewVisibility As Visibility
        Get
            Return _SessionSetupConfirmationViewVisibility
        End Get
        Set(value As Visibility)
            _SessionSetupConfirmationViewVisibility = value
            OnPropertyChanged("SessionSetupConfirmationViewVisibility")
        End Set
    End Property

    Private _QuestionListViewVisibility As Visibility = Visibility.Collapsed
    Public Property QuestionListViewVisibility As Visibility
        Get
            Return _QuestionListViewVisibility
        End Get
        Set(value As Visibility)
            _QuestionListViewVisibility = value
            OnPropertyChanged("QuestionListViewVisibility")
        End Set
    End Property

    Private _TeamSlidePollingViewVisibility As Visibility = Visibility.Collapsed
    Public Property TeamSlidePollingViewVisibility As Visibility
        Get
            Return _TeamSlidePollingViewVisibility
        End Get
        Set(value As Visibility)
            _TeamSlidePollingViewVisibility = value
            OnPropertyChanged("TeamSlidePollingViewVisibility")
        End Set
    End Property

    Private _PollingViewVisibility As Visibility = Visibility.Collapsed
    Public Property PollingViewVisibility As Visibility
        Get
            Return _PollingViewVisibility
        End Get
        Set(value As Visibility)
            _PollingViewVisibility = value
            OnPropertyChanged("PollingViewVisibility")
        End Set
    End Property

    Private _ScoresViewVisibility As Visibility = Visibility.Collapsed
    Public Property ScoresViewVisibility As Visibility
        Get
            Return _ScoresViewVisibility
        End Get
        Set(value As Visibility)
            _ScoresViewVisibility = value
            OnPropertyChanged("ScoresViewVisibility")
        End Set
    End Property

    Private _WinnersViewVisibility As Visibility = Visibility.Collapsed
    Public Property WinnersViewVisibility As Visibility
        Get
            Return _WinnersViewVisibility
        End Get
        Set(value As Visibility)
            _WinnersViewVisibility = value
            OnPropertyChanged("WinnersViewVisibility")
        End Set
    End Property

    Private _TitleScreenViewVisibility As Visibility = Visibility.Collapsed
    Public Property TitleScreenViewVisibility As Visibility
        Get
            Return _TitleScreenViewVisibility
        End Get
        Set(value As Visibility)
            _TitleScreenViewVisibility = value
            OnPropertyChanged("TitleScreenViewVisibility")
        End Set
    End Property


    Private _CreateQuestionsTip As String = "Click button to launch template questions to edit in PowerPoint." & vbNewLine
    Public Property CreateQuestionsTip As String
        Get
            Return _CreateQuestionsTip
        End Get
        Set(value As String)
            _CreateQuestionsTip = value
            OnPropertyChanged("CreateQuestionsTip")
        End Set
    End Property

    Private _LoadQuestionsTip As String = "Give game a name.  " & vbNewLine & "Then click button to import questions from the PowerPoint presentation you have prepared."
    Public Property LoadQuestionsTip As String
        Get
            Return _LoadQuestionsTip
        End Get
        Set(value As String)
            _LoadQuestionsTip = value
            OnPropertyChanged("LoadQuestionsTip")
        End Set
    End Property

    Private _PlayGameTip As String = "Select a game to play now." & vbNewLine & "You will be able to alter team info before the game starts." & vbNewLine
    Public Property PlayGameTip As String
        Get
            Return _PlayGameTip
        End Get
        Set(value As String)
            _PlayGameTip = value
            OnPropertyChanged("PlayGameTip")
        End Set
    End Property

    ''' <summary>
    ''' The primary sound lasts 7 seconds and the secondary begins at 6 seconds, so if the primary
    ''' starts at zero the secondary begins one second before it ends; the TimeSpan converts
    ''' implicitly to Duration.
    ''' </summary>
    Private _LeaderboardSoundEffectsStoryboardPrimarySoundDuration As Duration = New TimeSpan(0, 0, 7)
    Public Property LeaderboardSoundEffectsStoryboardPrimarySoundDuration As Duration
        Get
            Return _LeaderboardSoundEffectsStoryboardPrimarySoundDuration
        End Get
        Set(value As Duration)
            _LeaderboardSoundEffectsStoryboardPrimarySoundDuration = value
            OnPropertyChanged("LeaderboardSoundEffectsStoryboardPrimarySoundDuration")
        End Set
    End Property

    Private _LeaderboardSoundEffectsStoryboardSecondarySoundBeginTime As New TimeSpan(0, 0, 6)
    Public Property LeaderboardSoundEffectsStoryboardSecondarySoundBeginTime As TimeSpan
        Get
            Return _LeaderboardSoundEffectsStoryboardSecondarySoundBeginTime
        End Get
        Set(value As TimeSpan)
            _LeaderboardSoundEffectsStoryboardSecondarySoundBeginTime = value
            OnPropertyChanged("LeaderboardSoundEffectsStoryboardSecondarySoundBeginTime")
        End Set
    End Property

#End Region

#Region "Enumerations"

    ''' <summary>
    ''' Member order gives the underlying values 0 to 10; each member selects the panels shown by
    ''' the CurrentView setter.
    ''' </summary>
    Public Enum AppViewTypeEnumeration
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


#End Region

#Region "Constructor"

    ''' <summary>
    ''' Fills the board style choices and the level labels; Clear keeps the level list to exactly
    ''' five labels, and both lists are ready even if Initialize is never called.
    ''' </summary>
    Public Sub New()
        LoadGameBoardStyleList()
        LevelIndicators.Clear()
        LevelIndicators.Add("5")
        LevelIndicators.Add("4")
        LevelIndicators.Add("3")
        LevelIndicators.Add("2")
        LevelIndicators.Add("1")
    End Sub

#End Region

#Region "Other Methods"


    ''' <summary>
    ''' Stores the computer object that LoadThemes uses for file-system access; call this first,
    ''' since MyComputer is Nothing until then and LoadThemes would fail into the exception handler.
    ''' </summary>
    Public Sub Initialize(ByVal AppDataRootPath As String, ByVal ThisComputer As Microsoft.VisualBasic.Devices.Computer)
        Try
            MyComputer = ThisComputer
        Catch ex As Exception
            MyHelper.HandleException(ex, "GameAppViewModel.Initialize()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one Theme per subfolder of AppDataRootPath\Themes. The list is not cleared first, so a
    ''' second call appends the same themes again; if the folder is missing or MyComputer is unset,
    ''' the exception goes to the helper and themes already in the list remain.
    ''' </summary>
    Public Sub LoadThemes(ByVal AppDataRootPath As String)
        Try
            Dim NewTheme As Theme
            For Each ThemeFolder As String In MyComputer.FileSystem.GetDirectories(AppDataRootPath & "\Themes")
                NewTheme = New Theme
                ' Name is the text after the last backslash, so a folder path ending in
                ' \Themes\Ocean gives Name Ocean; the folder path is stored with a trailing
                ' backslash so file names can be appended to it directly.
                NewTheme.Name = ThemeFolder.Substring(ThemeFolder.LastIndexOf("\") + 1)
                NewTheme.ThemeFolderPath = ThemeFolder & "\"
                NewTheme.SoundsEnabled = SoundsEnabled
                Themes.Add(NewTheme)
            Next
        Catch ex As Exception
            MyHelper.HandleException(ex, "GameAppViewModel.LoadThemes()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Compares names case-insensitively through ToUpper and keeps scanning after a match, so if
    ''' two themes share a name the later one wins; with no match ActiveTheme keeps its previous
    ''' value. A Nothing TargetThemeName throws once at least one theme exists, and the exception
    ''' lands in the handler.
    ''' </summary>
    Public Sub ActivateTheme(ByVal TargetThemeName As String)
        Try
            For Each ThisTheme As Theme In Themes
                If ThisTheme.Name.ToUpper = TargetThemeName.ToUpper Then
                    ActiveTheme = ThisTheme
                End If
            Next
        Catch ex As Exception
            MyHelper.HandleException(ex, "GameAppViewModel.ActivateTheme()", False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the ten game tiles from a slide list laid out as alternating gameboard and polling
    ''' slides, with the team polling slide taken from the end.
    ''' </summary>
    Public Sub OrderSlidesToGameView(ByVal TargetSlides As BindingList(Of Slide))
        Try
            ' Both columns are cleared before the count check, so a list that is too short leaves
            ' them empty rather than holding the previous game's tiles.
            ASlideTiles.Clear()
            BSlideTiles.Clear()
            ' Twenty slides feed the tiles (indexes 0 to 19) and at least one more is needed for
            ' the team slide; with more than 21 slides, those from index 20 up to the
            ' second-to-last are not used.
            If TargetSlides.Count < 21 Then
                Throw New Exception("There are not enough slides to create gameboard.")
            End If
            Dim TargetGameboardSlide As Integer
            Dim TargetPollingSlide As Integer
            Dim NewSlideTile As SlideTile
            ' Pass i takes slide 2i as the gameboard slide and slide 2i+1 as its polling slide: i
            ' = 3 uses slides 6 and 7 and sets TileText to "6/7".
            For i = 0 To 9
                TargetGameboardSlide = i * 2
                TargetPollingSlide = TargetGameboardSlide + 1
                NewSlideTile = New SlideTile
                NewSlideTile.IsEnabled = True
                NewSlideTile.GameboardSlide = TargetSlides(TargetGameboardSlide)
                NewSlideTile.PollingSlide = TargetSlides(TargetPollingSlide)
                ' MaxPoints becomes the highest AnswerPoints among the polling slide's answers,
                ' measured against the tile's starting MaxPoints; answers worth 10, 30 and 20 give
                ' 30 when that starting value is lower.
                For Each Answer In NewSlideTile.PollingSlide.Question.Answers
                    If Answer.AnswerPoints > NewSlideTile.MaxPoints Then
                        NewSlideTile.MaxPoints = Answer.AnswerPoints
                    End If
                Next
                ' Only tiles whose answers can score are marked pollable and set unpolled; a tile
                ' with no positive points keeps whatever IsPollable value a new SlideTile starts
                ' with, and UnpolledSlidesCount checks that flag.
                If NewSlideTile.MaxPoints > 0 Then
                    NewSlideTile.IsPollable = True
                    NewSlideTile.IsPolled = False
                End If
                NewSlideTile.TileText = TargetGameboardSlide & "/" & TargetPollingSlide
                ' Even passes go to column A and odd passes to column B, each inserted at index 0,
                ' so the first slide pair ends up last: A reads 16/17, 12/13, 8/9, 4/5, 0/1.
                Select Case i
                    Case 0, 2, 4, 6, 8
                        ASlideTiles.Insert(0, NewSlideTile)
                    Case 1, 3, 5, 7, 9
                        BSlideTiles.Insert(0, NewSlideTile)
                End Select
            Next
            ' The team polling slide is always the final slide of the list, not necessarily index
            ' 20.
            TeamSlideTile.PollingSlide = TargetSlides(TargetSlides.Count - 1)
        Catch ex As Exception
            MyHelper.HandleException(ex, "GameAppViewModel.OrderSlidesToGameView()", True)
        End Try
    End Sub

    ''' <summary>
    ''' Slide IDs run down each board column in turn, GridRowCount IDs per column, and the result is
    ''' the row-major position in an items list that fills left to right. For 4x4, ID 7 falls in 5
    ''' to 9, so X = 1 and Y = 2, giving 2 * 4 + 1 = 9.
    ''' </summary>
    Public Function ConvertSlideIDToItemsListIndex(ByVal TargetSlideID) As Integer
        Dim ItemsListIndex As Integer = -1
        Try
            Dim X As Integer
            Dim Y As Integer
            Dim NumColumns As Integer
            ' An ID outside the ranges for the current style matches no case, leaving X and Y at 0
            ' so the result is 0; -1 is returned only when an exception is caught.
            Select Case GameBoardStyle
                ' 3x3 board: three columns of four IDs, 0 to 11; ID 11 gives X = 2 and Y = 3, so
                ' the index is 3 * 3 + 2 = 11.
                Case ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._3x3
                    NumColumns = 3
                    ' TargetSlideID is declared without a type, so these range tests and
                    ' subtractions are late-bound Object operations; a value that cannot be
                    ' compared with an Integer throws into the handler.
                    Select Case TargetSlideID
                        Case 0 To 3
                            X = 0
                            Y = TargetSlideID - 0
                        Case 4 To 7
                            X = 1
                            Y = TargetSlideID - 4
                        Case 8 To 11
                            X = 2
                            Y = TargetSlideID - 8
                    End Select

                Case ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._4x4
                    NumColumns = 4
                    Select Case TargetSlideID
                        Case 0 To 4
                            X = 0
                            Y = TargetSlideID - 0
                        Case 5 To 9
                            X = 1
                            Y = TargetSlideID - 5
                        Case 10 To 14
                            X = 2
                            Y = TargetSlideID - 10
                        Case 15 To 19
                            X = 3
                            Y = TargetSlideID - 15
                    End Select

                ' 5x5 board: five columns of six IDs, 0 to 29; ID 13 gives X = 2 and Y = 1, so the
                ' index is 1 * 5 + 2 = 7.
                Case ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._5x5
                    NumColumns = 5
                    Select Case TargetSlideID
                        Case 0 To 5
                            X = 0
                            Y = TargetSlideID - 0
                        Case 6 To 11
                            X = 1
                            Y = TargetSlideID - 6
                        Case 12 To 17
                            X = 2
                            Y = TargetSlideID - 12
                        Case 18 To 23
                            X = 3
                            Y = TargetSlideID - 18
                        Case 24 To 29
                            X = 4
                            Y = TargetSlideID - 24
                    End Select
            End Select
            ItemsListIndex = Y * NumColumns + X
        Catch ex As Exception
            MyHelper.HandleException(ex, "GameAppViewModel.ConvertSlideIDToItemsListIndex()", True)
        End Try
        Return ItemsListIndex
    End Function

    ''' <summary>
    ''' Counts tiles in both columns that are pollable and still unpolled; with ten pollable tiles
    ''' of which three are polled it returns 7, and it returns 0 before OrderSlidesToGameView has
    ''' filled the columns.
    ''' </summary>
    Public Function UnpolledSlidesCount() As Integer
        Dim ReturnValue As Integer = 0
        Try
            For Each tile As SlideTile In ASlideTiles
                If tile.IsPollable AndAlso tile.IsPolled = False Then
                    ReturnValue += 1
                End If
            Next
            For Each tile As SlideTile In BSlideTiles
                If tile.IsPollable AndAlso tile.IsPolled = False Then
                    ReturnValue += 1
                End If
            Next
        Catch ex As Exception
            MyHelper.HandleException(ex, "GameAppViewModel.UnpolledSlidesCount()", True)
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Adds the three styles in ascending size; it is called from the constructor, and Clear makes
    ''' any repeated call yield the same three entries.
    ''' </summary>
    Private Sub LoadGameBoardStyleList()
        GameBoardStyleList.Clear()
        GameBoardStyleList.Add(New GameBoardStyle(ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._3x3))
        GameBoardStyleList.Add(New GameBoardStyle(ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._4x4))
        GameBoardStyleList.Add(New GameBoardStyle(ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._5x5))
    End Sub

#End Region

    ''' <summary>
    ''' Nothing until Initialize assigns it; LoadThemes reads the file system through it.
    ''' </summary>
    Private MyComputer As Microsoft.VisualBasic.Devices.Computer
    ''' <summary>
    ''' Used by every catch block in the class to report exceptions along with the name of the
    ''' failing method.
    ''' </summary>
    Private MyHelper As New Helper

End Class
