''' <summary>
''' Holds one shared progress reporter. SegmentedVertexBuffer.draw checks it for Nothing before each
''' use.
''' </summary>
Public Module GlobalProgress

    Public progress As ProgressReporter

End Module
