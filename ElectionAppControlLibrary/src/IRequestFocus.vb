''' <summary>
''' A view model that asks its view to move the keyboard focus to the control bound to a property;
''' the property's name travels in FocusRequestEventArgs.
''' </summary>
Public Interface IRequestFocus
    Event Focusreguested As EventHandler(Of FocusRequestEventArgs)
End Interface
