Imports System.IO
Imports Microsoft.DirectX

Namespace DalnoZo.Radical
    Partial Public NotInheritable Class P3D
#Region "Glyphs"
        Partial Public Class TextureGlyphListChunk
            ''' <summary>
            ''' One glyph as WriteHeader writes it. The glyph list is keyed by Code.
            ''' </summary>
            Public Class Glyph
                ''' <summary>
                ''' ReadHeader fills these in declaration order, from TextureNum through Code; a
                ''' field added to the record has to be read at the matching point in that sequence.
                ''' </summary>
                Public TextureNum As UInteger
                Public BottomLeft As Vector2
                Public TopRight As Vector2
                Public LeftBearing As Single
                Public RightBearing As Single
                Public Width As Single
                Public Advance As Single
                Public Code As UInteger
            End Class

            ''' <summary>
            ''' Reads a UInt32 glyph count, then that many fixed records, adding each to Glyphs
            ''' under its code. Length is not consulted, so the count alone decides how far the
            ''' stream advances. The BinaryReader is left undisposed, because disposing it would
            ''' close the stream the caller is still reading.
            ''' </summary>
            Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
                Dim BR As New BinaryReader(Stream)
                Dim NumGlyphs As UInteger = BR.ReadUInt32()
                ' NumGlyphs - 1 mixes a UInteger with an Integer literal and is evaluated as Long,
                ' so a count of 0 gives -1 and the body never runs, while a count of 3 runs i = 0,
                ' 1, 2.
                For i As Integer = 0 To NumGlyphs - 1
                    Dim Glyph As New Glyph
                    Glyph.TextureNum = BR.ReadUInt32()
                    Glyph.BottomLeft = BR.ReadVector2()
                    Glyph.TopRight = BR.ReadVector2()
                    Glyph.LeftBearing = BR.ReadSingle()
                    Glyph.RightBearing = BR.ReadSingle()
                    Glyph.Width = BR.ReadSingle()
                    Glyph.Advance = BR.ReadSingle()
                    ' Code is the last field of each record and becomes the key through CInt, so a
                    ' code above 2147483647 raises OverflowException at the Add below.
                    Glyph.Code = BR.ReadUInt32()
                    ' A repeated code throws, so the chunk falls back to DataChunk and keeps its bytes.
                    Me.Glyphs.Add(CInt(Glyph.Code), Glyph)
                Next
            End Sub
        End Class
#End Region
#Region "Named data"
        ''' <summary>
        ''' A name, then the rest of the header kept as raw bytes so that it is written back exactly.
        ''' </summary>
        Public Class NamedDataChunk
            Inherits Chunk

            ''' <summary>
            ''' Holds only the text before the first NUL character of the stored string, so trailing
            ''' NULs in the file are not kept.
            ''' </summary>
            Public Name As String
            ''' <summary>
            ''' Every header byte after the name, kept verbatim; its size is whatever Length leaves
            ''' once the name has been consumed.
            ''' </summary>
            Public Unknown As Byte()

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            ''' <summary>
            ''' Writes the name with BinaryWriter's length prefix and then Unknown with no prefix,
            ''' which reproduces the layout ReadHeader consumed. If the stored name had trailing
            ''' NULs, the header comes back shorter: a stored name of three characters plus one NUL
            ''' (prefix 4) is written as the three characters with prefix 3, one byte less.
            ''' </summary>
            Public Overrides Sub WriteHeader(ByVal Stream As Stream)
                Dim BW As New BinaryWriter(Stream)
                BW.Write(Me.Name)
                BW.Write(Me.Unknown)
            End Sub

            ''' <summary>
            ''' Length is the header size: with Length = 20 and a name whose length prefix and text
            ''' take 4 bytes, Unknown receives the remaining 16 bytes.
            ''' </summary>
            Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
                Dim BR As New BinaryReader(Stream)
                ' Taken before the name is read so that the bytes used by the length prefix and
                ' the text can be subtracted from Length.
                Dim StartPos As Long = Stream.Position
                Me.Name = BR.ReadString().Split(ChrW(0))(0)
                Me.Unknown = BR.ReadBytes(Length - (Stream.Position - StartPos))
            End Sub
        End Class

        ''' <summary>
        ''' The textures are its children; the header past the name is kept raw.
        ''' </summary>
        Public Class TextureGroupChunk
            Inherits NamedDataChunk

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub
        End Class
#End Region
#Region "Locators"
        ''' <summary>
        ''' Name, type, the data words (Data holds their bytes), position, then the trigger count,
        ''' which is always derived from the Trigger children.
        ''' </summary>
        Public Class HitAndRunLocatorChunk
            Inherits Chunk

            Public Name As String
            Public LocatorType As UInteger
            ''' <summary>
            ''' Raw bytes of the data words, four per word; ReadHeader sizes it from the stored word
            ''' count.
            ''' </summary>
            Public Data As Byte()
            Public Position As Vector3

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            ''' <summary>
            ''' Counts the children GetChildrenOfType returns for Identifier.Trigger, so the written
            ''' count follows the chunk tree rather than the value in the file.
            ''' </summary>
            Public ReadOnly Property NumTriggers() As UInteger
                Get
                    Return Me.GetChildrenOfType(Of Chunk)(Identifier.Trigger).Length
                End Get
            End Property

            ''' <summary>
            ''' Writes the fields in the order ReadHeader reads them; the word count and the trigger
            ''' count are computed here instead of being stored.
            ''' </summary>
            Public Overrides Sub WriteHeader(ByVal Stream As Stream)
                Dim BW As New BinaryWriter(Stream)
                BW.Write(Me.Name)
                BW.Write(Me.LocatorType)
                ' Data of 12 bytes is written as a count of 3 followed by those 12 bytes, which
                ' ReadHeader turns back into 3 * 4 bytes.
                BW.Write(CUInt(Me.Data.Length \ 4))
                BW.Write(Me.Data)
                BW.Write(Me.Position)
                BW.Write(Me.NumTriggers)
            End Sub

            Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
                Dim BR As New BinaryReader(Stream)
                ' The stored string is cut at its first NUL, so the name written back can be
                ' shorter than the one read.
                Me.Name = BR.ReadString().Split(ChrW(0))(0)
                Me.LocatorType = BR.ReadUInt32()
                ' The UInt32 word count times 4 gives the byte count: a stored 5 reads 20 bytes.
                Me.Data = BR.ReadBytes(BR.ReadUInt32() * 4)
                Me.Position = BR.ReadVector3()
                ' Read only to keep the stream aligned; NumTriggers is written instead.
                Dim NumTriggers As UInteger = BR.ReadUInt32()
            End Sub
        End Class
#End Region
#Region "Skeletons"
        ''' <summary>
        ''' Header is name, version and joint count; the count is recomputed from SkeletonJoint
        ''' children on write, so adding or removing joints keeps it consistent without touching a
        ''' field.
        ''' </summary>
        Public Class SkeletonChunk
            Inherits Chunk

            Public Name As String
            ''' <summary>
            ''' Carried through unchanged from ReadHeader to WriteHeader; nothing here interprets
            ''' it.
            ''' </summary>
            Public Version As UInteger

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            Public ReadOnly Property NumJoints() As UInteger
                Get
                    ' Only children matching Identifier.SkeletonJoint are counted; other child
                    ' chunks leave the total unchanged.
                    Return Me.GetChildrenOfType(Of Chunk)(Identifier.SkeletonJoint).Length
                End Get
            End Property

            Public Overrides Sub WriteHeader(ByVal Stream As Stream)
                Dim BW As New BinaryWriter(Stream)
                BW.Write(Me.Name)
                BW.Write(Me.Version)
                BW.Write(Me.NumJoints)
            End Sub

            Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
                Dim BR As New BinaryReader(Stream)
                Me.Name = BR.ReadString().Split(ChrW(0))(0)
                Me.Version = BR.ReadUInt32()
                ' Read only to keep the stream aligned; NumJoints is written instead.
                Dim NumJoints As UInteger = BR.ReadUInt32()
            End Sub
        End Class

        ''' <summary>
        ''' Fixed-layout header: name, unsigned parent index, five signed words and a rest-pose
        ''' matrix, written back field for field in the order ReadHeader reads them.
        ''' </summary>
        Public Class SkeletonJointChunk
            Inherits Chunk

            Public Name As String
            ''' <summary>
            ''' Index of the parent joint in the skeleton.
            ''' </summary>
            Public Parent As UInteger
            ''' <summary>
            ''' The five axis words are read and written as Int32 while Parent uses UInt32; keeping
            ''' each read paired with a write of the same type preserves the exact bytes.
            ''' </summary>
            Public Dof As Integer
            Public FreeAxis As Integer
            Public PrimaryAxis As Integer
            Public SecondaryAxis As Integer
            Public TwistAxis As Integer
            ''' <summary>
            ''' Read with ReadMatrix and written with the matching Write overload, so both must
            ''' agree on the matrix layout.
            ''' </summary>
            Public RestPose As Matrix

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As Stream)
                Dim BW As New BinaryWriter(Stream)
                BW.Write(Me.Name)
                BW.Write(Me.Parent)
                BW.Write(Me.Dof)
                BW.Write(Me.FreeAxis)
                BW.Write(Me.PrimaryAxis)
                BW.Write(Me.SecondaryAxis)
                BW.Write(Me.TwistAxis)
                BW.Write(Me.RestPose)
            End Sub

            ''' <summary>
            ''' Length is unused: the header is consumed exactly by the fixed fields, so bytes
            ''' beyond RestPose are not read here.
            ''' </summary>
            Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
                Dim BR As New BinaryReader(Stream)
                Me.Name = BR.ReadString().Split(ChrW(0))(0)
                Me.Parent = BR.ReadUInt32()
                Me.Dof = BR.ReadInt32()
                Me.FreeAxis = BR.ReadInt32()
                Me.PrimaryAxis = BR.ReadInt32()
                Me.SecondaryAxis = BR.ReadInt32()
                Me.TwistAxis = BR.ReadInt32()
                Me.RestPose = BR.ReadMatrix()
            End Sub
        End Class
#End Region
#Region "Old scenegraph"
        ''' <summary>
        ''' Name and child count, which is always derived from Children.
        ''' </summary>
        Public Class OldScenegraphBranchChunk
            Inherits Chunk

            Public Name As String

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            ''' <summary>
            ''' Counts every child regardless of type, unlike the filtered counts of the skeleton
            ''' and locator chunks.
            ''' </summary>
            Public ReadOnly Property NumChildren() As UInteger
                Get
                    Return Me.Children.Count
                End Get
            End Property

            Public Overrides Sub WriteHeader(ByVal Stream As Stream)
                Dim BW As New BinaryWriter(Stream)
                BW.Write(Me.Name)
                ' Writes the live child count; the count read from the file is discarded, so a
                ' tree edited after loading stays consistent.
                BW.Write(Me.NumChildren)
            End Sub

            Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
                Dim BR As New BinaryReader(Stream)
                Me.Name = BR.ReadString().Split(ChrW(0))(0)
                ' Read only to keep the stream aligned; NumChildren is written instead.
                Dim NumChildren As UInteger = BR.ReadUInt32()
            End Sub
        End Class

        ''' <summary>
        ''' A branch with a transform that applies to its children.
        ''' </summary>
        Public Class OldScenegraphTransformChunk
            Inherits OldScenegraphBranchChunk

            ''' <summary>
            ''' Stored after the base header, following the name and child count.
            ''' </summary>
            Public Transform As Matrix

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            ''' <summary>
            ''' The base header must come first, since ReadHeader calls the base reader before
            ''' reading the matrix; changing either order shifts every field.
            ''' </summary>
            Public Overrides Sub WriteHeader(ByVal Stream As Stream)
                MyBase.WriteHeader(Stream)
                Dim BW As New BinaryWriter(Stream)
                BW.Write(Me.Transform)
            End Sub

            Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
                ' Consumes the name and child count, leaving the stream positioned at the matrix.
                MyBase.ReadHeader(Stream, Length)
                Dim BR As New BinaryReader(Stream)
                Me.Transform = BR.ReadMatrix()
            End Sub
        End Class

        ''' <summary>
        ''' Header is the node name, the name of the drawable it refers to, and a translucency word;
        ''' the two names are stored independently and nothing here checks that the drawable exists.
        ''' </summary>
        Public Class OldScenegraphDrawableChunk
            Inherits Chunk

            Public Name As String
            Public DrawableName As String
            ''' <summary>
            ''' Kept as the full UInt32 rather than a Boolean so any stored value is written back
            ''' unchanged.
            ''' </summary>
            Public IsTranslucent As UInteger

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As Stream)
                Dim BW As New BinaryWriter(Stream)
                BW.Write(Me.Name)
                BW.Write(Me.DrawableName)
                BW.Write(Me.IsTranslucent)
            End Sub

            Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
                Dim BR As New BinaryReader(Stream)
                Me.Name = BR.ReadString().Split(ChrW(0))(0)
                Me.DrawableName = BR.ReadString().Split(ChrW(0))(0)
                Me.IsTranslucent = BR.ReadUInt32()
            End Sub
        End Class
#End Region
#Region "Composite drawables"
        ''' <summary>
        ''' Header is the drawable's name and the name of its skeleton, both length-prefixed strings
        ''' cut at the first NUL.
        ''' </summary>
        Public Class CompositeDrawableChunk
            Inherits Chunk

            Public Name As String
            ''' <summary>
            ''' Only the name is stored; no lookup of a matching skeleton chunk happens here.
            ''' </summary>
            Public SkeletonName As String

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As Stream)
                Dim BW As New BinaryWriter(Stream)
                BW.Write(Me.Name)
                BW.Write(Me.SkeletonName)
            End Sub

            Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
                Dim BR As New BinaryReader(Stream)
                Me.Name = BR.ReadString().Split(ChrW(0))(0)
                Me.SkeletonName = BR.ReadString().Split(ChrW(0))(0)
            End Sub
        End Class

        ''' <summary>
        ''' A list whose header is only its element count, always derived from Children.
        ''' </summary>
        Public Class CompositeDrawablePropListChunk
            Inherits Chunk

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            ''' <summary>
            ''' Counts all children, whatever their type.
            ''' </summary>
            Public ReadOnly Property NumElements() As UInteger
                Get
                    Return Me.Children.Count
                End Get
            End Property

            Public Overrides Sub WriteHeader(ByVal Stream As Stream)
                Dim BW As New BinaryWriter(Stream)
                BW.Write(Me.NumElements)
            End Sub

            ''' <summary>
            ''' The header is only the count, so after this read the stream is past the whole
            ''' header.
            ''' </summary>
            Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
                Dim BR As New BinaryReader(Stream)
                ' Read only to keep the stream aligned; NumElements is written instead.
                Dim NumElements As UInteger = BR.ReadUInt32()
            End Sub
        End Class

        ''' <summary>
        ''' Declares nothing beyond a constructor, so it shares the count-only header derived from
        ''' Children.
        ''' </summary>
        Public Class CompositeDrawableSkinListChunk
            Inherits CompositeDrawablePropListChunk

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub
        End Class

        ''' <summary>
        ''' Header is a name and a translucency word, in that order; CompositeDrawablePropChunk
        ''' extends it with a joint ID.
        ''' </summary>
        Public Class CompositeDrawableSkinChunk
            Inherits Chunk

            Public Name As String
            Public IsTranslucent As UInteger

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As Stream)
                Dim BW As New BinaryWriter(Stream)
                BW.Write(Me.Name)
                BW.Write(Me.IsTranslucent)
            End Sub

            Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
                Dim BR As New BinaryReader(Stream)
                Me.Name = BR.ReadString().Split(ChrW(0))(0)
                Me.IsTranslucent = BR.ReadUInt32()
            End Sub
        End Class

        ''' <summary>
        ''' A skin entry with the skeleton joint the prop is attached to.
        ''' </summary>
        Public Class CompositeDrawablePropChunk
            Inherits CompositeDrawableSkinChunk

            ''' <summary>
            ''' Stored after the base fields, as the last word of the header.
            ''' </summary>
            Public SkeletonJointID As UInteger

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            ''' <summary>
            ''' Calls the base writer first so the name and translucency word precede the joint ID,
            ''' matching ReadHeader.
            ''' </summary>
            Public Overrides Sub WriteHeader(ByVal Stream As Stream)
                MyBase.WriteHeader(Stream)
                Dim BW As New BinaryWriter(Stream)
                BW.Write(Me.SkeletonJointID)
            End Sub

            Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
                MyBase.ReadHeader(Stream, Length)
                Dim BR As New BinaryReader(Stream)
                Me.SkeletonJointID = BR.ReadUInt32()
            End Sub
        End Class

        ''' <summary>
        ''' Header is one Single, read and written with no prefix or count.
        ''' </summary>
        Public Class CompositeDrawableSortOrderChunk
            Inherits Chunk

            Public SortOrder As Single

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As Stream)
                Dim BW As New BinaryWriter(Stream)
                BW.Write(Me.SortOrder)
            End Sub

            Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
                Dim BR As New BinaryReader(Stream)
                Me.SortOrder = BR.ReadSingle()
            End Sub
        End Class
#End Region
#Region "Registered, read as data"
        ' No member of these is read anywhere: each keeps its header as raw bytes.
        Public Class CarCameraDataChunk
            Inherits DataChunk
            ''' <summary>
            ''' Only the constructor is declared; reading and writing are whatever DataChunk
            ''' provides.
            ''' </summary>
            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub
        End Class
        Public Class CompositeDrawableEffectChunk
            Inherits DataChunk
            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub
        End Class
        Public Class CompositeDrawableEffectListChunk
            Inherits DataChunk
            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub
        End Class
        Public Class Data3F00005Chunk
            Inherits DataChunk
            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub
        End Class
        Public Class Data3F00006Chunk
            Inherits DataChunk
            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub
        End Class
        Public Class FrontendStringTextBibleChunk
            Inherits DataChunk
            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub
        End Class
        Public Class Locator2MatrixChunk
            Inherits DataChunk
            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub
        End Class
        ''' <summary>
        ''' Takes ReadHeader and WriteHeader from CompositeDrawableSortOrderChunk, so unlike the
        ''' DataChunk classes around it, its header is parsed into SortOrder.
        ''' </summary>
        Public Class OldScenegraphSortOrderChunk
            Inherits CompositeDrawableSortOrderChunk ' the same header: one Single, read by LoadedScenegraph
            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub
        End Class
        Public Class PhysicsObjectChunk
            Inherits DataChunk
            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub
        End Class
        Public Class PhysicsJointChunk
            Inherits DataChunk
            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub
        End Class
        Public Class PhysicsVectorChunk
            Inherits DataChunk
            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub
        End Class
        Public Class PhysicsInertiaMatrixChunk
            Inherits DataChunk
            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub
        End Class
        Public Class SkeletonJointMirrorMapChunk
            Inherits DataChunk
            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub
        End Class
        Public Class SkeletonJointBonePreserveChunk
            Inherits DataChunk
            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub
        End Class
        Public Class TriggerChunk
            Inherits DataChunk
            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub
        End Class
        Public Class WorldInfoChunk
            Inherits DataChunk
            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub
        End Class
#End Region
    End Class
End Namespace
