Imports NorroDex
Imports System.Runtime.InteropServices

Namespace Global.TorteNix

''' <summary>
''' Key status event.
''' </summary>
''' <param name="KeyID">The ID of the reporting key.</param>
''' <param name="SendStatus">Indicates whether the last voting command was successfully issued.</param>
<TypeIdentifier("86c88bbe-85ae-4f48-bf2e-9e1ff519eb0e", "TorteNix.IMessageEvents_KeyStatusEventHandler")>
Public Delegate Sub IMessageEvents_KeyStatusEventHandler(<[In]> KeyID As Integer, <[In]> SendStatus As Integer)

End Namespace
