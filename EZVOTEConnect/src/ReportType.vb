''' <summary>
''' Pairs a report kind with its display label; assigning Id, including from the constructor, also
''' sets Name, so the two stay matched.
''' </summary>
Public Class ReportType

    Private _Id As Integer
    Public Enum ReportTypeEnumeration
        AllData
        ResponsesByQuestion
        SlideComparison
    End Enum

    Public Property Id As ReportTypeEnumeration
        Get
            Return _Id
        End Get
        Set(value As ReportTypeEnumeration)

            _Id = value

            ' A value outside the three members, such as a cast integer, leaves _Name unchanged,
            ' which is Nothing on a first assignment.
            Select Case value

                Case ReportTypeEnumeration.AllData
                    _Name = "All Data"

                Case ReportTypeEnumeration.ResponsesByQuestion
                    _Name = "Responses By Question"

                Case ReportTypeEnumeration.SlideComparison
                    _Name = "Slide Comparison"

            End Select

        End Set
    End Property

    Private _Name As String
    Public ReadOnly Property Name As String
        Get
            Return _Name
        End Get
    End Property

    Public Sub New(newId As ReportTypeEnumeration)
        ' Goes through the property rather than _Id so that Name gets filled.
        Id = newId
    End Sub

End Class
