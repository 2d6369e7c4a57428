' Lets the user switch a bound VotingRule to a custom rule, edit its pass percentage and save it.
' The rule comes from the DataContext, and the handlers copy the percentage between
' DefinedPassPercentageString and DefinedPassPercentag before raising VotingRuleChanged so
' listeners see the current value. Saving checks the string with NumericInputHelper first, and
' only then locks the panel and hands the rule to QuestionViewModel.SessionVotingRule.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input

Public Class VotingRuleControl
    ' -- Dependency Properties --
    Public Shared ReadOnly EnableSessionRuleOptionProperty As DependencyProperty =
        DependencyProperty.Register(NameOf(EnableSessionRuleOption), GetType(Boolean), GetType(VotingRuleControl))

    ' -- Normal Properties --
    ' Fired when VotingRule is changed.
    Public Event VotingRuleChanged()

    ''' <summary>
    ''' Starts as a default rule so the handlers have an object before any binding, and is replaced
    ''' once the DataContext becomes a VotingRule.
    ''' </summary>
    Private CurrentDataContext As New VotingRule

    Public Property EnableSessionRuleOption As Boolean
        Get
            Return DirectCast(GetValue(EnableSessionRuleOptionProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(EnableSessionRuleOptionProperty, value)
        End Set
    End Property

    Private Sub ChangeRuleBtn_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        CustomRulePanel.IsEnabled = True
        SaveRuleBtn.Visibility = Visibility.Visible
        CustomRulePanel.Visibility = Visibility.Visible
        ' The rule is marked Custom before the event is raised, so listeners already see the
        ' custom rule while it is still being edited.
        CurrentDataContext.Rule = ElectionAppUserControl.VotingRuleEnum.Custom
        CurrentDataContext.DefinedPassPercentag = CurrentDataContext.DefinedPassPercentageString
        RaiseEvent VotingRuleChanged()
    End Sub
    Private Sub SaveRuleBtn_Click(sender As Object, e As RoutedEventArgs)
        Dim _passingPercentValidationResult As Decimal
        Dim _error As String = String.Empty

        ' If validation fails, the method beeps and returns with the panel still enabled and the
        ' save button visible, so the user can correct the value and nothing is published.
        If Not NumericInputHelper.TryValidatePassingValue(CurrentDataContext.DefinedPassPercentageString, CurrentDataContext.IsCustomSubRulePercent, _passingPercentValidationResult, _error) Then
            System.Media.SystemSounds.Beep.Play()
            Return
        End If
        CustomRulePanel.IsEnabled = False
        SaveRuleBtn.Visibility = Visibility.Collapsed
        QuestionViewModel.SessionVotingRule = CurrentDataContext
        CurrentDataContext.DefinedPassPercentag = CurrentDataContext.DefinedPassPercentageString
        RaiseEvent VotingRuleChanged()
    End Sub
    Private Sub MyVotingRuleControl_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        If TypeOf (DataContext) Is VotingRule Then
            CurrentDataContext = DataContext
            ' Assigning each property to itself runs its setter again for the newly bound rule.
            CurrentDataContext.IsCustomSubRuleNumber = CurrentDataContext.IsCustomSubRuleNumber
            CurrentDataContext.IsCustomSubRulePercent = CurrentDataContext.IsCustomSubRulePercent
            ' Seeds the editable string from the stored percentage so the text shown matches the
            ' new rule.
            CurrentDataContext.DefinedPassPercentageString = CurrentDataContext.DefinedPassPercentag
        End If
    End Sub
    Private Sub SessionRuleChangedEvent(sender As Object, e As RoutedEventArgs)
        CurrentDataContext.DefinedPassPercentag = CurrentDataContext.DefinedPassPercentageString
        RaiseEvent VotingRuleChanged()
    End Sub
End Class
