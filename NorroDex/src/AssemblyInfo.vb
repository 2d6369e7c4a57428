Imports System.Runtime.CompilerServices

' The protocol classes (Payload) are Friend; the hardware tests check their framing and CRC.
<Assembly: InternalsVisibleTo("Hardware.VbTests")>
