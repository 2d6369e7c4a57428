''' <summary>
''' A handler that takes no arguments, for work the presenter window hands to its dispatcher.
''' </summary>
Public Delegate Sub VoidNoArgDelegate()
