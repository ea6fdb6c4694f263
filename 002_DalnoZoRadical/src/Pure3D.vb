' Reads, writes and maintains the chunk types for meshes, skins, game attribute parameters,
' bounds, render status, cameras and collision data, each nested in Pure3D and built on Chunk or
' NamedChunk. Most classes pair a WriteHeader and a ReadHeader that emit and consume their fields
' in one fixed order through BinaryWriter and BinaryReader, so the two must always change
' together. Where a header carries a child count, writing recomputes it from the live child list,
' while reading keeps the file's value in a protected field ending in 2 that CheckExpected
' compares with the real children. A mismatch only adds a warning. MeshChunk can also build
' primitive groups from an OBJ Model and regenerate its bounding box and sphere children from
' their positions.
Imports DalnoZo
Imports SlimDX
Imports System.IO
Imports System.Runtime.CompilerServices

Namespace DalnoZo.Radical
Partial Public NotInheritable Class Pure3D

    ''' <summary>
    ''' A named chunk whose header holds a version and a primitive-group count. Its children include
    ''' OldPrimGroupChunk entries carrying position lists, plus the bounding box and sphere chunks
    ''' derived from those positions.
    ''' </summary>
    Public Class MeshChunk
        Inherits NamedChunk

        Public Version As UInt32

        ''' <summary>
        ''' Primitive-group count as read from the file. It is kept apart from NumPrimGroups, which
        ''' is read-only and recounted from children, so that CheckExpected can report a difference
        ''' between them.
        ''' </summary>
        Protected NumPrimGroups2 As UInt32

        ''' <summary>
        ''' Takes only the type identifier and sets no fields, so Version and the stored count stay
        ''' zero until assigned or read.
        ''' </summary>
        Public Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)

            MyBase.New(File, Identifier)

        End Sub

        ''' <summary>
        ''' Fixes the chunk type to Mesh. Only the name and version are set here.
        ''' </summary>
        Public Sub New(ByVal File As File, ByVal Name As String, ByVal Version As UInt32)

            MyBase.New(File, Chunk.Types.Mesh, Name)

            Me.Version = Version

        End Sub

        ''' <summary>
        ''' Replaces any bounding box and sphere children with new ones computed from every position
        ''' in every primitive group. The box is the per-axis minimum and maximum. The sphere is
        ''' centred on the box centre and takes the largest distance from it. For positions (0,0,0),
        ''' (2,0,0) and (0,4,0), Low is (0,0,0), High is (2,4,0) and the centre is (1,2,0); each
        ''' point lies √5 ≈ 2.236 away, so Radius is 2.236. When ChunkIndex is not -1 it gives the
        ''' insertion slot and is returned pointing past both new chunks.
        ''' </summary>
        Public Sub UpdateBounds(Optional ByRef ChunkIndex As Integer = -1)

            Dim I As Integer

            I = 0
            Do While I < Children.Count
                If Children(I).GetType() Is GetType(BoundingBoxChunk) Or Children(I).GetType() Is GetType(BoundingSphereChunk) Then
                    Children(I).Remove(ChangeReasons.Delete)
                Else
                    I += 1
                End If
            Loop

            ' These start at zero, but the First flag overwrites them with the first position
            ' seen. A mesh lying entirely at positive coordinates therefore still gets its true
            ' minimum rather than 0.
            Dim Low As New Vector3(0.0F, 0.0F, 0.0F)
            Dim High As New Vector3(0.0F, 0.0F, 0.0F)

            Dim Centre As New Vector3(0.0F, 0.0F, 0.0F)
            Dim Radius As Single = 0.0F

            ' Stays True until a position is seen, and doubles as the empty-mesh test before the
            ' new chunks are added.
            Dim First As Boolean = True

            Dim PrimGroups As OldPrimGroupChunk() = Me.GetOldPrimGroups()

            Dim PrimGroup As OldPrimGroupChunk
            Dim PositionList As PositionListChunk
            Dim Position As Vector3

            For Each PrimGroup In PrimGroups

                PositionList = PrimGroup.GetPositionList()

                For Each Position In PositionList.Positions

                    ' Each axis is compared on its own, so Low and High can take their components
                    ' from different vertices.
                    If First OrElse Position.X < Low.X Then Low.X = Position.X
                    If First OrElse Position.Y < Low.Y Then Low.Y = Position.Y
                    If First OrElse Position.Z < Low.Z Then Low.Z = Position.Z

                    If First OrElse Position.X > High.X Then High.X = Position.X
                    If First OrElse Position.Y > High.Y Then High.Y = Position.Y
                    If First OrElse Position.Z > High.Z Then High.Z = Position.Z

                    First = False

                Next Position

            Next PrimGroup

            ' This is the midpoint of the box rather than the centre of the tightest enclosing
            ' sphere, so the radius found below can be larger than the minimum possible.
            Centre.X = (Low.X + High.X) / 2.0F
            Centre.Y = (Low.Y + High.Y) / 2.0F
            Centre.Z = (Low.Z + High.Z) / 2.0F

            Dim PrimGroup2 As OldPrimGroupChunk
            Dim PositionList2 As PositionListChunk
            Dim Position2 As Vector3
            Dim Radius2 As Single

            ' A second pass is needed because the centre is only known once every position has
            ' been seen.
            For Each PrimGroup2 In PrimGroups

                PositionList2 = PrimGroup2.GetPositionList()

                For Each Position2 In PositionList2.Positions

                    Radius2 = (Position2 - Centre).Length()

                    ' Radius starts at 0 and keeps the largest distance found. With a single
                    ' position it stays 0.
                    If Radius2 > Radius Then Radius = Radius2

                Next Position2

            Next PrimGroup2

            ' With no positions at all, the old bounds were already removed above and none are
            ' added, so the mesh ends up with no bounding chunks.
            If Not First Then

                Dim BBox As New BoundingBoxChunk(File, Low, High)
                Dim BSphere As New BoundingSphereChunk(File, Centre, Radius)

                ' The box is added before the sphere. Advancing the index after each Add puts the
                ' sphere in the slot after the box and leaves the caller's variable past both.
                ' With -1, both calls receive -1.
                BBox.Add(Me, ChunkIndex, ChangeReasons.Create)
                If ChunkIndex <> -1 Then ChunkIndex += 1
                BSphere.Add(Me, ChunkIndex, ChangeReasons.Create)
                If ChunkIndex <> -1 Then ChunkIndex += 1

            End If

        End Sub

        ''' <summary>
        ''' Existing primitive groups of both kinds are deleted first. Then one triangle-list group
        ''' per material from OBJ.GetMaterials(True) is inserted at slots 0, 1, 2 and onward, so the
        ''' groups lead the child list in material order. IndexMode is passed unchanged to each
        ''' group's own loader.
        ''' </summary>
        Public Sub LoadFromOBJ(ByVal OBJ As Model, ByVal IndexMode As OldPrimGroupChunk.IndexModes)
            ' Creates new OldPrimGroupChunks given an OBJ structure

            Dim ChunkIndex As Integer = 0

            ' Removes both OldPrimGroupChunk and PrimGroupChunk children, matched by exact type.
            ' The index only moves past children that are kept.
            Dim I As Integer = 0
            Do While I < Children.Count
                If Children(I).GetType() Is GetType(OldPrimGroupChunk) Or Children(I).GetType() Is GetType(PrimGroupChunk) Then
                    Children(I).Remove(ChangeReasons.Delete)
                Else
                    I += 1
                End If
            Loop

            Dim Material As String
            Dim Chunk As OldPrimGroupChunk
            For Each Material In OBJ.GetMaterials(True)

                ' A Nothing material gets an empty name for the chunk, while the group's
                ' LoadFromOBJ still receives the original Material value.
                Chunk = New OldPrimGroupChunk(File, 0, If(Material, ""), _
                                           OldPrimGroupChunk.PrimitiveTypes.TriangleList)
                Chunk.LoadFromOBJ(OBJ, True, Material, IndexMode)
                Chunk.Add(Me, ChunkIndex, ChangeReasons.Create)
                ChunkIndex += 1

            Next

            ' ChunkIndex now equals the number of groups inserted. For example, three materials
            ' fill slots 0 to 2, and UpdateBounds receives 3 for the box and 4 for the sphere. The
            ' old bounds it removes sit after the groups, so removing them does not shift those
            ' slots.
            UpdateBounds(ChunkIndex)

        End Sub

        ''' <summary>
        ''' Collects primitive groups in child order. Unlike the removal loops, this matches with
        ''' IsAssignableFrom, so subclasses of OldPrimGroupChunk are included. It returns an empty
        ''' array when there are none.
        ''' </summary>
        Public Function GetOldPrimGroups() As OldPrimGroupChunk()

            Dim I As Integer = 0
            Dim Ret As New List(Of OldPrimGroupChunk)

            Dim Child As Chunk

            Do While I < Children.Count
                Child = Children(I)
                If GetType(OldPrimGroupChunk).IsAssignableFrom(Child.GetType()) Then
                    Ret.Add(DirectCast(Child, OldPrimGroupChunk))
                End If
                I += 1
            Loop

            Return Ret.ToArray()

        End Function

        ''' <summary>
        ''' Recounted from the children on every read, so it always reflects the current list. The
        ''' Integer length converts to UInt32.
        ''' </summary>
        <ReflectionUtil.DisplayName("Number of Primitive Groups")> _
        Public ReadOnly Property NumPrimGroups() As UInt32
            Get
                Return GetOldPrimGroups().Length
            End Get
        End Property

        ''' <summary>
        ''' Hands each primitive group, in child order, to its own ConvertToOBJ together with this
        ''' mesh's Name.
        ''' </summary>
        Public Sub ConvertToOBJ(ByVal OBJ As Model)

            Dim PrimGroup As OldPrimGroupChunk
            For Each PrimGroup In GetOldPrimGroups()

                PrimGroup.ConvertToOBJ(OBJ, Name)

            Next PrimGroup

        End Sub

        ''' <summary>
        ''' Header layout is the base NamedChunk header, then Version, then the live group count.
        ''' The count comes from NumPrimGroups rather than NumPrimGroups2, so a mesh changed in
        ''' memory writes a count that matches its children.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)

            Dim Writer As New BinaryWriter(Stream)

            ' The base call and the writer share one Stream, so Version and the count follow
            ' whatever the base writes.
            MyBase.WriteHeader(Stream)

            Writer.Write(Version)
            Writer.Write(NumPrimGroups)

        End Sub

        ''' <summary>
        ''' Reads fields in exactly the order WriteHeader writes them. The count goes to
        ''' NumPrimGroups2 because NumPrimGroups is read-only and always recounted from children.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)

            Dim Reader As New BinaryReader(Stream)

            MyBase.ReadHeader(Stream, Length)

            Version = Reader.ReadUInt32()
            NumPrimGroups2 = Reader.ReadUInt32()

        End Sub

        ''' <summary>
        ''' Runs the base checks first, then compares the count read from the file with the groups
        ''' actually present as children. A mismatch only adds a warning.
        ''' </summary>
        Public Overrides Sub CheckExpected()

            MyBase.CheckExpected()

            If NumPrimGroups2 <> NumPrimGroups Then
                Warnings.Add("Number of primitive groups (" & NumPrimGroups2 & _
                   ") differs from expected (" & NumPrimGroups & ").")
            End If

        End Sub

    End Class

    ''' <summary>
    ''' A mesh whose header also carries a skeleton name between the version and the group count. It
    ''' reuses MeshChunk's bounds, OBJ and count-checking members.
    ''' </summary>
    Public Class SkinChunk
        Inherits MeshChunk

        <ReflectionUtil.DisplayName("Skeleton Name")> Public SkeletonName As String

        Public Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)
            ' Should only ever be called by Chunk class

            MyBase.New(File, Identifier)

        End Sub

        ''' <summary>
        ''' Bypasses MeshChunk.WriteHeader, which would put the count directly after the version. It
        ''' writes the name itself with WriteString, then Version, SkeletonName and the live group
        ''' count.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)

            Dim Writer As New BinaryWriter(Stream)

            WriteString(Writer, Name)

            Writer.Write(Version)
            WriteString(Writer, SkeletonName)
            Writer.Write(NumPrimGroups)

        End Sub

        ''' <summary>
        ''' Mirrors WriteHeader field for field. The name is set through SetName with
        ''' ChangeReasons.Create, and the file's count lands in NumPrimGroups2 so the inherited
        ''' CheckExpected still compares it.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, ByVal Length As Long)

            Dim Reader As New BinaryReader(Stream)

            SetName(ReadString(Reader, Messages), ChangeReasons.Create)

            Version = Reader.ReadUInt32()
            SkeletonName = ReadString(Reader, Messages)
            NumPrimGroups2 = Reader.ReadUInt32()

        End Sub

    End Class

    ''' <summary>
    ''' Named chunk holding a version and a set of integer parameters, stored as
    ''' GameAttrIntParamChunk children and looked up by parameter name.
    ''' </summary>
    Public Class GameAttrChunk
        Inherits NamedChunk

        Public Version As UInt32

        ''' <summary>
        ''' Parameter count read from the file, which CheckExpected compares with the live child
        ''' count.
        ''' </summary>
        Protected NumParams2 As UInt32

        Public Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)

            MyBase.New(File, Identifier)

        End Sub

        ''' <summary>
        ''' Scans children in order and returns the value of the first exact GameAttrIntParamChunk
        ''' whose ParamName matches. A missing parameter and one stored as 0 both give 0, so callers
        ''' cannot tell them apart.
        ''' </summary>
        Public Function GetIntParam(ByVal ParamName As String) As UInt32
            ' Returns the value of the named integer parameter

            Dim I As Integer = 0
            Dim Param As GameAttrIntParamChunk

            For I = 0 To Children.Count - 1
                If GetType(GameAttrIntParamChunk).Equals(Children(I).GetType()) Then
                    ' Implicit narrowing from Chunk; the exact type test just above guarantees
                    ' this conversion succeeds.
                    Param = Children(I)
                    If Param.ParamName = ParamName Then Return Param.Value
                End If
            Next I

            ' If not found, return 0
            Return 0

        End Function

        ''' <summary>
        ''' Updates the first child whose name matches, in place. Only if none matches is a new
        ''' parameter chunk created and added under this chunk. Setting the same name twice
        ''' therefore never adds a duplicate, though any duplicates already present remain and only
        ''' the first is changed.
        ''' </summary>
        Public Sub SetIntParam(ByVal ParamName As String, ByVal Value As UInt32)

            Dim I As Integer = 0
            Dim Param As GameAttrIntParamChunk
            Dim NewParam As GameAttrIntParamChunk

            For I = 0 To Children.Count - 1
                If GetType(GameAttrIntParamChunk).Equals(Children(I).GetType()) Then
                    Param = Children(I)
                    If Param.ParamName = ParamName Then
                        Param.Value = Value
                        Return
                    End If
                End If
            Next I

            NewParam = New GameAttrIntParamChunk(File, ParamName, Value)
            ' The index argument is left out, so Add uses its own default for the position.
            NewParam.Add(Me, , ChangeReasons.Create)

        End Sub

        ''' <summary>
        ''' Counts every child, not only integer parameters, so any other child type present also
        ''' raises the count written to the file and checked by CheckExpected.
        ''' </summary>
        <ReflectionUtil.DisplayName("Number of Parameters")> _
        Public ReadOnly Property NumParams() As UInt32
            Get
                Return Children.Count
            End Get
        End Property

        ''' <summary>
        ''' Writes the base header, then Version, then the live child count.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)

            Dim Writer As New BinaryWriter(Stream)

            MyBase.WriteHeader(Stream)

            Writer.Write(Version)
            Writer.Write(NumParams)

        End Sub

        ''' <summary>
        ''' Same order as WriteHeader. The stored count is kept aside for CheckExpected.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)

            Dim Reader As New BinaryReader(Stream)

            MyBase.ReadHeader(Stream, Length)

            Version = Reader.ReadUInt32()
            NumParams2 = Reader.ReadUInt32()

        End Sub

        Public Overrides Sub CheckExpected()

            MyBase.CheckExpected()

            If NumParams2 <> NumParams Then
                Warnings.Add("Number of parameters (" & NumParams2 & _
                   ") differs from expected (" & NumParams & ").")
            End If

        End Sub

    End Class

    ''' <summary>
    ''' One name/value pair. Its header is the parameter name string followed by a UInt32 value,
    ''' with no base name header.
    ''' </summary>
    Public Class GameAttrIntParamChunk
        Inherits Chunk

        <ReflectionUtil.DisplayName("Parameter Name")> Public ParamName As String
        Public Value As UInt32

        Public Sub New(ByVal File As File, ByVal ParamName As String, ByVal Value As UInt32)

            MyBase.New(File, Chunk.Types.GameAttrIntParam)

            Me.ParamName = ParamName
            Me.Value = Value

        End Sub

        Public Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)

            MyBase.New(File, Identifier)

        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)

            Dim Writer As New BinaryWriter(Stream)

            WriteString(Writer, ParamName)
            Writer.Write(Value)

        End Sub

        ''' <summary>
        ''' Reads back in WriteHeader's order. The name comes through ReadString, which also
        ''' receives Messages.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)

            Dim Reader As New BinaryReader(Stream)

            ParamName = ReadString(Reader, Messages)
            Value = Reader.ReadUInt32()

        End Sub

    End Class

    ''' <summary>
    ''' Box given by its minimum and maximum corners, written as two Vector3 values with Low first.
    ''' UpdateBounds fills it from per-axis extremes.
    ''' </summary>
    Public Class BoundingBoxChunk
        Inherits Chunk

        Public Low, High As Vector3

        Public Sub New(ByVal File As File, ByVal Low As Vector3, ByVal High As Vector3)

            MyBase.New(File, Chunk.Types.BBox)

            Me.Low = Low
            Me.High = High

        End Sub

        Public Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)

            MyBase.New(File, Identifier)

        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)

            Dim Writer As New BinaryWriter(Stream)

            Writer.Write(Low)
            Writer.Write(High)

        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)

            Dim Reader As New BinaryReader(Stream)

            Low = Reader.ReadVector3()
            High = Reader.ReadVector3()

        End Sub

    End Class

    ''' <summary>
    ''' Sphere written as a Vector3 centre followed by a Single radius; ReadHeader reads the same
    ''' two values in that order.
    ''' </summary>
    Public Class BoundingSphereChunk
        Inherits Chunk

        Public Centre As Vector3
        Public Radius As Single

        Public Sub New(ByVal File As File, ByVal Centre As Vector3, ByVal Radius As Single)

            MyBase.New(File, Chunk.Types.BSphere)

            Me.Centre = Centre
            Me.Radius = Radius

        End Sub

        Public Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)

            MyBase.New(File, Identifier)

        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)

            Dim Writer As New BinaryWriter(Stream)

            Writer.Write(Centre)
            Writer.Write(Radius)

        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)

            Dim Reader As New BinaryReader(Stream)

            Centre = Reader.ReadVector3()
            Radius = Reader.ReadSingle()

        End Sub

    End Class

    ''' <summary>
    ''' Header is a single UInt32 stored exactly as read. No code here limits it to 0 or 1.
    ''' </summary>
    Public Class RenderStatusChunk
        Inherits Chunk

        <ReflectionUtil.DisplayName("Cast Shadow")> Public CastShadow As UInt32

        Public Sub New(ByVal File As File, ByVal CastShadow As UInt32)

            MyBase.New(File, Chunk.Types.RenderStatus)

            Me.CastShadow = CastShadow

        End Sub

        Public Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)

            MyBase.New(File, Identifier)

        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)

            Dim Writer As New BinaryWriter(Stream)

            Writer.Write(CastShadow)

        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)

            Dim Reader As New BinaryReader(Stream)

            CastShadow = Reader.ReadUInt32()

        End Sub

    End Class

    ''' <summary>
    ''' Named collision object with a version, a material name, a stored sub-object count and an
    ''' owner count derived from CollisionVolumeOwner children.
    ''' </summary>
    Public Class CollisionObjectChunk
        Inherits NamedChunk

        Public Version As UInt32

        <ReflectionUtil.DisplayName("Material Name")> Public MaterialName As String
        ''' <summary>
        ''' Unlike the owner count, this value is stored and written back as it is, not recomputed
        ''' from children.
        ''' </summary>
        <ReflectionUtil.DisplayName("Number of Sub Objects")> Public NumSubObject As UInt32

        ''' <summary>
        ''' Owner count as read from the file, checked against the live count in CheckExpected.
        ''' </summary>
        Protected NumOwner2 As UInt32

        <ReflectionUtil.DisplayName("Number of Owners")> _
        Public ReadOnly Property NumOwner() As UInt32
            Get
                ' Counts children of the CollisionVolumeOwner type each time it is read.
                Return GetOwners().Count
            End Get
        End Property

        Public Function GetOwners() As Chunk()
            Return GetChildrenOfType(Of Chunk)(Chunk.Types.CollisionVolumeOwner)
        End Function

        Public Sub New(ByVal File As File, ByVal Name As String, ByVal Version As UInt32, _
          ByVal MaterialName As String, ByVal NumSubObject As UInt32)

            MyBase.New(File, Chunk.Types.CollisionObject, Name)

            Me.Version = Version
            Me.MaterialName = MaterialName
            Me.NumSubObject = NumSubObject

        End Sub

        Public Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)

            MyBase.New(File, Identifier)

        End Sub

        ''' <summary>
        ''' Header order is the base name header, Version, MaterialName, NumSubObject, then the live
        ''' owner count. ReadHeader must follow the same order.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)

            Dim Writer As New BinaryWriter(Stream)

            MyBase.WriteHeader(Stream)

            Writer.Write(Version)
            WriteString(Writer, MaterialName)
            Writer.Write(NumSubObject)
            Writer.Write(NumOwner)

        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)

            Dim Reader As New BinaryReader(Stream)

            MyBase.ReadHeader(Stream, Length)

            Version = Reader.ReadUInt32()
            MaterialName = ReadString(Reader, Messages)
            NumSubObject = Reader.ReadUInt32()
            NumOwner2 = Reader.ReadUInt32()

        End Sub

        Public Overrides Sub CheckExpected()

            MyBase.CheckExpected()

            If NumOwner2 <> NumOwner Then
                Warnings.Add("Number of owners (" & NumOwner2 & _
                   ") differs from expected (" & NumOwner & ").")
            End If

        End Sub

    End Class

    ''' <summary>
    ''' Named camera whose header is a fixed sequence of a UInt32 version, four Singles and three
    ''' Vector3 values, with no counts to check.
    ''' </summary>
    Public Class CameraChunk
        Inherits NamedChunk

        Public Version As UInt32

        <ReflectionUtil.DisplayName("Field of View")> Public FieldOfView As Single
        <ReflectionUtil.DisplayName("Aspect Ratio")> Public AspectRatio As Single
        <ReflectionUtil.DisplayName("Near Clip")> Public NearClip As Single
        <ReflectionUtil.DisplayName("Far Clip")> Public FarClip As Single

        Public Position, Look, Up As Vector3

        Public Sub New(ByVal File As File, ByVal Name As String, ByVal Version As UInt32, _
          ByVal FieldOfView As Single, ByVal AspectRatio As Single, ByVal NearClip As Single, _
          ByVal FarClip As Single, ByVal Position As Vector3, ByVal Look As Vector3, _
          ByVal Up As Vector3)

            MyBase.New(File, Chunk.Types.Camera, Name)

            Me.Version = Version
            Me.FieldOfView = FieldOfView
            Me.AspectRatio = AspectRatio
            Me.NearClip = NearClip
            Me.FarClip = FarClip

            Me.Position = Position
            Me.Look = Look
            Me.Up = Up

        End Sub

        Public Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)

            MyBase.New(File, Identifier)

        End Sub

        ''' <summary>
        ''' Writes Version, FieldOfView, AspectRatio, NearClip, FarClip, Position, Look and Up.
        ''' ReadHeader reads them in this same order, so both must change together.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)

            Dim Writer As New BinaryWriter(Stream)

            MyBase.WriteHeader(Stream)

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

            Dim Reader As New BinaryReader(Stream)

            MyBase.ReadHeader(Stream, Length)

            Version = Reader.ReadUInt32()
            FieldOfView = Reader.ReadSingle()
            AspectRatio = Reader.ReadSingle()
            NearClip = Reader.ReadSingle()
            FarClip = Reader.ReadSingle()
            Position = Reader.ReadVector3()
            Look = Reader.ReadVector3()
            Up = Reader.ReadVector3()

        End Sub

    End Class

    ''' <summary>
    ''' Chunk without a name of its own, whose header is only the count of its
    ''' CollisionVolumeOwnerName children.
    ''' </summary>
    Public Class CollisionVolumeOwnerChunk
        Inherits Chunk

        Protected NumNames2 As UInt32

        <ReflectionUtil.DisplayName("Number of Names")> _
        Public ReadOnly Property NumNames() As UInt32
            Get
                ' NumNames filters with the generic Chunk type while GetNames asks for the named
                ' subclass. Both select children by the CollisionVolumeOwnerName type.
                Return Me.GetChildrenOfType(Of Chunk)(Chunk.Types.CollisionVolumeOwnerName).Count
            End Get
        End Property

        Public Function GetNames() As CollisionVolumeOwnerNameChunk()
            Return Me.GetChildrenOfType(Of CollisionVolumeOwnerNameChunk)(Chunk.Types.CollisionVolumeOwnerName)
        End Function

        Public Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)

            MyBase.New(File, Identifier)

        End Sub

        Public Sub New(ByVal File As File)

            MyBase.New(File, Chunk.Types.CollisionVolumeOwner)

        End Sub

        ''' <summary>
        ''' Writes the live name count; ReadHeader stores the file's count in NumNames2 instead.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)

            Dim Writer As New BinaryWriter(Stream)

            Writer.Write(NumNames)

        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)

            Dim Reader As New BinaryReader(Stream)

            NumNames2 = Reader.ReadUInt32()

        End Sub

        ''' <summary>
        ''' Compares the count from the file with the names present as children, and only warns on a
        ''' mismatch.
        ''' </summary>
        Public Overrides Sub CheckExpected()

            MyBase.CheckExpected()

            If NumNames2 <> NumNames Then
                Warnings.Add("Number of names (" & NumNames2 & " ) differs from expected (" & NumNames & ").")
            End If

        End Sub

    End Class

    ''' <summary>
    ''' Holds only a name. Both header methods defer entirely to NamedChunk.
    ''' </summary>
    Public Class CollisionVolumeOwnerNameChunk
        Inherits NamedChunk

        Public Sub New(ByVal File As File, ByVal Name As String)

            MyBase.New(File, Chunk.Types.CollisionVolumeOwnerName, Name)

        End Sub

        Public Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)

            MyBase.New(File, Identifier)

        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)

            Dim Writer As New BinaryWriter(Stream)

            MyBase.WriteHeader(Stream)

        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)

            Dim Reader As New BinaryReader(Stream)

            MyBase.ReadHeader(Stream, Length)

        End Sub

    End Class

    ''' <summary>
    ''' Collision volume header made of an unsigned object reference index, a signed owner index and
    ''' the number of nested CollisionVolume children.
    ''' </summary>
    Public Class CollisionVolumeChunk
        Inherits Chunk

        <ReflectionUtil.DisplayName("Object Reference Index")> Public ObjectReferenceIndex As UInt32
        ''' <summary>
        ''' Signed, unlike ObjectReferenceIndex, and read back with ReadInt32 so negative values
        ''' survive a round trip.
        ''' </summary>
        <ReflectionUtil.DisplayName("Owner Index")> Public OwnerIndex As Int32

        Protected NumSubVolume2 As UInt32

        <ReflectionUtil.DisplayName("Number of Sub Volumes")> _
        Public ReadOnly Property NumSubVolume() As UInt32
            Get
                ' Counts only children that are themselves CollisionVolume chunks; other child
                ' types do not change this number.
                Return Me.GetChildrenOfType(Of Chunk)(Chunk.Types.CollisionVolume).Length
            End Get
        End Property

        Public Sub New(ByVal File As File, ByVal ObjectReferenceIndex As UInt32, ByVal OwnerIndex As Int32)

            MyBase.New(File, Chunk.Types.CollisionVolume)

            Me.ObjectReferenceIndex = ObjectReferenceIndex
            Me.OwnerIndex = OwnerIndex

        End Sub

        Public Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)

            MyBase.New(File, Identifier)

        End Sub

        ''' <summary>
        ''' Writes the two indexes and then the live sub-volume count, in the order ReadHeader reads
        ''' them.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)

            Dim Writer As New BinaryWriter(Stream)

            Writer.Write(ObjectReferenceIndex)
            Writer.Write(OwnerIndex)
            Writer.Write(NumSubVolume)

        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)

            Dim Reader As New BinaryReader(Stream)

            ObjectReferenceIndex = Reader.ReadUInt32()
            OwnerIndex = Reader.ReadInt32()
            NumSubVolume2 = Reader.ReadUInt32()

        End Sub

        Public Overrides Sub CheckExpected()

            MyBase.CheckExpected()

            If NumSubVolume2 <> NumSubVolume Then
                Warnings.Add("Number of sub volumes (" & NumSubVolume2 & _
                   ") differs from expected (" & NumSubVolume & ").")
            End If

        End Sub

    End Class

    ''' <summary>
    ''' Its header is three Singles, written and read in the order Length1, Length2, Length3.
    ''' </summary>
    Public Class CollisionOBBChunk
        Inherits Chunk
        ' Only accessed through a CollisionVolume

        <ReflectionUtil.DisplayName("Half Extents X")> Public Length1 As Single
        <ReflectionUtil.DisplayName("Half Extents Y")> Public Length2 As Single
        <ReflectionUtil.DisplayName("Half Extents Z")> Public Length3 As Single

        Public Sub New(ByVal File As File, ByVal Length1 As Single, ByVal Length2 As Single, _
          ByVal Length3 As Single)

            MyBase.New(File, Chunk.Types.CollisionOBB)

            Me.Length1 = Length1
            Me.Length2 = Length2
            Me.Length3 = Length3

        End Sub

        Public Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)

            MyBase.New(File, Identifier)

        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)

            Dim Writer As New BinaryWriter(Stream)

            Writer.Write(Length1)
            Writer.Write(Length2)
            Writer.Write(Length3)

        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)

            Dim Reader As New BinaryReader(Stream)

            Length1 = Reader.ReadSingle()
            Length2 = Reader.ReadSingle()
            Length3 = Reader.ReadSingle()

        End Sub

    End Class

    ''' <summary>
    ''' Extends PhCylinderChunk. The base header goes first, then FlatEnd as a two-byte UInt16.
    ''' </summary>
    Public Class CollisionCylinderChunk
        Inherits PhCylinderChunk
        ' Only accessed through a CollisionVolume

        <ReflectionUtil.DisplayName("Flat End")> Public FlatEnd As UInt16  ' signed?

        ''' <summary>
        ''' Radius and length are handed to PhCylinderChunk. Only FlatEnd is stored by this class.
        ''' </summary>
        Public Sub New(ByVal File As File, ByVal CylinderRadius As Single, ByVal Length As Single, _
          ByVal FlatEnd As UInt16)

            MyBase.New(File, CylinderRadius, Length)

            Me.FlatEnd = FlatEnd

        End Sub

        Public Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)

            MyBase.New(File, Identifier)

        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)

            Dim Writer As New BinaryWriter(Stream)

            MyBase.WriteHeader(Stream)

            Writer.Write(FlatEnd)

        End Sub

        ''' <summary>
        ''' Base fields are read first so the stream stays aligned with WriteHeader's order.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)

            Dim Reader As New BinaryReader(Stream)

            MyBase.ReadHeader(Stream, Length)

            FlatEnd = Reader.ReadUInt16()

        End Sub

    End Class

    ''' <summary>
    ''' Its header is a single Vector3. The range noted on the field is not checked when reading or
    ''' writing.
    ''' </summary>
    Public Class CollisionVectorChunk
        Inherits Chunk

        Public Vector As Vector3  ' [-1.0, 1.0] each

        Public Sub New(ByVal File As File, ByVal Vector As Vector3)

            MyBase.New(File, Chunk.Types.CollisionVector)

            Me.Vector = Vector

        End Sub

        Public Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)

            MyBase.New(File, Identifier)

        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)

            Dim Writer As New BinaryWriter(Stream)

            Writer.Write(Vector)

        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)

            Dim Reader As New BinaryReader(Stream)

            Vector = Reader.ReadVector3()

        End Sub

    End Class

    ''' <summary>
    ''' Its header is one Single radius.
    ''' </summary>
    Public Class CollisionSphereChunk
        Inherits Chunk
        ' Only accessed through a collision volume

        <ReflectionUtil.DisplayName("Radius")> Public SphereRadius As Single

        Public Sub New(ByVal File As File, ByVal SphereRadius As Single)

            MyBase.New(File, Chunk.Types.CollisionSphere)

            Me.SphereRadius = SphereRadius

        End Sub

        Public Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)

            MyBase.New(File, Identifier)

        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)

            Dim Writer As New BinaryWriter(Stream)

            Writer.Write(SphereRadius)

        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)

            Dim Reader As New BinaryReader(Stream)

            SphereRadius = Reader.ReadSingle()

        End Sub

    End Class

    ''' <summary>
    ''' Its header is one UInt32, written back exactly as read. The constructor that takes only File
    ''' sets it to 0.
    ''' </summary>
    Public Class CollisionAABBChunk
        Inherits Chunk
        ' Only accessed through a collision volume

        ' There doesn't appear to be any parameters to this chunk
        Public [Nothing] As UInt32

        Public Sub New(ByVal File As File)

            MyBase.New(File, Chunk.Types.CollisionAABB)

            [Nothing] = 0

        End Sub

        Public Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)

            MyBase.New(File, Identifier)

        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)

            Dim Writer As New BinaryWriter(Stream)

            Writer.Write([Nothing])

        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)

            Dim Reader As New BinaryReader(Stream)

            [Nothing] = Reader.ReadUInt32()

        End Sub

    End Class

    Partial Public Class CollisionObjectAttributeChunk

        Inherits Chunk

        ''' <summary>
        ''' Field widths differ: the flag fields are UInt16, while DefaultArea and the extra
        ''' attributes are UInt32.
        ''' </summary>
        <ReflectionUtil.DisplayName("Static Attribute")> Public StaticAttribute As UInt16

        ' Area
        <ReflectionUtil.DisplayName("Default Area")> Public DefaultArea As UInt32

        ' Can Roll
        <ReflectionUtil.DisplayName("Can Roll")> Public CanRoll As UInt16

        ' Can slide
        <ReflectionUtil.DisplayName("Can Slide")> Public CanSlide As UInt16

        ' Can spin
        <ReflectionUtil.DisplayName("Can Spin")> Public CanSpin As UInt16

        ' Can bounce
        <ReflectionUtil.DisplayName("Can Bounce")> Public CanBounce As UInt16

        ' Extra Attribute      First 4 bits are material, next 8 bits are area, and next 2 bits are friction.  1 bit is read bounce, and the next 13 bits don't seem to be used at all
        <ReflectionUtil.DisplayName("Extra Attribute")> Public ExtraAttribute1 As UInt32
        <ReflectionUtil.DisplayName("Extra Attribute 2")> Public ExtraAttribute2 As UInt32
        <ReflectionUtil.DisplayName("Extra Attribute 3")> Public ExtraAttribute3 As UInt32

        ''' <summary>
        ''' Copies all nine values in declaration order, and fixes the type to
        ''' CollisionObjectAttribute.
        ''' </summary>
        Public Sub New(ByVal File As File, ByVal StaticAttribute As UInt16, ByVal DefaultArea As UInt32, ByVal CanRoll As UInt16, ByVal CanSlide As UInt16, ByVal CanSpin As UInt16, ByVal CanBounce As UInt16, ByVal ExtraAttribute1 As UInt32, ByVal ExtraAttribute2 As UInt32, ByVal ExtraAttribute3 As UInt32)

            MyBase.New(File, Chunk.Types.CollisionObjectAttribute)

            Me.StaticAttribute = StaticAttribute
            Me.DefaultArea = DefaultArea
            Me.CanRoll = CanRoll
            Me.CanSlide = CanSlide
            Me.CanSpin = CanSpin
            Me.CanBounce = CanBounce
            Me.ExtraAttribute1 = ExtraAttribute1
            Me.ExtraAttribute2 = ExtraAttribute2
            Me.ExtraAttribute3 = ExtraAttribute3

        End Sub

        ''' <summary>
        ''' Sets no attributes, so they keep their default of zero until assigned.
        ''' </summary>
        Public Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)

            MyBase.New(File, Identifier)

        End Sub

    End Class
End Class

End Namespace
