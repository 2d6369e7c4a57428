Imports System.Windows
Imports System.Windows.Controls

Namespace MelvoZa
Partial Class AppScreen
    Inherits Window
    Implements IDisposable

    ''' <summary>
    ''' WithEvents lets Handles clauses bind here; assigning another object moves those handlers
    ''' onto it.
    ''' </summary>

End Class
End Namespace
