''' <summary>
''' The enums sit in a NotInheritable holder class, so they are referenced as Enums.Name.
''' </summary>
Public NotInheritable Class Enums
    ''' <summary>
    ''' Members take the values 0, 1 and so on in declared order, so reordering changes any
    ''' stored or compared number.
    ''' </summary>
    Enum LabelTypeEnumeration
        Alpha
        Numeric
        Number
        Percentage
        AxisLabelOnly
        AxisLabelAndPercentage
    End Enum
    Enum SerieDataValueMemberType
        Number
        Percentage
    End Enum
    ''' <summary>
    ''' Used to identify message transition type.
    ''' </summary>
    Enum MessageTransitionEnumeration
        ''' <summary>
        ''' The default value 0 here is FromTop, not None.
        ''' </summary>
        FromTop
        FromBottom
        Fade
        None
        SlideDown = FromTop
        Transparent = Fade
    End Enum
    ''' <summary>
    ''' Used to identify a Results Transition type.
    ''' </summary>
    Enum ResultTransitionEnumeration
        ''' <summary>
        ''' The default value 0 is FromRight, not None.
        ''' </summary>
        FromRight
        FromLeft
        Fade
        None
    End Enum
    ''' <summary>
    ''' Used to identify a message location.
    ''' </summary>
    Enum MessageLocationEnumeration
        ''' <summary>
        ''' None is 0 and therefore the default.
        ''' </summary>
        None
        Top
        Bottom
        Center
        TopLeft = Top
        BottomLeft = Bottom
        BottomCenter = Bottom
        BelowGraph = Bottom
    End Enum
    ''' <summary>
    ''' Used to identify a results location.
    ''' </summary>
    Enum ResultsLocationEnumeration
        ''' <summary>
        ''' There is no None member, so the default value 0 is Right.
        ''' </summary>
        Right
        Left
        Center
        Top
    End Enum
    ''' <summary>
    ''' Used to identify a response grid location. Either Top Bottom or Center.
    ''' </summary>
    Enum ResponseGridLocationEnumeration
        ''' <summary>
        ''' The default value 0 is Top.
        ''' </summary>
        Top
        Bottom
        Center
    End Enum
    ''' <summary>
    ''' Used to identify transition type.
    ''' </summary>
    Enum SlideTransitionEnumeration
        None
        Fade
        CrossFade
        FromLeft
        FromRight
    End Enum
    ''' <summary>
    ''' Used to identify the type of Response Grid Entries Transitions.
    ''' </summary>
    Enum ResponseGridTransitionEnumeration
        ''' <summary>
        ''' The default value 0 is FromTop, not None.
        ''' </summary>
        FromTop
        FromBottom
        Fade
        None
    End Enum
    ''' <summary>
    ''' Denotes the type of MediaElement State
    ''' </summary>
    Enum MediaStateEnum
        ''' <summary>
        ''' None is 0 and therefore the default state.
        ''' </summary>
        None
        Stopped
        Playing
        Paused
        Unloaded
        Opening
        Buffering
        MEDIA_STATE_ENDED
        NoMedia = None
        MEDIA_STATE_STOPPED = Stopped
        MEDIA_STATE_PLAYING = Playing
        MEDIA_STATE_PAUSED = Paused
    End Enum
    ''' <summary>
    ''' Determines what kind of serie is rendering in the Chart
    ''' </summary>
    Enum SeriesType
        SimpleSeries
        ComparisonSeries
    End Enum
    ''' <summary>
    ''' Denotes the type of chart rendering on the Response Grid
    ''' </summary>
    Enum ChartTypeEnumeration
        ''' <summary>
        ''' NoChart is 0 and therefore the default.
        ''' </summary>
        NoChart
        BarChart
        ColumnChart
        PieChart
        Donut
        StackedBar
        StackedColumn
        CTNone = NoChart
        None = NoChart
        Unset = NoChart
        Bar = BarChart
        Column = ColumnChart
        Pie = PieChart
    End Enum
    ''' <summary>
    ''' Which series of the chart is being set: the main one or the comparison.
    ''' </summary>
    Enum ChartSerieTypeEnumeration
        ChartSerieType
        ComparisonSerieType
    End Enum
End Class
