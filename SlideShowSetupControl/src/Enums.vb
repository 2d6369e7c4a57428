Namespace Enums

    ''' <summary>
    ''' Transparent is 0 and therefore the default for an unset field of this type.
    ''' </summary>
    Public Enum BackgroundStyleEnumeration
        Transparent
        DarkGlass
        LightGlass
        SolidBlack
        SolidWhite
    End Enum

    ''' <summary>
    ''' Members take 0 to 7 in declared order, so None is the default and NotSet is 5; reordering
    ''' changes any stored or compared number.
    ''' </summary>
    Public Enum ChartTypeEnumeration
        None
        Bar
        Column
        Pie
        Donut
        NotSet
        StackedBar
        StackedColumn
    End Enum

    Public Enum ChartValueTypeEnumeration
        Percent
        Absolute
        Both
    End Enum

    Public Enum ChartLabelTypeEnumeration
        Alpha
        Numeric
        Number
        Percentage
    End Enum

    ''' <summary>
    ''' Basic is 0 and therefore the default view.
    ''' </summary>
    Public Enum UserViewEnumeration
        Basic
        Advanced
        Pro
    End Enum

    ''' <summary>
    ''' Each member's value is its count of answers, as the count combo passes it in.
    ''' </summary>
    Public Enum NumberOfAnswersEnumeration
        TwoAnswers = 2
        ThreeAnswers = 3
        FourAnswers = 4
        FiveAnswers = 5
        SixAnswers = 6
        SevenAnswers = 7
        EightAnswers = 8
        NineAnswers = 9
        TenAnswers = 10
    End Enum

    ''' <summary>
    ''' Top is 0 and therefore the default position.
    ''' </summary>
    Public Enum PleaseVoteNowPosition
        Top
        Bottom
        BelowGraph
    End Enum

End Namespace
