Imports System.ComponentModel

''' <summary>
''' A named value that describes a session (venue, date, ...), optionally limited to a list of
''' possible values.
''' </summary>
<Serializable()>
Public Class MetadataKeyValuePair

    Public Enum MetadataValueDataTypeEnumeration
        Text = 0
        Number = 1
        DateTime = 2
        YesNo = 3
    End Enum

    Public Property MetadataKey As String = String.Empty
    Public Property MetadataValue As String = String.Empty
    Public Property MetadataValueDataType As MetadataValueDataTypeEnumeration = MetadataValueDataTypeEnumeration.Text
    Public Property IsRequired As Boolean
    Public Property MustUseMetadataKeyPossibleValues As Boolean
    Public Property MetadataKeyPossibleValues As New BindingList(Of MetadataKeyPossibleValue)
End Class

<Serializable()>
Public Class MetadataKeyPossibleValue
    Public Property PossibleValue As String = String.Empty
End Class

''' <summary>
''' A named value that sessions are searched by, optionally limited to a list of possible values.
''' </summary>
<Serializable()>
Public Class SearchKeyValuePair

    Public Enum SearchValueDataTypeEnumeration
        Text = 0
        Number = 1
        DateTime = 2
        YesNo = 3
    End Enum

    Public Property SearchKey As String = String.Empty
    Public Property SearchValue As String = String.Empty
    Public Property SearchValueDataType As SearchValueDataTypeEnumeration = SearchValueDataTypeEnumeration.Text
    Public Property IsRequired As Boolean
    Public Property MustUseSearchKeyPossibleValues As Boolean
    Public Property SearchKeyPossibleValues As New BindingList(Of SearchKeyPossibleValue)
End Class

<Serializable()>
Public Class SearchKeyPossibleValue
    Public Property PossibleValue As String = String.Empty
End Class

''' <summary>
''' A label on a session, such as the app that ran it.
''' </summary>
<Serializable()>
Public Class Tag
    Public Property TagId As Integer
    Public Property Name As String = String.Empty
End Class

''' <summary>
''' A group of slides whose answers are grouped the same way (for example the slides of one
''' category in a game).
''' </summary>
<Serializable()>
Public Class SlideGroup

    Public Enum SlideGroupTypeEnumeration
        Standard = 0
        Weighted = 1
    End Enum

    Public Property SlideGroupID As Integer
    Public Property SlideGroupName As String = String.Empty
    Public Property SlideGroupType As SlideGroupTypeEnumeration = SlideGroupTypeEnumeration.Standard
    Public Property AnswerGroups As New BindingList(Of AnswerGroup)
End Class

<Serializable()>
Public Class AnswerGroup
    Public Property AnswerGroupID As Integer
    Public Property AnswerGroupName As String = String.Empty
End Class

''' <summary>
''' The question text and place of a slide, enough to name it in a timeline filter.
''' </summary>
<Serializable()>
Public Class PartialSlideInfo
    Public Property QuestionText As String = String.Empty
    ''' <summary>
    ''' The slide's MasterSlideExternalID.
    ''' </summary>
    Public Property SlideId As String = String.Empty
    Public Property SlideOrdinal As Integer
End Class
