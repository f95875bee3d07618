' Stand-in for the system clock behind Visual Basic's TimeOfDay, compiled into the service only
' where it is not built for Windows: Mono's run-time throws PlatformNotSupportedException when
' TimeOfDay is set. The clock is a device and is not moved here; this keeps the time that it was
' last set to, for a test or a try to read.
Public Module Clock
    Public Property TimeOfDay As Date
End Module
