' Holds the state of a trivia game window for data binding: which screen is shown, the board
' layout, the loaded themes and the slide tiles built from imported slides. Setting CurrentView
' collapses every screen's Visibility property and then shows only the ones for the chosen view,
' and setting GameBoardStyle derives the grid's column and row counts. OrderSlidesToGameView turns
' slides into SlideTile objects in SlideTiles, and ConvertSlideIDToItemsListIndex and
' UnpolledSlidesCount then read that layout. Initialize must run before LoadThemes, because theme
' loading reads the Devices.Computer stored there, and every setter raises PropertyChanged so
' bound controls refresh.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows

Public Class GameAppViewModel
    Implements INotifyPropertyChanged

#Region "Enumerations"


    ''' <summary>
    ''' Each value is handled by the CurrentView setter, which maps it to one or two screen
    ''' Visibility properties; adding a value needs a matching Case there or every screen stays
    ''' collapsed.
    ''' </summary>
    Public Enum AppViewTypeEnumeration
        CreateQuestionsView
        LoadQuestionsView            'questions come from powerpoint slides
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

#Region "Peroperties"
    ''' <summary>
    ''' BindingList raises its own list-change notifications on Clear and Add, so LoadThemes can
    ''' refill it in place; the setter's PropertyChanged fires only when the whole list is replaced.
    ''' </summary>
    Private _Themes As New BindingList(Of Theme)
    Public Property Themes As BindingList(Of Theme)
        Get
            Return _Themes
        End Get
        Set(value As BindingList(Of Theme))
            _Themes = value
            OnPropertyChanged("Themes")
        End Set
    End Property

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
    ''' The field is initialized directly, so the setter's visibility logic does not run at
    ''' construction; the Visibility field defaults are chosen to match PlayGameView, leaving only
    ''' the game setup screen visible.
    ''' </summary>
    Private _CurrentView As AppViewTypeEnumeration = GameAppViewModel.AppViewTypeEnumeration.PlayGameView
    Public Property CurrentView As AppViewTypeEnumeration
        Get
            Return _CurrentView
        End Get
        Set(value As AppViewTypeEnumeration)
            ' PropertyChanged for CurrentView is raised before the Visibility properties are
            ' updated, so a handler reacting to it still sees the previous screen's visibilities.
            _CurrentView = value
            OnPropertyChanged("CurrentView")

            ' Every screen is collapsed and the dimmer is reset first, so the Select below only
            ' has to turn on what the new view needs and no screen from the previous view stays
            ' visible.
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
                ' The team slide polling view is layered on top of the polling view, so both are
                ' made visible together.
                Case AppViewTypeEnumeration.TeamSlidePollingView
                    TeamSlidePollingViewVisibility = Visibility.Visible
                    PollingViewVisibility = Visibility.Visible
                Case AppViewTypeEnumeration.PollingView
                    PollingViewVisibility = Visibility.Visible
                Case AppViewTypeEnumeration.ScoresView
                    ScoresViewVisibility = Visibility.Visible
                ' The winners view is the one case that removes the background dimming, setting
                ' opacity from the reset value of 0.4 to 0.0.
                Case AppViewTypeEnumeration.WinnersView
                    GameBackgroundDimmerOpacity = 0.0
                    WinnersViewVisibility = Visibility.Visible
                Case AppViewTypeEnumeration.TitleScreenView
                    TitleScreenViewVisibility = Visibility.Visible
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Like CurrentView, this field is initialized directly, so GridColumnCount and GridRowCount
    ''' keep their own defaults of 4 and 5 until GameBoardStyle is assigned through the property.
    ''' </summary>
    Private _GameBoardStyle As GameBoardStyle.GameBoardStyleEnumeration = ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration.Linear
    Public Property GameBoardStyle As GameBoardStyle.GameBoardStyleEnumeration
        Get
            Return _GameBoardStyle
        End Get
        Set(value As GameBoardStyle.GameBoardStyleEnumeration)
            _GameBoardStyle = value
            OnPropertyChanged("GameBoardStyle")

            ' Each grid style gets one more row than it has columns, so the cell counts are 3×4 =
            ' 12, 4×5 = 20 and 5×6 = 30; these products equal the minimum slide counts checked in
            ' OrderSlidesToGameView and the ID ranges in ConvertSlideIDToItemsListIndex.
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
                ' Linear lays tiles out in a single column, with a row count of 0 instead of a
                ' fixed grid height.
                Case ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration.Linear
                    GridColumnCount = 1
                    GridRowCount = 0
            End Select
        End Set
    End Property

    Private _GameBoardStyleList As New List(Of GameBoardStyle)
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
    ''' Default matches the value the CurrentView setter resets to for every view except
    ''' WinnersView.
    ''' </summary>
    Private _GameBackgroundDimmerOpacity As Single = 0.4
    Public Property GameBackgroundDimmerOpacity As Single
        Get
            Return _GameBackgroundDimmerOpacity
        End Get
        Set(value As Single)
            _GameBackgroundDimmerOpacity = value
            OnPropertyChanged("GameBackgroundDimmerOpacity")
        End Set
    End Property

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
    ''' Rebuilt by OrderSlidesToGameView; UnpolledSlidesCount counts over it and
    ''' ConvertSlideIDToItemsListIndex computes positions into a list laid out like it.
    ''' </summary>
    Private _SlideTiles As New BindingList(Of SlideTile)
    Public Property SlideTiles As BindingList(Of SlideTile)
        Get
            Return _SlideTiles
        End Get
        Set(value As BindingList(Of SlideTile))
            _SlideTiles = value
            OnPropertyChanged("SlideTiles")
        End Set
    End Property

    ''' <summary>
    ''' Starts as a new SlideTile rather than Nothing, so bindings to its members have an object to
    ''' read before any tile is chosen.
    ''' </summary>
    Private _ActiveSlideTile As New SlideTile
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
    ''' LoadThemes copies this value into each Theme as it is created, so changing it afterwards
    ''' does not reach themes already loaded until LoadThemes runs again.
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

    ''' <summary>
    ''' The tip texts are plain defaults with vbCrLf line breaks; assigning through the property
    ''' replaces them and notifies bound controls.
    ''' </summary>
    Private _CreateQuestionsTip As String = "Choose # of questions in the game." & vbCrLf &
        "Then click button to launch template questions to edit in PowerPoint." & vbCrLf
    Public Property CreateQuestionsTip As String
        Get
            Return _CreateQuestionsTip
        End Get
        Set(value As String)
            _CreateQuestionsTip = value
            OnPropertyChanged("CreateQuestionsTip")
        End Set
    End Property

    Private _LoadQuestionsTip As String = "Give game a name.  " & vbCrLf &
        "Then click button to import questions from the PowerPoint presentation you have prepared."
    Public Property LoadQuestionsTip As String
        Get
            Return _LoadQuestionsTip
        End Get
        Set(value As String)
            _LoadQuestionsTip = value
            OnPropertyChanged("LoadQuestionsTip")
        End Set
    End Property

    Private _PlayGameTip As String = "Select a game to play now." & vbCrLf &
        "You will be able to alter team info before the game starts." & vbCrLf
    Public Property PlayGameTip As String
        Get
            Return _PlayGameTip
        End Get
        Set(value As String)
            _PlayGameTip = value
            OnPropertyChanged("PlayGameTip")
        End Set
    End Property


#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Set only by Initialize; LoadThemes dereferences it, so calling LoadThemes first fails and
    ''' the exception goes to MyHelper.
    ''' </summary>
    Private MyComputer As Devices.Computer
    Private MyHelper As New Helper

    ''' <summary>
    ''' Only the board style choices are filled here; themes need a data path and computer object,
    ''' so they wait for Initialize.
    ''' </summary>
    Public Sub New()

        LoadGameBoardStyleList()
    End Sub

    ''' <summary>
    ''' Stores the computer object before loading themes because LoadThemes reads its FileSystem; a
    ''' failure anywhere is passed to MyHelper instead of being thrown to the caller.
    ''' </summary>
    Public Sub Initialize(ByVal AppDataRootPath As String, ByVal ThisComputer As Devices.Computer)

        Try
            MyComputer = ThisComputer
            LoadThemes(AppDataRootPath)

        Catch ex As Exception
            MyHelper.HandleException(ex, "GameAppViewModel.Initialize()", False)
        End Try

    End Sub

    ''' <summary>
    ''' Replaces the theme list with one Theme per subdirectory of AppDataRootPath\Themes. The theme
    ''' name is the text after the last backslash, so a folder "...\Themes\Ocean" yields Name
    ''' "Ocean" and ThemeFolderPath "...\Themes\Ocean\". Because the list is cleared first, an
    ''' exception partway through leaves only the themes added so far.
    ''' </summary>
    Public Sub LoadThemes(ByVal AppDataRootPath As String)

        Try
            Themes.Clear()

            For Each ThemeDirectory In MyComputer.FileSystem.GetDirectories(AppDataRootPath & "\Themes")
                Dim NewTheme As New Theme
                NewTheme.Name = ThemeDirectory.Substring(ThemeDirectory.LastIndexOf("\") + 1)
                NewTheme.ThemeFolderPath = ThemeDirectory & "\"
                NewTheme.SoundsEnabled = SoundsEnabled
                Themes.Add(NewTheme)
            Next

        Catch ex As Exception
            MyHelper.HandleException(ex, "GameAppViewModel.LoadThemes()", False)
        End Try

    End Sub

    ''' <summary>
    ''' Matches names case-insensitively by comparing upper-cased strings. The loop does not stop at
    ''' a match, so if two themes share a name the last one wins; with no match ActiveTheme keeps
    ''' its previous value, and a Nothing name raises an exception that MyHelper handles.
    ''' </summary>
    Public Sub ActivateTheme(ByVal TargetThemeName As String)

        Try
            For Each sTheme As Theme In Themes
                If sTheme.Name.ToUpper = TargetThemeName.ToUpper Then
                    ActiveTheme = sTheme
                End If
            Next

        Catch ex As Exception
            MyHelper.HandleException(ex, "GameAppViewModel.ActivateTheme()", False)
        End Try

    End Sub

    ''' <summary>
    ''' Builds one SlideTile per slide, in the order given. SlideTiles is cleared before the size
    ''' check, so if there are too few slides for the grid the thrown exception leaves the tile list
    ''' empty. The grid minimums are only lower bounds: with 25 slides on a 4x4 board all 25 become
    ''' tiles.
    ''' </summary>
    Public Sub OrderSlidesToGameView(ByVal TargetSlides As BindingList(Of ARModels.Slide))

        Try
            Dim ArrangedSlides As New BindingList(Of ARModels.Slide)

            SlideTiles.Clear()

            Select Case GameBoardStyle
                Case ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._3x3
                    If TargetSlides.Count < 12 Then
                        Throw New Exception("There are not enough slides to create 3x3 gameboard.")
                    End If
                Case ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._4x4
                    If TargetSlides.Count < 20 Then
                        Throw New Exception("There are not enough slides to create 4x4 gameboard.")
                    End If
                Case ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._5x5
                    If TargetSlides.Count < 30 Then
                        Throw New Exception("There are not enough slides to create 5x5 gameboard.")
                    End If
                ' Linear accepts any number of slides, including none.
                Case ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration.Linear
                    Dim NumSlides = TargetSlides.Count
                    'no limit on linear slides
            End Select

            For Each sSlide As ARModels.Slide In TargetSlides
                Dim NewTile As New SlideTile
                NewTile.Slide = sSlide

                ' MaxPoints is raised to the largest AnswerPoints above the tile's starting value;
                ' a question with no answers leaves MaxPoints unchanged.
                For Each sAnswer As ARModels.Answer In NewTile.Slide.Question.Answers
                    If sAnswer.AnswerPoints > NewTile.MaxPoints Then NewTile.MaxPoints = sAnswer.AnswerPoints
                Next

                ' Only tiles whose best answer is worth more than 0 are pollable; these start
                ' unpolled, and UnpolledSlidesCount counts them.
                If NewTile.MaxPoints > 0 Then
                    NewTile.IsPollable = True
                    NewTile.IsPolled = False
                End If

                SlideTiles.Add(NewTile)
            Next

        Catch ex As Exception
            MyHelper.HandleException(ex, "GameAppViewModel.OrderSlidesToGameView()", True)
        End Try
    End Sub

    ''' <summary>
    ''' Converts a slide ID into a position in a row-by-row item list. IDs fill the grid one column
    ''' at a time from top to bottom, with each column as tall as GridRowCount for that style (4, 5
    ''' or 6), so the ID range picks the column and the offset within that range picks the row. For
    ''' 4x4, ID 7 falls in 5 To 9, giving column 1, row 2 and index 2 × 4 + 1 = 9.
    ''' </summary>
    Public Function ConvertSlideIDToItemsListIndex(ByVal TargetSlideID) As Integer
        ' -1 is returned only if an exception occurs before Index is assigned; in every other case
        ' the formula below sets it.
        Dim Index As Integer = -1
        Dim GridWidth As Integer
        Dim tempCol As Integer
        Dim tempRow As Integer

        Try
            Select Case Me.GameBoardStyle
                Case ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._3x3
                    GridWidth = 3
                    Select Case TargetSlideID
                        Case 0 To 3
                            tempCol = 0
                            tempRow = TargetSlideID - 0
                        Case 4 To 7
                            tempCol = 1
                            tempRow = TargetSlideID - 4
                        Case 8 To 11
                            tempCol = 2
                            tempRow = TargetSlideID - 8
                    End Select
                Case ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._4x4
                    GridWidth = 4
                    Select Case TargetSlideID
                        Case 0 To 4
                            tempCol = 0
                            tempRow = TargetSlideID - 0
                        Case 5 To 9
                            tempCol = 1
                            tempRow = TargetSlideID - 5
                        Case 10 To 14
                            tempCol = 2
                            tempRow = TargetSlideID - 10
                        Case 15 To 19
                            tempCol = 3
                            tempRow = TargetSlideID - 15
                    End Select
                ' For 5x5, ID 13 falls in 12 To 17, giving column 2, row 1 and index 1 × 5 + 2 =
                ' 7.
                Case ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._5x5
                    GridWidth = 5
                    Select Case TargetSlideID
                        Case 0 To 5
                            tempCol = 0
                            tempRow = TargetSlideID - 0
                        Case 6 To 11
                            tempCol = 1
                            tempRow = TargetSlideID - 6
                        Case 12 To 17
                            tempCol = 2
                            tempRow = TargetSlideID - 12
                        Case 18 To 23
                            tempCol = 3
                            tempRow = TargetSlideID - 18
                        Case 24 To 29
                            tempCol = 4
                            tempRow = TargetSlideID - 24
                    End Select

            End Select

            ' An ID outside every range, or the Linear style, leaves tempRow and tempCol at 0, and
            ' Linear also leaves GridWidth at 0, so such inputs produce index 0.
            Index = (tempRow * GridWidth) + tempCol

        Catch ex As Exception
            MyHelper.HandleException(ex, "GameAppViewModel.ConvertSlideIDToItemsListIndex()", True)
        End Try

        Return Index
    End Function

    ''' <summary>
    ''' Counts tiles that can still be polled, meaning IsPollable is set and IsPolled is not. The
    ''' function name itself is the running total, so if an exception interrupts the loop the count
    ''' reached so far is returned.
    ''' </summary>
    Public Function UnpolledSlidesCount() As Integer

        UnpolledSlidesCount = 0

        Try
            For Each sItem As SlideTile In SlideTiles
                If sItem.IsPollable AndAlso
                    Not sItem.IsPolled Then
                    UnpolledSlidesCount += 1
                End If
            Next

        Catch ex As Exception
            MyHelper.HandleException(ex, "GameAppViewModel.UnpolledSlidesCount()", True)
        End Try

        Return UnpolledSlidesCount
    End Function

    ''' <summary>
    ''' Fills the list the user picks a board layout from; only the three grid styles are offered,
    ''' not Linear.
    ''' </summary>
    Private Sub LoadGameBoardStyleList()
        GameBoardStyleList.Clear()
        GameBoardStyleList.Add(New GameBoardStyle(ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._3x3))
        GameBoardStyleList.Add(New GameBoardStyle(ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._4x4))
        GameBoardStyleList.Add(New GameBoardStyle(ScholarGameAppControlLibrary.GameBoardStyle.GameBoardStyleEnumeration._5x5))
    End Sub

#End Region

#Region "Interfaces and Events"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Public so other code can raise notifications too; each setter passes its own property name
    ''' as a string, and that string must match the property name exactly or bindings will not
    ''' refresh.
    ''' </summary>
    Public Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

#End Region

End Class
