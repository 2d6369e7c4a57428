Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' These WithEvents fields let any method in this partial class bind to them with a Handles
    ''' clause. Assigning another object to one moves those handlers to the new object and detaches
    ''' them from the old one.
    ''' </summary>
    ''' <summary>
    ''' The full name fixes this to the WPF control type, so an imported namespace with its own
    ''' Image or ListView type cannot change what it resolves to.
    ''' </summary>



#Region "Ethernet Info Window functions"
#End Region 'Ethernet Info Window functions

#Region "Rename Poll Session Window functions"
#End Region 'Rename Poll Session Window functions
End Class
