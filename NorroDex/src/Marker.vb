''' <summary>
''' Holds an offset and a count as two plain read-write integer properties, with no validation or
''' relationship enforced between them.
''' </summary>
Friend Class Marker
    Private _offSet As Integer
    Private _count As Integer

    Public Property OffSet As Integer
        Get
            Return _offSet
        End Get
        Set(value As Integer)
            _offSet = value
        End Set
    End Property

    Public Property Count As Integer
        Get
            Return _count
        End Get
        Set(value As Integer)
            _count = value
        End Set
    End Property
End Class
