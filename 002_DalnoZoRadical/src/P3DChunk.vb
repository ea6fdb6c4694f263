' Defines chunk types of the P3D tree, each of which stores its fixed header through a WriteHeader
' and ReadHeader pair built on BinaryWriter and BinaryReader. The stream carries no field tags, so
' each pair must write and read the same fields in the same order and at the same width. Strings
' use BinaryWriter's length-prefixed form, and on reading everything from the first null character
' onward is dropped. Counts written into a header (parameters, owners, names, sub-volumes,
' vertices) are derived from the chunk's Children at write time, while ReadHeader reads those
' counts only to step past them. OldPrimGroupChunk also rebuilds its geometry children from an OBJ
' model.
Imports Microsoft.DirectX

Namespace DalnoZo.Radical
Partial Public NotInheritable Class P3D
Partial Public Class MeshChunk
    Inherits Chunk

    ''' <summary>
    ''' Reads name, version and a trailing UInt32. That last value is read only to move the stream
    ''' past it and is not kept, because the writing side derives its counts from children.
    ''' </summary>
    Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
        Dim Reader As New IO.BinaryReader(Stream)
        ' Splitting on Chr(0) keeps only the text before the first null, so a stored "abc"
        ' followed by padding nulls comes back as "abc". A string with no null is kept whole.
        Name = Reader.ReadString.Split(Chr(0))(0)
        Version = Reader.ReadUInt32
        Dim Value As UInt32 = Reader.ReadUInt32
    End Sub
End Class
''' <summary>
''' Mesh header with a skeleton name placed between the version and the trailing count. Reading and
''' writing both keep that position.
''' </summary>
Public Class SkinChunk
    Inherits MeshChunk

    Public SkeletonName As String

    Public Sub New(ByVal ParentChunk As P3D.Chunk)
        MyBase.New(ParentChunk)
    End Sub

    ''' <summary>
    ''' Order is Name, Version, SkeletonName, NumPrimGroups, which matches ReadHeader below.
    ''' NumPrimGroups comes from the MeshChunk side of the class.
    ''' </summary>
    Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
        Dim Writer As New IO.BinaryWriter(Stream)
        Writer.Write(Name)
        Writer.Write(Version)
        Writer.Write(SkeletonName)
        Writer.Write(NumPrimGroups)
    End Sub

    Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
        Dim Reader As New IO.BinaryReader(Stream)
        Name = Reader.ReadString.Split(Chr(0))(0)
        Version = Reader.ReadUInt32
        SkeletonName = Reader.ReadString.Split(Chr(0))(0)
        ' The trailing count is consumed to keep the stream aligned and then dropped, as in
        ' MeshChunk.
        Dim Value As UInt32 = Reader.ReadUInt32
    End Sub
End Class
''' <summary>
''' Named attribute block whose integer parameters live as child chunks rather than as fields, so
''' the header only records a count of them.
''' </summary>
Public Class GameAttrChunk
    Inherits Chunk

    Public Name As String
    Public Version As UInt32

    Public Sub New(ByVal ParentChunk As P3D.Chunk)
        MyBase.New(ParentChunk)
    End Sub

    ''' <summary>
    ''' Scans the children in order and returns the value of the first GameAttrIntParamChunk whose
    ''' name matches. When nothing matches, Nothing converts to 0 for UInt32, so a missing parameter
    ''' reads the same as one stored as 0.
    ''' </summary>
    Public Function GetIntParam(ByVal ParamName As String) As UInt32
        For Each Child In Children
            ' The exact type test means a subclass of GameAttrIntParamChunk would not be matched.
            If Child.GetType Is GetType(P3D.GameAttrIntParamChunk) Then
                If CType(Child, P3D.GameAttrIntParamChunk).ParamName = ParamName Then
                    Return CType(Child, P3D.GameAttrIntParamChunk).Value
                End If
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Updates the first matching parameter in place and returns. Only when none matches does it
    ''' append a new parameter chunk parented to this chunk, so repeated calls with one name do not
    ''' add duplicates.
    ''' </summary>
    Public Sub SetIntParam(ByVal ParamName As String, ByVal Value As UInt32)
        For Each Child In Children
            If Child.GetType Is GetType(P3D.GameAttrIntParamChunk) Then
                If CType(Child, P3D.GameAttrIntParamChunk).ParamName = ParamName Then
                    CType(Child, P3D.GameAttrIntParamChunk).Value = Value
                    Return
                End If
            End If
        Next

        Children.Add(New P3D.GameAttrIntParamChunk(Me, ParamName, Value))
    End Sub

    ''' <summary>
    ''' Counts every child, not only integer parameter chunks. Any other child therefore also raises
    ''' the count written by WriteHeader.
    ''' </summary>
    Public ReadOnly Property NumParams() As UInt32
        Get
            Return Children.Count
        End Get
    End Property

    Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
        Dim Writer As New IO.BinaryWriter(Stream)
        Writer.Write(Name)
        Writer.Write(Version)
        Writer.Write(NumParams)
    End Sub

    ''' <summary>
    ''' The stored parameter count is read to step past it and is not kept; the parameters
    ''' themselves arrive as children.
    ''' </summary>
    Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
        Dim Reader As New IO.BinaryReader(Stream)
        Name = Reader.ReadString.Split(Chr(0))(0)
        Version = Reader.ReadUInt32
        Dim Value As UInt32 = Reader.ReadUInt32
    End Sub
End Class
''' <summary>
''' A single name/value pair. The header is just the length-prefixed name followed by a UInt32.
''' </summary>
Public Class GameAttrIntParamChunk
    Inherits Chunk

    Public ParamName As String
    Public Value As UInt32

    Public Sub New(ByVal ParentChunk As P3D.Chunk, ByVal ParamName As String, ByVal Value As UInt32)
        MyBase.New(ParentChunk)
        ' Setting the identifier here tags a chunk built in code, such as one created by
        ' SetIntParam, as an integer parameter.
        _Identifier = P3D.Chunk.Identifier.GameAttrIntParam
        Me.ParamName = ParamName
        Me.Value = Value
    End Sub
    Public Sub New(ByVal ParentChunk As P3D.Chunk)
        MyBase.New(ParentChunk)
    End Sub

    Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
        Dim Writer As New IO.BinaryWriter(Stream)
        Writer.Write(ParamName)
        Writer.Write(Value)
    End Sub

    Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
        Dim Reader As New IO.BinaryReader(Stream)
        ParamName = Reader.ReadString.Split(Chr(0))(0)
        Value = Reader.ReadUInt32
    End Sub
End Class
''' <summary>
''' Axis-aligned box stored as two corner vectors. Low is always written and read before High.
''' </summary>
Public Class BoundingBoxChunk
    Inherits Chunk

    Public Low As Vector3
    Public High As Vector3

    Public Sub New(ByVal ParentChunk As P3D.Chunk, ByVal Low As Vector3, ByVal High As Vector3)
        MyBase.New(ParentChunk)
        Me.Low = Low
        Me.High = High
        _Identifier = P3D.Chunk.Identifier.BBox
    End Sub
    Public Sub New(ByVal ParentChunk As P3D.Chunk)
        MyBase.New(ParentChunk)
    End Sub

    Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
        Dim Writer As New IO.BinaryWriter(Stream)
        Writer.Write(Low)
        Writer.Write(High)
    End Sub

    Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
        Dim Reader As New IO.BinaryReader(Stream)
        Low = Reader.ReadVector3
        High = Reader.ReadVector3
    End Sub
End Class
''' <summary>
''' Sphere stored as a centre vector followed by a Single radius, in that order on both sides.
''' </summary>
Public Class BoundingSphereChunk
    Inherits Chunk

    Public Centre As Vector3
    Public Radius As Single

    Public Sub New(ByVal ParentChunk As P3D.Chunk, ByVal Centre As Vector3, ByVal Radius As Single)
        MyBase.New(ParentChunk)
        Me.Centre = Centre
        Me.Radius = Radius
        _Identifier = P3D.Chunk.Identifier.BSphere
    End Sub
    Public Sub New(ByVal ParentChunk As P3D.Chunk)
        MyBase.New(ParentChunk)
    End Sub

    Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
        Dim Writer As New IO.BinaryWriter(Stream)
        Writer.Write(Centre)
        Writer.Write(Radius)
    End Sub

    Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
        Dim Reader As New IO.BinaryReader(Stream)
        Centre = Reader.ReadVector3
        Radius = Reader.ReadSingle
    End Sub
End Class
''' <summary>
''' Header holds one UInt32 flag and nothing else.
''' </summary>
Public Class RenderStatusChunk
    Inherits Chunk

    Public CastShadow As UInt32

    Public Sub New(ByVal ParentChunk As P3D.Chunk, ByVal CastShadow As UInt32)
        MyBase.New(ParentChunk)
        Me.CastShadow = CastShadow
        _Identifier = P3D.Chunk.Identifier.RenderStatus
    End Sub
    Public Sub New(ByVal ParentChunk As P3D.Chunk)
        MyBase.New(ParentChunk)
    End Sub

    Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
        Dim Writer As New IO.BinaryWriter(Stream)
        Writer.Write(CastShadow)
    End Sub

    Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
        Dim Reader As New IO.BinaryReader(Stream)
        CastShadow = Reader.ReadUInt32
    End Sub
End Class
''' <summary>
''' Collision object header: name, version, material name, sub-object count and owner count. The
''' owner count is not a stored field and comes from the children.
''' </summary>
Public Class CollisionObjectChunk
    Inherits Chunk

    Public Name As String
    Public Version As UInt32
    Public MaterialName As String
    Public NumSubObject As UInt32
    ''' <summary>
    ''' Recomputed on every call by scanning the children, so it always matches the owner chunks
    ''' currently attached.
    ''' </summary>
    Public ReadOnly Property NumOwner() As UInt32
        Get
            Return GetOwners.Count
        End Get
    End Property
    Public Function GetOwners() As Chunk()
        Return GetChildrenOfType(Of Chunk)(Chunk.Identifier.CollisionVolumeOwner)
    End Function

    Public Sub New(ByVal ParentChunk As P3D.Chunk, ByVal Name As String, ByVal Version As UInt32, ByVal MaterialName As String, ByVal NumSubObject As UInt32)
        MyBase.New(ParentChunk)
        Me.Name = Name
        Me.Version = Version
        Me.MaterialName = MaterialName
        Me.NumSubObject = NumSubObject
        _Identifier = P3D.Chunk.Identifier.CollisionObject
    End Sub
    Public Sub New(ByVal ParentChunk As P3D.Chunk)
        MyBase.New(ParentChunk)
    End Sub

    Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
        Dim Writer As New IO.BinaryWriter(Stream)
        Writer.Write(Name)
        Writer.Write(Version)
        Writer.Write(MaterialName)
        Writer.Write(NumSubObject)
        ' Written last and derived from the owner children at write time. Owners must therefore be
        ' attached before the header is written.
        Writer.Write(NumOwner)
    End Sub

    Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
        Dim Reader As New IO.BinaryReader(Stream)
        Name = Reader.ReadString.Split(Chr(0))(0)
        Version = Reader.ReadUInt32
        MaterialName = Reader.ReadString.Split(Chr(0))(0)
        NumSubObject = Reader.ReadUInt32
        ' The owner count is read only to advance the stream. Owners are represented by child
        ' chunks instead.
        Dim Value As UInt32 = Reader.ReadUInt32 'read numowners
    End Sub
End Class
''' <summary>
''' Camera header with name, version, four Single projection values and three vectors. ReadHeader
''' mirrors this order exactly.
''' </summary>
Public Class CameraChunk
    Inherits Chunk

    Public Name As String
    Public Version As UInt32
    Public FieldOfView As Single
    Public AspectRatio As Single
    Public NearClip As Single
    Public FarClip As Single
    Public Position As Vector3
    Public Look As Vector3
    Public Up As Vector3

    Public Sub New(ByVal ParentChunk As P3D.Chunk, ByVal Name As String, ByVal Version As UInt32, ByVal FieldOfView As Single, ByVal AspectRatio As Single, ByVal NearClip As Single, ByVal FarClip As Single, ByVal Position As Vector3, ByVal Look As Vector3, ByVal Up As Vector3)
        MyBase.New(ParentChunk)
        Me.Name = Name
        Me.Version = Version
        Me.FieldOfView = FieldOfView
        Me.AspectRatio = AspectRatio
        Me.NearClip = NearClip
        Me.FarClip = FarClip
        Me.Position = Position
        Me.Look = Look
        Me.Up = Up
        _Identifier = P3D.Chunk.Identifier.Camera
    End Sub
    Public Sub New(ByVal ParentChunk As P3D.Chunk)
        MyBase.New(ParentChunk)
    End Sub

    Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
        Dim Writer As New IO.BinaryWriter(Stream)
        Writer.Write(Name)
        Writer.Write(Version)
        Writer.Write(FieldOfView)
        Writer.Write(AspectRatio)
        Writer.Write(NearClip)
        Writer.Write(FarClip)
        Writer.Write(Position)
        Writer.Write(Look)
        Writer.Write(Up)
    End Sub

    Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
        Dim Reader As New IO.BinaryReader(Stream)
        Name = Reader.ReadString.Split(Chr(0))(0)
        Version = Reader.ReadUInt32
        FieldOfView = Reader.ReadSingle
        AspectRatio = Reader.ReadSingle
        NearClip = Reader.ReadSingle
        FarClip = Reader.ReadSingle
        Position = Reader.ReadVector3
        Look = Reader.ReadVector3
        Up = Reader.ReadVector3
    End Sub
End Class
''' <summary>
''' Header holds only the number of owner-name children, which is counted at write time.
''' </summary>
Public Class CollisionVolumeOwnerChunk
    Inherits Chunk

    Public ReadOnly Property NumNames() As UInt32
        Get
            Return GetNames.Count
        End Get
    End Property
    Public Function GetNames() As CollisionVolumeOwnerNameChunk()
        Return GetChildrenOfType(Of CollisionVolumeOwnerNameChunk)(Chunk.Identifier.CollisionVolumeOwnerName)
    End Function

    ''' <summary>
    ''' This is the only constructor, and it always sets the identifier, because the chunk has no
    ''' header fields of its own to fill.
    ''' </summary>
    Public Sub New(ByVal ParentChunk As P3D.Chunk)
        MyBase.New(ParentChunk)
        _Identifier = P3D.Chunk.Identifier.CollisionVolumeOwner
    End Sub

    Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
        Dim Writer As New IO.BinaryWriter(Stream)
        Writer.Write(NumNames)
    End Sub

    Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
        Dim Reader As New IO.BinaryReader(Stream)
        ' The name count is read to skip it; the names arrive as child chunks.
        Dim Value As UInt32 = Reader.ReadUInt32
    End Sub
End Class
''' <summary>
''' One owner name. The header is just that string.
''' </summary>
Public Class CollisionVolumeOwnerNameChunk
    Inherits Chunk

    Public Name As String

    Public Sub New(ByVal ParentChunk As P3D.Chunk, ByVal Name As String)
        MyBase.New(ParentChunk)
        Me.Name = Name
        _Identifier = P3D.Chunk.Identifier.CollisionVolumeOwnerName
    End Sub
    Public Sub New(ByVal ParentChunk As P3D.Chunk)
        MyBase.New(ParentChunk)
    End Sub

    Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
        Dim Writer As New IO.BinaryWriter(Stream)
        Writer.Write(Name)
    End Sub

    Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
        Dim Reader As New IO.BinaryReader(Stream)
        Name = Reader.ReadString.Split(Chr(0))(0)
    End Sub
End Class
''' <summary>
''' The collision volume header records an object reference index, a signed owner index and the
''' number of nested volumes.
''' </summary>
Public Class CollisionVolumeChunk
    Inherits Chunk

    ''' <summary>
    ''' Counts the direct children that are collision volumes, so the nesting depth is expressed by
    ''' the child tree rather than by a stored number.
    ''' </summary>
    Public ReadOnly Property NumSubVolume() As UInt32
        Get
            Return GetChildrenOfType(Of CollisionVolumeChunk)(Chunk.Identifier.CollisionVolume, Nothing).Length
        End Get
    End Property
    Public ObjectReferenceIndex As UInt32
    ''' <summary>
    ''' Signed, unlike ObjectReferenceIndex. ReadHeader uses ReadInt32 to match the width and sign
    ''' that the Integer write produces.
    ''' </summary>
    Public OwnerIndex As Integer

    Public Sub New(ByVal ParentChunk As P3D.Chunk, ByVal ObjectReferenceIndex As UInt32, ByVal OwnerIndex As Integer)
        MyBase.New(ParentChunk)
        Me.ObjectReferenceIndex = ObjectReferenceIndex
        Me.OwnerIndex = OwnerIndex
        _Identifier = P3D.Chunk.Identifier.CollisionVolume
    End Sub
    Public Sub New(ByVal ParentChunk As P3D.Chunk)
        MyBase.New(ParentChunk)
    End Sub

    Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
        Dim Writer As New IO.BinaryWriter(Stream)
        Writer.Write(ObjectReferenceIndex)
        Writer.Write(OwnerIndex)
        Writer.Write(NumSubVolume)
    End Sub

    Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
        Dim Reader As New IO.BinaryReader(Stream)
        ObjectReferenceIndex = Reader.ReadUInt32
        OwnerIndex = Reader.ReadInt32
        ' The sub-volume count is consumed and dropped; NumSubVolume recomputes it from the
        ' children.
        Dim Value As UInt32 = Reader.ReadUInt32
    End Sub
End Class
''' <summary>
''' Oriented box stored as three Single lengths, written and read in the order Length1, Length2,
''' Length3.
''' </summary>
Public Class CollisionOBBChunk
    Inherits Chunk

    Public Length1 As Single
    Public Length2 As Single
    Public Length3 As Single

    Public Sub New(ByVal ParentChunk As P3D.Chunk, ByVal Length1 As Single, ByVal Length2 As Single, ByVal Length3 As Single)
        MyBase.New(ParentChunk)
        Me.Length1 = Length1
        Me.Length2 = Length2
        Me.Length3 = Length3
        _Identifier = P3D.Chunk.Identifier.CollisionOBB
    End Sub
    Public Sub New(ByVal ParentChunk As P3D.Chunk)
        MyBase.New(ParentChunk)
    End Sub

    Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
        Dim Writer As New IO.BinaryWriter(Stream)
        Writer.Write(Length1)
        Writer.Write(Length2)
        Writer.Write(Length3)
    End Sub

    Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
        Dim Reader As New IO.BinaryReader(Stream)
        Length1 = Reader.ReadSingle
        Length2 = Reader.ReadSingle
        Length3 = Reader.ReadSingle
    End Sub
End Class
''' <summary>
''' The header is Single, Single, then UInt16, so it takes 4 + 4 + 2 = 10 bytes. FlatEnd must stay
''' UInt16 on both sides.
''' </summary>
Public Class CollisionCylinderChunk
    Inherits Chunk

    Public CylinderRadius As Single
    Public Length As Single
    Public FlatEnd As UInt16

    Public Sub New(ByVal ParentChunk As P3D.Chunk, ByVal CylinderRadius As Single, ByVal Length As Single, ByVal FlatEnd As UInt16)
        MyBase.New(ParentChunk)
        Me.CylinderRadius = CylinderRadius
        Me.Length = Length
        Me.FlatEnd = FlatEnd
        _Identifier = P3D.Chunk.Identifier.CollisionCylinder
    End Sub
    Public Sub New(ByVal ParentChunk As P3D.Chunk)
        MyBase.New(ParentChunk)
    End Sub

    Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
        Dim Writer As New IO.BinaryWriter(Stream)
        Writer.Write(CylinderRadius)
        Writer.Write(Length)
        Writer.Write(FlatEnd)
    End Sub

    Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
        Dim Reader As New IO.BinaryReader(Stream)
        CylinderRadius = Reader.ReadSingle
        ' Me is required here because the Length parameter shadows the field. A bare Length would
        ' assign only the parameter and leave the field unchanged.
        Me.Length = Reader.ReadSingle
        FlatEnd = Reader.ReadUInt16
    End Sub
End Class
''' <summary>
''' Holds a single vector and nothing else.
''' </summary>
Public Class CollisionVectorChunk
    Inherits Chunk

    Public Vector As Vector3

    Public Sub New(ByVal ParentChunk As P3D.Chunk, ByVal Vector As Vector3)
        MyBase.New(ParentChunk)
        Me.Vector = Vector
        _Identifier = P3D.Chunk.Identifier.CollisionVector
    End Sub
    Public Sub New(ByVal ParentChunk As P3D.Chunk)
        MyBase.New(ParentChunk)
    End Sub

    Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
        Dim Writer As New IO.BinaryWriter(Stream)
        Writer.Write(Vector)
    End Sub

    Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
        Dim Reader As New IO.BinaryReader(Stream)
        Vector = Reader.ReadVector3
    End Sub
End Class
''' <summary>
''' Mixes 16-bit and 32-bit fields. The header is UInt16, UInt32, four UInt16 and three UInt32, for
''' 2 + 4 + 8 + 12 = 26 bytes, so changing any field type shifts every field after it.
''' </summary>
Public Class CollisionObjectAttributeChunk
    Inherits Chunk

    Public StaticAttribute As UInt16
    Public DefaultArea As UInt32
    Public CanRoll As UInt16
    Public CanSlide As UInt16
    Public CanSpin As UInt16
    Public CanBounce As UInt16
    Public ExtraAttribute1 As UInt32
    Public ExtraAttribute2 As UInt32
    Public ExtraAttribute3 As UInt32

    Public Sub New(ByVal ParentChunk As P3D.Chunk, ByVal StaticAttribute As UInt16, ByVal DefaultArea As UInt32, ByVal CanRoll As UInt16, ByVal CanSlide As UInt16, ByVal CanSpin As UInt16, ByVal CanBounce As UInt16, ByVal ExtraAttribute1 As UInt32, ByVal ExtraAttribute2 As UInt32, ByVal ExtraAttribute3 As UInt32)
        MyBase.New(ParentChunk)
        Me.StaticAttribute = StaticAttribute
        Me.DefaultArea = DefaultArea
        Me.CanRoll = CanRoll
        Me.CanSlide = CanSlide
        Me.CanSpin = CanSpin
        Me.CanBounce = CanBounce
        Me.ExtraAttribute1 = ExtraAttribute1
        Me.ExtraAttribute2 = ExtraAttribute2
        Me.ExtraAttribute3 = ExtraAttribute3
        _Identifier = P3D.Chunk.Identifier.CollisionObjectAttribute
    End Sub
    Public Sub New(ByVal ParentChunk As P3D.Chunk)
        MyBase.New(ParentChunk)
    End Sub

    ''' <summary>
    ''' The write order must stay identical to ReadHeader below, because the reader relies purely on
    ''' position.
    ''' </summary>
    Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
        Dim Writer As New IO.BinaryWriter(Stream)
        Writer.Write(StaticAttribute)
        Writer.Write(DefaultArea)
        Writer.Write(CanRoll)
        Writer.Write(CanSlide)
        Writer.Write(CanSpin)
        Writer.Write(CanBounce)
        Writer.Write(ExtraAttribute1)
        Writer.Write(ExtraAttribute2)
        Writer.Write(ExtraAttribute3)
    End Sub

    Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
        Dim Reader As New IO.BinaryReader(Stream)
        StaticAttribute = Reader.ReadUInt16
        DefaultArea = Reader.ReadUInt32
        CanRoll = Reader.ReadUInt16
        CanSlide = Reader.ReadUInt16
        CanSpin = Reader.ReadUInt16
        CanBounce = Reader.ReadUInt16
        ExtraAttribute1 = Reader.ReadUInt32
        ExtraAttribute2 = Reader.ReadUInt32
        ExtraAttribute3 = Reader.ReadUInt32
    End Sub
End Class
''' <summary>
''' Road node header: a name, a UInt32, two strings and two UInt32 values. These are stored as read
''' and written back in the same order, so they round-trip without being interpreted.
''' </summary>
Public Class RoadNodeChunk
    Inherits Chunk

    Public Name As String
    Public Unknown As UInt32
    Public Unknown2 As String
    Public Unknown3 As String
    Public Unknown4 As UInt32
    Public Unknown5 As UInt32

    Public Sub New(ByVal ParentChunk As P3D.Chunk)
        MyBase.New(ParentChunk)
    End Sub

    Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
        Dim Writer As New IO.BinaryWriter(Stream)
        Writer.Write(Name)
        Writer.Write(Unknown)
        Writer.Write(Unknown2)
        Writer.Write(Unknown3)
        Writer.Write(Unknown4)
        Writer.Write(Unknown5)
    End Sub

    Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
        Dim Reader As New IO.BinaryReader(Stream)
        Name = Reader.ReadString.Split(Chr(0))(0)
        Unknown = Reader.ReadUInt32
        Unknown2 = Reader.ReadString.Split(Chr(0))(0)
        Unknown3 = Reader.ReadString.Split(Chr(0))(0)
        Unknown4 = Reader.ReadUInt32
        Unknown5 = Reader.ReadUInt32
    End Sub
End Class
''' <summary>
''' World header: a name, a UInt32, then RenderOrder, in that order on both sides.
''' </summary>
Public Class WorldChunk
    Inherits Chunk

    Public Name As String
    Public Unknown As UInt32
    Public RenderOrder As UInt32

    Public Sub New(ByVal ParentChunk As P3D.Chunk)
        MyBase.New(ParentChunk)
    End Sub

    Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
        Dim Writer As New IO.BinaryWriter(Stream)
        Writer.Write(Name)
        Writer.Write(Unknown)
        Writer.Write(RenderOrder)
    End Sub

    Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
        Dim Reader As New IO.BinaryReader(Stream)
        Name = Reader.ReadString.Split(Chr(0))(0)
        Unknown = Reader.ReadUInt32
        RenderOrder = Reader.ReadUInt32
    End Sub
End Class
Partial Public Class OldPrimGroupChunk
    Inherits Chunk

    ''' <summary>
    ''' Leaves every field at its default until ReadHeader or the caller fills it in.
    ''' </summary>
    Public Sub New(ByVal ParentChunk As P3D.Chunk)
        MyBase.New(ParentChunk)
    End Sub
    ''' <summary>
    ''' Sets the stored header values and tags the chunk as an old primitive group. VertexType and
    ''' the counts are not stored; they are derived from the children when the header is written.
    ''' </summary>
    Public Sub New(ByVal ParentChunk As P3D.Chunk, ByVal Version As UInt32, ByVal ShaderName As String, ByVal PrimitiveType As UInt32)
        MyBase.New(ParentChunk)
        Me.Version = Version
        Me.ShaderName = ShaderName
        Me.PrimitiveType = PrimitiveType
        _Identifier = P3D.Chunk.Identifier.OldPrimGroup
    End Sub

    ''' <summary>
    ''' Replaces this group's geometry with triangles taken from the OBJ model, optionally
    ''' restricted to faces with one material. It removes the old geometry children, builds flat
    ''' position, UV and normal lists, and attaches them as new children.
    ''' </summary>
    Public Sub LoadFromOBJ(ByVal OBJ As Model, ByVal SingleMaterial As Boolean, ByVal Material As String)
        ' Triangulation comes first so that every face contributes exactly three corners to each
        ' list built below.
        OBJ.ConvertFacesToTriangles()

        ' The index advances only when nothing was removed, because RemoveAt shifts the later
        ' children down one place. Children that are not geometry lists, such as a vertex shader,
        ' are kept.
        Dim i As Integer = 0
        While i < Children.Count
            ' Most lists are matched by their concrete type, while packed normal and weight lists
            ' are matched by identifier alone.
            If Children(i).GetType Is GetType(P3D.ColourListChunk) OrElse Children(i).GetType Is GetType(P3D.IndexListChunk) OrElse Children(i).GetType Is GetType(P3D.MatrixListChunk) OrElse Children(i).GetType Is GetType(P3D.MatrixPaletteChunk) OrElse Children(i).GetType Is GetType(P3D.NormalListChunk) OrElse Children(i).GetType Is GetType(P3D.PositionListChunk) OrElse Children(i).GetType Is GetType(P3D.UVListChunk) OrElse Children(i)._Identifier = Identifier.PackedNormalList OrElse Children(i)._Identifier = Identifier.WeightList Then
                Children.RemoveAt(i)
            Else
                i += 1
            End If
        End While
        PrimitiveType = 0

        ' Decided once for the whole (filtered) model. If any face has UVs or normals, every face
        ' must add an entry, which is why corners without an index get placeholders below.
        Dim HasNormals As Boolean = OBJ.HasVertexNormals(False, False, SingleMaterial, Material)
        Dim HasUVs As Boolean = OBJ.HasTextureCoordinates(False, SingleMaterial, Material)

        Dim VertexList As New List(Of Vector3)
        Dim TexCoordList As List(Of Vector2) = Nothing
        If HasUVs Then TexCoordList = New List(Of Vector2)
        Dim NormalList As List(Of Vector3) = Nothing
        If HasNormals Then NormalList = New List(Of Vector3)

        ' No index list is built. Each face corner becomes its own position, so two triangles
        ' yield 6 positions, and 6 UVs and normals when present, even when corners are shared.
        For Each Face In OBJ.Faces
            If SingleMaterial AndAlso Not Extensions.NullAwareCompare(Face.Material, Material, True) Then Continue For
            Dim arry() As Model.Vertex = Face.Vertices.ToArray
            ' Mirroring X reverses a triangle's winding, so the corners are also taken in reverse
            ' order to restore the facing. Corners A,B,C are emitted as C,B,A.
            Array.Reverse(arry)
            For Each Vertex In arry
                ' OBJ indices start at 1, so PositionIndex 1 reads VertexPositions(0).
                VertexList.Add(OBJ.VertexPositions(Vertex.PositionIndex - 1).Position.FlipX)
                If HasUVs Then
                    ' An index of 0 means the corner has no texture coordinate. The (0,0)
                    ' placeholder keeps the UV list the same length as the position list.
                    If Vertex.TextureCoordinateIndex Then
                        TexCoordList.Add(OBJ.VertexTextureCoordinates(Vertex.TextureCoordinateIndex - 1))
                    Else
                        TexCoordList.Add(New Vector2(0, 0))
                    End If
                End If
                If HasNormals Then
                    If Vertex.NormalIndex Then
                        ' Normals are mirrored on X like positions, so they keep pointing the same
                        ' way relative to the mirrored surface.
                        NormalList.Add(OBJ.VertexNormals(Vertex.NormalIndex - 1).FlipX)
                    Else
                        NormalList.Add(New Vector3(0, 0, 0))
                    End If
                End If
            Next
        Next

        ' The position list is always added, even when no face passed the material filter, in
        ' which case it is empty. The UV list is added as channel 0.
        Children.Add(New P3D.PositionListChunk(Me, VertexList.ToArray))
        If HasUVs Then Children.Add(New P3D.UVListChunk(Me, 0, TexCoordList.ToArray))
        If HasNormals Then Children.Add(New P3D.NormalListChunk(Me, NormalList.ToArray))
    End Sub

    ''' <summary>
    ''' Returns 0 when there is no position list. Otherwise it returns the number of positions, for
    ''' example 6 after loading two triangles.
    ''' </summary>
    Public ReadOnly Property NumVertices() As UInt32
        Get
            Dim PositionList As P3D.PositionListChunk = GetPositionList()
            If PositionList Is Nothing Then Return 0
            Return PositionList.Positions.Length
        End Get
    End Property
    Public ReadOnly Property NumIndices() As UInt32
        Get
            Dim IndexList As P3D.IndexListChunk = GetIndexList()
            If IndexList Is Nothing Then Return 0
            Return IndexList.Indices.Length
        End Get
    End Property
    ''' <summary>
    ''' Taken from the matrix palette only; returns 0 when there is no palette.
    ''' </summary>
    Public ReadOnly Property NumMatrices() As UInt32
        Get
            Dim MatrixPalette As P3D.MatrixPaletteChunk = GetMatrixPalette()
            If MatrixPalette Is Nothing Then Return 0
            Return MatrixPalette.Matrices.Count
        End Get
    End Property
    ''' <summary>
    ''' Builds the vertex format as a sum of flag values from the children present. For example, one
    ''' UV list plus a normal list gives 1 + 16 + 8192 = 8209.
    ''' </summary>
    Public ReadOnly Property VertexType() As UInt32
        Get
            Dim Value As Integer = 0
            ' Only one to four UV lists map to a flag (1, 2, 4 or 8). Zero lists, or more than
            ' four, add nothing.
            Select Case GetChildrenOfType(Of Chunk)(Identifier.UVList).Length
                Case 1
                    Value += 1
                Case 2
                    Value += 2
                Case 3
                    Value += 4
                Case 4
                    Value += 8
            End Select

            ' Either a packed or a plain normal list sets the 16 flag. Having both still adds 16
            ' only once.
            If GetChildOfType(Of Chunk)(Chunk.Identifier.PackedNormalList) IsNot Nothing Or GetChildOfType(Of Chunk)(Chunk.Identifier.NormalList) IsNot Nothing Then Value += 16
            If GetChildOfType(Of Chunk)(Chunk.Identifier.ColourList) IsNot Nothing Then Value += 32
            If GetChildOfType(Of Chunk)(Chunk.Identifier.MatrixList) IsNot Nothing Or GetChildOfType(Of Chunk)(Chunk.Identifier.MatrixPalette) IsNot Nothing Then Value += 128
            If GetChildOfType(Of Chunk)(Chunk.Identifier.WeightList) IsNot Nothing Then Value += 256

            ' Added unconditionally, so even a group with no children reports 8192.
            Value += 8192 'i suppose its old
            Return Value
        End Get
    End Property

    Public Function GetVertexShader() As VertexShaderChunk
        Return GetChildOfType(Of VertexShaderChunk)(Chunk.Identifier.VertexShader)
    End Function
    Public Function GetPositionList() As PositionListChunk
        Return GetChildOfType(Of PositionListChunk)(Chunk.Identifier.PositionList)
    End Function
    Public Function GetUVList() As UVListChunk
        Return GetChildOfType(Of UVListChunk)(Chunk.Identifier.UVList)
    End Function
    Public Function GetColourList() As ColourListChunk
        Return GetChildOfType(Of ColourListChunk)(Chunk.Identifier.ColourList)
    End Function
    Public Function GetIndexList() As IndexListChunk
        Return GetChildOfType(Of IndexListChunk)(Chunk.Identifier.IndexList)
    End Function
    Public Function GetNormalList() As NormalListChunk
        Return GetChildOfType(Of NormalListChunk)(Chunk.Identifier.NormalList)
    End Function
    Public Function GetMatrixList() As MatrixListChunk
        Return GetChildOfType(Of MatrixListChunk)(Chunk.Identifier.MatrixList)
    End Function
    Public Function GetMatrixPalette() As MatrixPaletteChunk
        Return GetChildOfType(Of MatrixPaletteChunk)(Chunk.Identifier.MatrixPalette)
    End Function
    Public Function GetWeightList() As WeightListChunk
        Return GetChildOfType(Of WeightListChunk)(Chunk.Identifier.WeightList)
    End Function

    ''' <summary>
    ''' VertexType and the three counts are computed from the children at this moment, so all
    ''' geometry children must be attached before writing. After LoadFromOBJ there is no index list,
    ''' so NumIndices is written as 0.
    ''' </summary>
    Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
        Dim Writer As New IO.BinaryWriter(Stream)
        Writer.Write(Version)
        Writer.Write(ShaderName)
        Writer.Write(PrimitiveType)
        Writer.Write(VertexType)
        Writer.Write(NumVertices)
        Writer.Write(NumIndices)
        Writer.Write(NumMatrices)
    End Sub
End Class
End Class
End Namespace
