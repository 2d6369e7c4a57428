''' <summary>
''' Carries display settings for a poll template: chart type, per-option colours, value and label
''' formats, message styling and the "please vote" banner. The setters for the chart type, the
''' message font colour, the four enum settings and the banner message also stamp
''' LastModifiedDateTime with the local time. Plain auto-properties and the timestamp's own setter
''' do not stamp it. The getters for the chart value type and the banner position turn None into
''' their defaults.
''' </summary>
<Serializable()> _
Public Class TemplateSettings
    Property TemplateSettingId As Integer
    Property ParticipantListId As Integer
    Property TemplateId As Integer?
    Property TemplateName As String

    Private m_DefaultChartType As String
    Property DefaultChartType As String
        Get
            Return m_DefaultChartType
        End Get
        Set(value As String)
            m_DefaultChartType = value
            _LastModifiedDateTime = Now
        End Set
    End Property

    ''' <summary>
    ''' None of these colour auto-properties, nor any other property without a body, changes
    ''' LastModifiedDateTime.
    ''' </summary>
    Property ChartOption1Color As String
    Property ChartOption2Color As String
    Property ChartOption3Color As String
    Property ChartOption4Color As String
    Property ChartOption5Color As String
    Property ChartOption6Color As String
    Property ChartOption7Color As String
    Property ChartOption8Color As String
    Property ChartOption9Color As String
    Property ChartOption10Color As String
    Property ChartValueDecimalPlaces As Integer
    Property ShowChart As Boolean

    Private m_MessageFontColor As String
    Property MessageFontColor As String
        Get
            Return m_MessageFontColor
        End Get
        Set(value As String)
            m_MessageFontColor = value
            _LastModifiedDateTime = Now
        End Set
    End Property

    Property MessageFontSize As Double
    Property MessageBackgroundOpacity As Double


    ''' <summary>
    ''' Percent and Number are aliases that share the values of Percentage and Numeric, so they
    ''' compare equal and cannot be told apart once stored.
    ''' </summary>
    Enum ChartValueTypeEnum
        None
        Percentage
        Numeric
        Percent = Percentage
        Number = Numeric
    End Enum
    Private _ChartValueType As ChartValueTypeEnum = ChartValueTypeEnum.Percentage
    Property ChartValueType As ChartValueTypeEnum
        Get
            ' None written through the setter reads back as Percentage. The correction is stored
            ' in the field without a new timestamp.
            If _ChartValueType = ChartValueTypeEnum.None Then
                _ChartValueType = ChartValueTypeEnum.Percentage
            End If
            Return _ChartValueType
        End Get
        Set(value As ChartValueTypeEnum)
            _ChartValueType = value
            _LastModifiedDateTime = Now
        End Set
    End Property

    Enum ChartLabelTypeEnum
        Alpha
        Numeric
        PercentageAndLetter
        ''' <summary>
        ''' LetterOnly is an alias with the same value as Alpha.
        ''' </summary>
        LetterOnly = Alpha
    End Enum
    Private _ChartLabelType As ChartLabelTypeEnum = ChartLabelTypeEnum.Alpha
    Property ChartLabelType As ChartLabelTypeEnum
        Get
            Return _ChartLabelType
        End Get
        Set(value As ChartLabelTypeEnum)
            _ChartLabelType = value
            _LastModifiedDateTime = Now
        End Set
    End Property

    Enum BackgroundStyleEnum
        Transparent
        LightGlass
        DarkGlass
        SolidBlack
        SolidWhite
    End Enum
    Private _BackgroundStyle As BackgroundStyleEnum = BackgroundStyleEnum.LightGlass
    Property BackgroundStyle As BackgroundStyleEnum
        Get
            Return _BackgroundStyle
        End Get
        Set(value As BackgroundStyleEnum)
            _BackgroundStyle = value
            _LastModifiedDateTime = Now
        End Set
    End Property

    Enum PleaseVoteNowPositionEnum
        None
        Top
        Bottom
    End Enum
    Private _PleaseVoteNowPosition As PleaseVoteNowPositionEnum = PleaseVoteNowPositionEnum.Top
    Property PleaseVoteNowPosition As PleaseVoteNowPositionEnum
        Get
            ' As with the chart value type, None is replaced by Top on read, and the field is
            ' updated without touching the timestamp.
            If _PleaseVoteNowPosition = PleaseVoteNowPositionEnum.None Then
                _PleaseVoteNowPosition = PleaseVoteNowPositionEnum.Top
            End If
            Return _PleaseVoteNowPosition
        End Get
        Set(value As PleaseVoteNowPositionEnum)
            _PleaseVoteNowPosition = value
            _LastModifiedDateTime = Now
        End Set
    End Property

    Private _PleaseVoteNowMessage As String = "Please Vote Now"
    Property PleaseVoteNowMessage As String
        Get
            Return _PleaseVoteNowMessage
        End Get
        Set(value As String)
            _PleaseVoteNowMessage = value
            _LastModifiedDateTime = Now
        End Set
    End Property

    Private _LastModifiedDateTime As DateTime
    ''' <summary>
    ''' Setting this directly replaces any stamp from the other setters, and a later change to a
    ''' stamping property replaces it again.
    ''' </summary>
    Property LastModifiedDateTime As DateTime
        Get
            Return _LastModifiedDateTime
        End Get
        Set(value As DateTime)
            _LastModifiedDateTime = value
        End Set
    End Property

    ''' <summary>
    ''' The shown code sets no defaults for these auto-properties, so they start at False and 0.
    ''' </summary>
    Property KeepAlive As Boolean
    Property KeepAliveTimeoutDays As Integer

    Property RemoveVote As Boolean

End Class
