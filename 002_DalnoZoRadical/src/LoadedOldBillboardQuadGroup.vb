' Loads a billboard quad group: a shared shader, depth-test, depth-write and fog flags, and a list
' of quads. Each quad holds its placement, corner UVs, size, colour and display settings. Render
' hands the caller's matrix to every quad in turn, and each quad reports its translation as its
' centre. A shader that cannot be found is warned about and left as Nothing; an unknown billboard
' mode is warned about but kept.
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX

Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Public Class LoadedOldBillboardQuadGroup
        Inherits LoadedDrawable

        ' object fields
        Public Shader As LoadedShader
        ''' <summary>
        ''' Non-zero chunk values become True.
        ''' </summary>
        Public ZTest, ZWrite, Fog As Boolean
        Public Quads As New List(Of OldBillboardQuad)

        Public Overrides Sub Render(ByVal Matrix As Matrix, ByVal ViewPoint As ViewPoint, ByVal ZBufferWriteEnable As Boolean)
            For Each Quad As OldBillboardQuad In Quads
                Quad.Render(Matrix, ViewPoint, ZBufferWriteEnable)
            Next
        End Sub

        Public Sub New(ByVal LoadedFile As LoadedFile, ByVal Parent As LoadedChunk, ByVal OldBillboardQuadGroupChunk As P3D.OldBillboardQuadGroupChunk)
            MyBase.New(LoadedFile, Parent, OldBillboardQuadGroupChunk.Name)

            ' shader
            Try
                ' GetLoadedShader throws when no file has the name, and the Catch below handles
                ' that.
                Shader = LoadedFile.Pure3DControl.GetLoadedShader(OldBillboardQuadGroupChunk.Shader)
            Catch ex As Exception
                LoadedFile.Pure3DControl.OnWarning(Me, ex.Message)
                Shader = Nothing
            End Try

            ' insert remaining data
            ZTest = (OldBillboardQuadGroupChunk.ZTest <> 0)
            ZWrite = (OldBillboardQuadGroupChunk.ZWrite <> 0)
            Fog = (OldBillboardQuadGroupChunk.Fog <> 0)

            ' load old billboard quads
            For Each OldBillboardQuadChunk As P3D.OldBillboardQuadChunk In OldBillboardQuadGroupChunk.GetChildrenOfType(Of P3D.OldBillboardQuadChunk)(P3D.Chunk.Identifier.OldBillboardQuad, Nothing)
                ' Quads are kept in chunk order, which is also the order in which Render visits
                ' them.
                Quads.Add(New OldBillboardQuad(Me, OldBillboardQuadChunk))
            Next

        End Sub

        Public Overrides Function GetCentre() As Microsoft.DirectX.Vector3
            ' The group reports its local origin as its centre.
            Return New Microsoft.DirectX.Vector3(0, 0, 0)
        End Function

        Public Class OldBillboardQuad
            Inherits LoadedNamedChunk
            Implements IRenderable

            Public OldBillboardQuadGroup As LoadedOldBillboardQuadGroup
            ''' <summary>
            ''' Kept as the raw string from the chunk and checked against the known modes in the
            ''' constructor.
            ''' </summary>
            Public BillboardMode As String
            Public Translation As Vector3
            Public Colour As Drawing.Color
            ''' <summary>
            ''' Texture coordinates for the four corners, as stored in the chunk.
            ''' </summary>
            Public Uv0, Uv1, Uv2, Uv3 As Vector2
            Public Width, Height As Single
            Public Rotation As Quaternion
            Public CutOffMode As String
            Public SourceRange, EdgeRange As Single

            Public Function GetCentre() As Microsoft.DirectX.Vector3 Implements IRenderable.GetCentre
                ' Translation is in the group's space and is not transformed by any matrix.
                Return Translation
            End Function

            Public Sub Render(ByVal Matrix As Matrix, ByVal ViewPoint As ViewPoint, ByVal ZBufferWriteEnable As Boolean) Implements IRenderable.Render
            End Sub

            Public Sub New(ByVal OldBillboardQuadGroup As LoadedOldBillboardQuadGroup, ByVal OldBillboardQuadChunk As P3D.OldBillboardQuadChunk)
                ' The quad takes the group's name, so ToString shows the group name twice, as
                ' group\group.
                MyBase.New(OldBillboardQuadGroup.LoadedFile, OldBillboardQuadGroup, OldBillboardQuadGroup.Name)

                ' keep references to parent
                Me.OldBillboardQuadGroup = OldBillboardQuadGroup

                ' billboard mode
                Me.BillboardMode = OldBillboardQuadChunk.BillboardMode
                ' Four mode strings are accepted as they are; any other is warned about but still
                ' stored.
                Select Case BillboardMode
                    Case "AAX"
                    Case "YAX"
                    Case "LYAX"
                    Case "NOAX"
                    Case Else
                        OldBillboardQuadGroup.LoadedFile.Pure3DControl.OnWarning(Me, "Unrecognised billboard mode """ + BillboardMode + """.")
                End Select

                ' insert remaining data
                Me.Translation = OldBillboardQuadChunk.Translation
                Me.Colour = OldBillboardQuadChunk.Colour
                Me.Uv0 = OldBillboardQuadChunk.Uv0
                Me.Uv1 = OldBillboardQuadChunk.Uv1
                Me.Uv2 = OldBillboardQuadChunk.Uv2
                Me.Uv3 = OldBillboardQuadChunk.Uv3
                Me.Width = OldBillboardQuadChunk.Width
                Me.Height = OldBillboardQuadChunk.Height

                ' display info
                Dim OldBillboardDisplayInfoChunk As P3D.OldBillboardDisplayInfoChunk = OldBillboardQuadChunk.GetChildOfType(Of P3D.OldBillboardDisplayInfoChunk)(P3D.Chunk.Identifier.OldBillboardDisplayInfo, Nothing)
                Me.Rotation = OldBillboardDisplayInfoChunk.Rotation
                Me.CutOffMode = OldBillboardDisplayInfoChunk.CutOffMode
                Me.SourceRange = OldBillboardDisplayInfoChunk.SourceRange
                Me.EdgeRange = OldBillboardDisplayInfoChunk.EdgeRange

            End Sub

        End Class

    End Class
End Class
End Namespace
