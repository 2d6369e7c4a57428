Imports System.Windows
Imports System.Windows.Controls

Namespace ElectionAppViewModels
    ''' <summary>
    ''' Picks the template for one topic in the topic list (QuestionsControl): a DataTemplate that the
    ''' resources around the item hold for the item's type, else the default presentation.
    ''' </summary>
    Public Class ElectionQuestionSelDataTemplateSelector
        Inherits DataTemplateSelector

        Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
            Dim element = TryCast(container, FrameworkElement)
            If item IsNot Nothing AndAlso element IsNot Nothing Then
                Dim template = TryCast(element.TryFindResource(New DataTemplateKey(item.GetType())), DataTemplate)
                If template IsNot Nothing Then Return template
            End If
            Return MyBase.SelectTemplate(item, container)
        End Function
    End Class
End Namespace

Namespace ElectionAppViewModels
    ''' <summary>
    ''' Where a topic's results come from: keypads, the online session, or both (hybrid). The topic
    ''' list offers these values (QuestionsControl resource dataFromVotingApiEnum).
    ''' </summary>
    Public Enum eResultSource
        Keypad
        Online
        Hybrid
    End Enum
End Namespace
