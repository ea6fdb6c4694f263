''' <summary>
''' A source of data that can be opened for reading, such as the data of an archive entry.
''' </summary>
Public Interface IStreamable
    ''' <param name="Compressed">The size as stored compressed rather than as read; nothing here is
    ''' stored compressed, so both are the same.</param>
    Function GetSize(ByVal Compressed As Boolean) As Long
    Function Open() As IO.Stream
End Interface

''' <summary>
''' A payload that writes itself to a stream.
''' </summary>
Public Interface ICopyable
    Sub CopyTo(ByVal Stream As IO.Stream)
    Function GetSize() As Long
    Function Open() As IO.Stream
End Interface

''' <summary>
''' A range of a shared stream (by default all of it) as an IStreamable. It holds its own reference
''' to the Releasable until disposed, and each stream it opens holds one more until that stream is
''' disposed, so the creator can release right after handing it on.
''' </summary>
Public Class StreamStreamable : Implements IStreamable, IDisposable
#Region "Variablen"
    Private ReadOnly Source As Releasable(Of IO.Stream)
    Private ReadOnly Offset, Length As Long
    Private Disposed As Boolean
#End Region
#Region "Constructor"
    Public Sub New(ByVal Source As Releasable(Of IO.Stream))
        Me.New(Source, 0, Source.Value.Length)
    End Sub

    Friend Sub New(ByVal Source As Releasable(Of IO.Stream), ByVal Offset As Long, ByVal Length As Long)
        Me.Source = Source.AddReference()
        Me.Offset = Offset
        Me.Length = Length
    End Sub
#End Region
#Region "Methodes"
    Public Function GetSize(ByVal Compressed As Boolean) As Long Implements IStreamable.GetSize
        Return Length
    End Function

    Public Function Open() As IO.Stream Implements IStreamable.Open
        Return New ReleasingSubStream(Source.AddReference(), Offset, Length)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Disposed Then Source.Release()
        Disposed = True
    End Sub
#End Region

    Private Class ReleasingSubStream : Inherits SubStream
        Private Source As Releasable(Of IO.Stream)

        Public Sub New(ByVal Source As Releasable(Of IO.Stream), ByVal Offset As Long, ByVal Length As Long)
            MyBase.New(Source.Value, Offset, Length)
            Me.Source = Source
        End Sub

        Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
            If Source IsNot Nothing Then Source.Release()
            Source = Nothing
            MyBase.Dispose(Disposing)
        End Sub
    End Class
End Class

''' <summary>
''' A file on disk as an IStreamable.
''' </summary>
Public Class StreamableFile : Implements IStreamable
    Private ReadOnly Path As String

    Public Sub New(ByVal Path As String)
        Me.Path = Path
    End Sub

    Public Function GetSize(ByVal Compressed As Boolean) As Long Implements IStreamable.GetSize
        Return New IO.FileInfo(Path).Length
    End Function

    Public Function Open() As IO.Stream Implements IStreamable.Open
        Return New IO.FileStream(Path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
    End Function
End Class

''' <summary>
''' Passes everything through to Inner but never closes it.
''' </summary>
Public Class UnclosableStream : Inherits IO.Stream
#Region "Variablen"
    Protected ReadOnly Inner As IO.Stream
#End Region
#Region "Constructor"
    Public Sub New(ByVal Inner As IO.Stream)
        Me.Inner = Inner
    End Sub
#End Region
#Region "Methodes"
    Public Overrides ReadOnly Property CanRead As Boolean
        Get
            Return Inner.CanRead
        End Get
    End Property

    Public Overrides ReadOnly Property CanSeek As Boolean
        Get
            Return Inner.CanSeek
        End Get
    End Property

    Public Overrides ReadOnly Property CanWrite As Boolean
        Get
            Return Inner.CanWrite
        End Get
    End Property

    Public Overrides ReadOnly Property Length As Long
        Get
            Return Inner.Length
        End Get
    End Property

    Public Overrides Property Position As Long
        Get
            Return Inner.Position
        End Get
        Set(ByVal Value As Long)
            Inner.Position = Value
        End Set
    End Property

    Public Overrides Sub Flush()
        Inner.Flush()
    End Sub

    Public Overrides Function Read(ByVal Buffer() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As Integer
        Return Inner.Read(Buffer, Offset, Count)
    End Function

    Public Overrides Function Seek(ByVal Offset As Long, ByVal Origin As IO.SeekOrigin) As Long
        Return Inner.Seek(Offset, Origin)
    End Function

    Public Overrides Sub SetLength(ByVal Value As Long)
        Inner.SetLength(Value)
    End Sub

    Public Overrides Sub Write(ByVal Buffer() As Byte, ByVal Offset As Integer, ByVal Count As Integer)
        Inner.Write(Buffer, Offset, Count)
    End Sub
#End Region
End Class

''' <summary>
''' A view of Inner that starts at Inner's current position (Position 0 there) and runs to its end,
''' or for Length bytes. It keeps its own position and moves Inner there before each read or write,
''' so several views can share one stream. Disposing it leaves Inner open.
''' </summary>
Public Class SubStream : Inherits UnclosableStream
#Region "Variablen"
    Private ReadOnly Start, Size As Long
    Private Pos As Long
#End Region
#Region "Constructor"
    Public Sub New(ByVal Inner As IO.Stream)
        Me.New(Inner, If(Inner.CanSeek, Inner.Position, 0), -1)
    End Sub

    ''' <param name="Length">-1 for a view to the end of Inner.</param>
    Friend Sub New(ByVal Inner As IO.Stream, ByVal Start As Long, ByVal Length As Long)
        MyBase.New(Inner)
        Me.Start = Start
        Me.Size = Length
    End Sub
#End Region
#Region "Methodes"
    Public Overrides ReadOnly Property Length As Long
        Get
            Return If(Size >= 0, Size, Inner.Length - Start)
        End Get
    End Property

    Public Overrides Property Position As Long
        Get
            Return Pos
        End Get
        Set(ByVal Value As Long)
            Pos = Value
        End Set
    End Property

    Private Sub MoveInner()
        If Inner.CanSeek AndAlso Inner.Position <> Start + Pos Then Inner.Position = Start + Pos
    End Sub

    Public Overrides Function Read(ByVal Buffer() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As Integer
        If Size >= 0 Then Count = CInt(Math.Max(0, Math.Min(Count, Size - Pos)))
        If Count = 0 Then Return 0
        MoveInner()
        Dim Result As Integer = Inner.Read(Buffer, Offset, Count)
        Pos += Result
        Return Result
    End Function

    Public Overrides Sub Write(ByVal Buffer() As Byte, ByVal Offset As Integer, ByVal Count As Integer)
        MoveInner()
        Inner.Write(Buffer, Offset, Count)
        Pos += Count
    End Sub

    Public Overrides Function Seek(ByVal Offset As Long, ByVal Origin As IO.SeekOrigin) As Long
        Select Case Origin
            Case IO.SeekOrigin.Begin : Pos = Offset
            Case IO.SeekOrigin.Current : Pos += Offset
            Case Else : Pos = Length + Offset
        End Select
        Return Pos
    End Function
#End Region
End Class

''' <summary>
''' Reads Inner through a buffer of BufferSize bytes; reading only, forward only. Disposing it
''' disposes Inner.
''' </summary>
Public Class BufferedStream : Inherits UnclosableStream
#Region "Variablen"
    Private ReadOnly Buffer As Byte()
    Private BufferOffset, BufferCount As Integer
    Private Pos As Long
#End Region
#Region "Constructor"
    Public Sub New(ByVal Inner As IO.Stream, ByVal BufferSize As Integer)
        MyBase.New(Inner)
        Buffer = New Byte(BufferSize - 1) {}
    End Sub
#End Region
#Region "Methodes"
    Public Overrides ReadOnly Property CanSeek As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property CanWrite As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Property Position As Long
        Get
            Return Pos
        End Get
        Set(ByVal Value As Long)
            Throw New NotSupportedException()
        End Set
    End Property

    Public Overrides Function Read(ByVal Buffer() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As Integer
        If BufferOffset >= BufferCount Then
            BufferOffset = 0
            BufferCount = Inner.Read(Me.Buffer, 0, Me.Buffer.Length)
        End If
        Count = Math.Min(Count, BufferCount - BufferOffset)
        Array.Copy(Me.Buffer, BufferOffset, Buffer, Offset, Count)
        BufferOffset += Count
        Pos += Count
        Return Count
    End Function

    Public Overrides Function Seek(ByVal Offset As Long, ByVal Origin As IO.SeekOrigin) As Long
        Throw New NotSupportedException()
    End Function

    Public Overrides Sub Write(ByVal Buffer() As Byte, ByVal Offset As Integer, ByVal Count As Integer)
        Throw New NotSupportedException()
    End Sub

    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then Inner.Dispose()
        MyBase.Dispose(Disposing)
    End Sub
#End Region
End Class
