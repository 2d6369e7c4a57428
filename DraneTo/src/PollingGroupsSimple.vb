''' <summary>
''' Holds five independent on/off flags, one per polling group, and converts them to and from
''' LorriDex.PollingGroupsSimple. The instance MarshallDataType builds a new LorriDex object from
''' the flags, and UtilitySimple calls it before asking LorriDex for a numeric form. The shared
''' overload reads the same five members from any object through late binding. Every flag starts
''' False, and nothing requires at least one to be set.
''' </summary>
Public Class PollingGroupsSimple
    Private _OneToHundred As Boolean = False
    Private _HundredOneToTwoHundred As Boolean = False
    Private _TwoHundredOneToThreeHundred As Boolean = False
    Private _ThreeHundredOneToFourHundred As Boolean = False
    Private _FourHundredOneToFiveHundred As Boolean = False


    ''' <summary>
    ''' Returns a fresh LorriDex object on each call, so later changes to this instance do not reach
    ''' it.
    ''' </summary>
    Friend Function MarshallDataType() As LorriDex.PollingGroupsSimple
        Return New LorriDex.PollingGroupsSimple() With {.FourHundredOneToFiveHundred = FourHundredOneToFiveHundred, .HundredOneToTwoHundred = HundredOneToTwoHundred, .OneToHundred = OneToHundred, .ThreeHundredOneToFourHundred = ThreeHundredOneToFourHundred, .TwoHundredOneToThreeHundred = TwoHundredOneToThreeHundred}
    End Function

    ''' <summary>
    ''' comObject is typed Object, so each member read is resolved at run time. An object lacking
    ''' one of the five members throws MissingMemberException, and Nothing throws
    ''' NullReferenceException.
    ''' </summary>
    Friend Shared Function MarshallDataType(comObject As Object) As PollingGroupsSimple
        Return New PollingGroupsSimple() With {
            .FourHundredOneToFiveHundred = comObject.FourHundredOneToFiveHundred,
            .HundredOneToTwoHundred = comObject.HundredOneToTwoHundred,
            .OneToHundred = comObject.OneToHundred,
            .ThreeHundredOneToFourHundred = comObject.ThreeHundredOneToFourHundred,
            .TwoHundredOneToThreeHundred = comObject.TwoHundredOneToThreeHundred
        }
    End Function

    Public Property OneToHundred As Boolean
        Get
            Return _OneToHundred
        End Get
        Set(value As Boolean)
            _OneToHundred = value
        End Set
    End Property


    Public Property HundredOneToTwoHundred As Boolean
        Get
            Return _HundredOneToTwoHundred
        End Get
        Set(value As Boolean)
            _HundredOneToTwoHundred = value
        End Set
    End Property


    Public Property TwoHundredOneToThreeHundred As Boolean
        Get
            Return _TwoHundredOneToThreeHundred
        End Get
        Set(value As Boolean)
            _TwoHundredOneToThreeHundred = value
        End Set
    End Property


    Public Property ThreeHundredOneToFourHundred As Boolean
        Get
            Return _ThreeHundredOneToFourHundred
        End Get
        Set(value As Boolean)
            _ThreeHundredOneToFourHundred = value
        End Set
    End Property


    Public Property FourHundredOneToFiveHundred As Boolean
        Get
            Return _FourHundredOneToFiveHundred
        End Get
        Set(value As Boolean)
            _FourHundredOneToFiveHundred = value
        End Set
    End Property

End Class
