''' <summary>
''' The cipher of the launcher's encrypted archive layers: each byte is XORed with a key byte that
''' depends only on its position, so the length is kept and reading can start at any offset.
''' </summary>
Public NotInheritable Class Encryption
#Region "Variablen"
    Private Const KeyLength As Integer = 4096
    Private Shared ReadOnly Key As Byte() = CreateKey()
#End Region
#Region "Methodes"
    ''' <summary>
    ''' A fixed table of bytes from a linear congruential generator.
    ''' </summary>
    Private Shared Function CreateKey() As Byte()
        Dim Result(KeyLength - 1) As Byte
        Dim State As Long = &H4C4D4C4DL
        For I As Integer = 0 To KeyLength - 1
            State = (State * 1103515245L + 12345L) Mod &H80000000L
            Result(I) = CByte((State >> 16) And &HFF)
        Next
        Return Result
    End Function

    ''' <summary>
    ''' XORs Count bytes of Buffer from Offset with the key bytes of Position and the positions after
    ''' it; each pass of the table is varied by its pass number.
    ''' </summary>
    Private Shared Sub Apply(ByVal Buffer() As Byte, ByVal Offset As Integer, ByVal Count As Integer, ByVal Position As Long)
        For I As Integer = 0 To Count - 1
            Dim P As Long = Position + I
            Buffer(Offset + I) = Buffer(Offset + I) Xor Key(CInt(P Mod KeyLength)) Xor CByte((P \ KeyLength) And &HFF)
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Encrypts what is written to it into Inner, or decrypts what is read from Inner. Positions
    ''' count from Inner's position when this stream is created. Seekable when Inner is.
    ''' </summary>
    Public Class Stream : Inherits SubStream
#Region "Variablen"
        Private ReadOnly Mode As Security.Cryptography.CryptoStreamMode
        Private ReadOnly CloseInner As Boolean
#End Region
#Region "Constructor"
        ''' <param name="CloseInner">Whether disposing this stream disposes Inner.</param>
        Public Sub New(ByVal Inner As IO.Stream, ByVal Mode As Security.Cryptography.CryptoStreamMode, ByVal CloseInner As Boolean)
            MyBase.New(Inner)
            Me.Mode = Mode
            Me.CloseInner = CloseInner
        End Sub
#End Region
#Region "Methodes"
        Public Overrides ReadOnly Property CanRead As Boolean
            Get
                Return Mode = Security.Cryptography.CryptoStreamMode.Read
            End Get
        End Property

        Public Overrides ReadOnly Property CanWrite As Boolean
            Get
                Return Mode = Security.Cryptography.CryptoStreamMode.Write
            End Get
        End Property

        Public Overrides Function Read(ByVal Buffer() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As Integer
            If Not CanRead Then Throw New NotSupportedException()
            Dim Start As Long = Position
            Dim Result As Integer = MyBase.Read(Buffer, Offset, Count)
            Apply(Buffer, Offset, Result, Start)
            Return Result
        End Function

        Public Overrides Sub Write(ByVal Buffer() As Byte, ByVal Offset As Integer, ByVal Count As Integer)
            If Not CanWrite Then Throw New NotSupportedException()
            Dim Data(Count - 1) As Byte
            Array.Copy(Buffer, Offset, Data, 0, Count)
            Apply(Data, 0, Count, Position)
            MyBase.Write(Data, 0, Count)
        End Sub

        Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
            If Disposing AndAlso CloseInner Then Inner.Dispose()
            MyBase.Dispose(Disposing)
        End Sub
#End Region
    End Class
End Class
