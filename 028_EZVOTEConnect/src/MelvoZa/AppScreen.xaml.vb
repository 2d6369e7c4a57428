Imports EZVOTEConnect
Imports System.Windows

Namespace Global.MelvoZa
    Partial Public Class AppScreen
        Inherits Window

    End Class
End Namespace
