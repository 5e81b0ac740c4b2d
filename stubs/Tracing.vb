' Stand-in for the outside assembly of the namespace MIDETRA.DTM.Global.Tracing: the severities
' a trace or message is sent with.
Namespace MIDETRA.DTM.Global.Tracing

  Public Interface ITracer

    Enum RTSeverity
      None
      Information
      Warning
      [Error]
      Debug
    End Enum

  End Interface

End Namespace
