Imports System.ComponentModel

''' <summary>
''' Class definition that models the response data associated with a particular slide group
''' </summary>
Public Class SlideGroupResponseTag

#Region "Properties"
    ''' <summary>
    ''' ID of slide group to which the response data in this class relates
    ''' </summary>
    Public Property SlideGroupID As Integer

    ''' <summary>
    ''' List of Master Slide Response Tags
    ''' </summary>
    Public Property MasterSlideResponseTags As New BindingList(Of MasterSlideResponseTag)
#End Region

End Class


''' <summary>
''' Class definition that models the answer-level data for answer groups
''' associated with a particular master slide key
''' </summary>
Public Class MasterSlideResponseTag

#Region "Properties"
    ''' <summary>
    ''' Master Slide Key of the slide upon which the answer groups are based 
    ''' </summary>
    Public Property MasterSlideKey As String = String.Empty

    ''' <summary>
    ''' List of Answer Group Response Tags
    ''' </summary>
    Public Property AnswerGroupResponseTags As New BindingList(Of AnswerGroupResponseTag)
#End Region

End Class


''' <summary>
''' Class definition that models response answers for the purpose of 
''' associating those answers with a particular answer group
''' </summary>
Public Class AnswerGroupResponseTag

#Region "Properties"
    ''' <summary>
    ''' Database record ID of the Answer Group
    ''' </summary>
    Public Property AnswerGroupID As Integer

    ''' <summary>
    ''' Display label of the answer group. It starts as String.Empty rather than Nothing, so it can
    ''' be read without a null check unless it is explicitly set to Nothing.
    ''' </summary>
    Public Property AnswerGroupLabel As String = String.Empty
    

    ''' <summary>
    ''' List of Response Answers that are cateogorized into this answer group
    ''' </summary>
    Public Property AnswerResponseTags As New BindingList(Of AnswerResponseTag)
#End Region


End Class


''' <summary>
''' Class definition that models individual response answers
''' </summary>
Public Class AnswerResponseTag

    ''' <summary>
    ''' Ordinal of the associated answer. It stays 0 until assigned, so a value of 0 alone does not
    ''' show that an ordinal was set.
    ''' </summary>
    Public Property AnswerOrdinal As Integer = 0

    ''' <summary>
    ''' Answer Label of the associated answer
    ''' </summary>
    Public Property AnswerLabel As String = String.Empty
    
    ''' <summary>
    ''' Answer Text of the associated answer
    ''' </summary>
    Public Property AnswerText As String = String.Empty

    ''' <summary>
    ''' Answer Value Absolute response
    ''' </summary>
    Public Property AnswerValueAbsolute As Single = 0.0F

End Class


''' <summary>
''' This class models the association between a particular AnswerGroupID 
''' and a particular series index. It is need to provide a way to annotate
''' how a particular series point index is associated with a particular Answer
''' Group.
''' E.g. In the I-Clicker Comparison Mode -- The first slide (Original Slide)
''' may be associated with answer group ID 3 and the second slide may be associated 
''' with answer group ID 6. We want to draw all the points relating to answer group ID 3 
''' in series index 0. All the points relating to Answer Group ID 6 should be plotted
''' in series index 1.
''' </summary>
Public Class AnswerGroupToSeriesPointMapper

    ''' <summary>
    ''' Answer group IDs to pair with series point indexes, for example ID 3 with index 0 and ID 6
    ''' with index 1.
    ''' </summary>
    Private AnswerGroupIDs As List(Of Integer)
    Private SeriesPointIndexes As List(Of Integer)

    ''' <summary>
    ''' Associates an answer group ID with the series index its points are drawn in, for example
    ''' Map(3, 0) and then Map(6, 1).
    ''' </summary>
    Public Sub Map(ByVal TargetAnswerGroupID As Integer, ByVal TargetSeriesPointIndex As Integer)

    End Sub

    ''' <summary>
    ''' Returns the series index for an answer group ID. The result is typed Object, so callers
    ''' convert it before using it as an index.
    ''' </summary>
    Public Function SeriesPointIndex(ByVal TargetAnswerGroupID As Integer) As Object

    End Function

End Class
