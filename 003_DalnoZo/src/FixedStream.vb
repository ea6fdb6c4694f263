''' <summary>
''' Base of the library's streams over a fixed-size content (such as CompressedStream): a plain
''' Stream that adds nothing.
''' </summary>
Public MustInherit Class FixedStream
    Inherits IO.Stream
End Class
