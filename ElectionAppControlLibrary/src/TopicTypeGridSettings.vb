''' <summary>
''' Keeps the last row and column layout for three kinds of voting grid, one QuestionGridSettings
''' per grid type. GetLastGridSetting reads the stored layout for a grid type and returns a clone,
''' using a default 9 by 4 layout when none is stored, so callers cannot alter the stored object
''' through the result. UpdateGridSetting writes rows and columns into the stored object, creating
''' it first if it is absent. The participant and answer slots start as Nothing, while the
''' participant group slot starts with a default instance.
''' </summary>
Public Class TopicTypeGridSettings
    Public Property ParticipantGridTopic_GridSetting As QuestionGridSettings
    Public Property AnswerGridTopic_GridSetting As QuestionGridSettings
    Public Property ParticipantGroupTopic_GridSetting As QuestionGridSettings = New QuestionGridSettings

    Public Function GetLastGridSetting(gridType As ElectionAppEnums.VotingGridTypeEnum) As QuestionGridSettings
        ' For a grid type that matches none of the three branches, this default is the layout that
        ' gets cloned and returned.
        Dim gridSetting = New QuestionGridSettings
        If gridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid Then
            Dim participantsGridSetting = Me.ParticipantGridTopic_GridSetting
            If participantsGridSetting Is Nothing Then
                participantsGridSetting = Me.ParticipantGridTopic_GridSetting
            End If
            ' A missing layout is replaced only in the local variable, so the property stays
            ' Nothing until UpdateGridSetting runs for this grid type.
            If participantsGridSetting Is Nothing Then
                participantsGridSetting = New QuestionGridSettings()
            End If
            gridSetting = participantsGridSetting
        ElseIf gridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid Then
            Dim answerGridSettings = Me.AnswerGridTopic_GridSetting
            If answerGridSettings Is Nothing Then
                answerGridSettings = Me.AnswerGridTopic_GridSetting
            End If
            If answerGridSettings Is Nothing Then
                answerGridSettings = New QuestionGridSettings()
            End If
            gridSetting = answerGridSettings
        ElseIf gridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantGroupsGrid Then
            Dim participantsGridSetting = Me.ParticipantGroupTopic_GridSetting
            If participantsGridSetting Is Nothing Then
                participantsGridSetting = Me.ParticipantGroupTopic_GridSetting
            End If
            If participantsGridSetting Is Nothing Then
                participantsGridSetting = New QuestionGridSettings()
            End If
            gridSetting = participantsGridSetting
        End If
        ' Because of the clone, setting Rows to 12 on the returned object leaves the stored layout
        ' unchanged until that object is passed back to UpdateGridSetting.
        Return gridSetting.Clone()
    End Function

    ''' <summary>
    ''' Copies Rows and Cols instead of keeping the passed object, so the caller's instance stays
    ''' independent of the stored one. For the three known grid types, setting must not be Nothing,
    ''' and any other grid type is ignored.
    ''' </summary>
    Public Sub UpdateGridSetting(gridType As ElectionAppEnums.VotingGridTypeEnum, setting As QuestionGridSettings)
        If gridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantsGrid Then
            ' If keeps the existing object when there is one, so an existing layout is updated in
            ' place and only created when absent.
            Me.ParticipantGridTopic_GridSetting = If(Me.ParticipantGridTopic_GridSetting, New QuestionGridSettings())
            Me.ParticipantGridTopic_GridSetting.Cols = setting.Cols
            Me.ParticipantGridTopic_GridSetting.Rows = setting.Rows
        ElseIf gridType = ElectionAppEnums.VotingGridTypeEnum.AnswersGrid Then
            Me.AnswerGridTopic_GridSetting = If(Me.AnswerGridTopic_GridSetting, New QuestionGridSettings())
            Me.AnswerGridTopic_GridSetting.Cols = setting.Cols
            Me.AnswerGridTopic_GridSetting.Rows = setting.Rows
        ElseIf gridType = ElectionAppEnums.VotingGridTypeEnum.ParticipantGroupsGrid Then
            Me.ParticipantGroupTopic_GridSetting = If(Me.ParticipantGroupTopic_GridSetting, New QuestionGridSettings())
            Me.ParticipantGroupTopic_GridSetting.Cols = setting.Cols
            Me.ParticipantGroupTopic_GridSetting.Rows = setting.Rows
        End If
    End Sub

End Class
