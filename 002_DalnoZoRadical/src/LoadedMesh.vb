' Turns a mesh chunk into primitive groups, each with its own Direct3D vertex buffer and shader,
' plus a bounding sphere. Render first moves the sphere by the given matrix and tests it against
' the current camera frustum, skipping the whole mesh when it is outside. Otherwise every group
' sets device state from its shader and draws. Disposing the mesh releases each group's vertex
' buffer.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Public Class LoadedMesh
        Inherits LoadedDrawable
        Implements IDisposable

        ' object fields
        Public OldPrimGroups As New List(Of OldPrimGroup)
        ''' <summary>
        ''' Bounding-sphere centre in the mesh's own space. Render transforms it before the frustum
        ''' test; GetCentre returns it as stored.
        ''' </summary>
        Public Centre As Vector3
        Public Radius As Single

        ' object subs
        Public Overrides Sub Render(ByVal Matrix As Matrix, ByVal ViewPoint As ViewPoint, ByVal ZBufferWriteEnable As Boolean)
            ' Only the centre is transformed; the radius is used unscaled.
            If Not ViewPoint.Camera.Frustum.ContainsSphere(Vector3.TransformCoordinate(Centre, Matrix), Radius) Then Exit Sub
            For Each PrimGroup As OldPrimGroup In OldPrimGroups
                ' Groups draw in chunk order with the same matrix and depth-write flag.
                PrimGroup.Render(Matrix, ViewPoint, ZBufferWriteEnable)
            Next
        End Sub

        Public Sub New(ByVal LoadedFile As LoadedFile, ByVal Parent As LoadedChunk, ByVal MeshChunk As P3D.MeshChunk)
            MyBase.New(LoadedFile, Parent, MeshChunk.Name)
            For Each OldPrimGroupChunk As P3D.OldPrimGroupChunk In MeshChunk.GetOldPrimGroups()
                OldPrimGroups.Add(New OldPrimGroup(Me, OldPrimGroupChunk))
            Next
            Dim BoundingSphereChunk As P3D.BoundingSphereChunk = MeshChunk.GetChildOfType(Of P3D.BoundingSphereChunk)(P3D.Chunk.Identifier.BSphere, Nothing)
            Centre = BoundingSphereChunk.Centre
            Radius = BoundingSphereChunk.Radius
        End Sub

#Region " IDisposable Support "
        Private disposedValue As Boolean        ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' Each group owns a vertex buffer, so disposing the mesh disposes them all,
                    ' and LoadedSkin inherits this.
                    For Each PrimGroup As OldPrimGroup In OldPrimGroups
                        PrimGroup.Dispose()
                    Next
                End If
            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        Public Overrides Function GetCentre() As Microsoft.DirectX.Vector3
            ' Returned untransformed, in mesh space.
            Return Centre
        End Function

        Partial Public Class OldPrimGroup
            Inherits LoadedChunk
            Implements IDisposable
            Implements IRenderable

            ' object fields
            Public Mesh As LoadedMesh
            Public PrimitiveCount As Integer
            Public VertexBuffer As VertexBuffer
            Public StartVertices() As Vertex
            ''' <summary>
            ''' The exact contents of the vertex buffer. To change the drawn geometry, edit this
            ''' array and call SetVertices.
            ''' </summary>
            Public Vertices() As Vertex
            Public Indices() As UInteger
            Public Weights() As Vector3
            Public MatrixPalette() As UInteger
            Public MatrixList() As Drawing.Color
            Public PrimitiveType As PrimitiveType
            Public Shader As LoadedShader

            ' object constructors
            Public Sub New(ByVal Mesh As LoadedMesh, ByVal OldPrimGroupChunk As P3D.OldPrimGroupChunk)
                MyBase.New(Mesh.LoadedFile, Mesh)
                Me.Mesh = Mesh

                ' shader
                Try
                    ' As in the billboard groups, a missing shader is warned about and the group
                    ' draws without one.
                    Shader = LoadedFile.Pure3DControl.GetLoadedShader(OldPrimGroupChunk.ShaderName)
                Catch ex As Exception
                    LoadedFile.Pure3DControl.OnWarning(Me, ex.Message)
                    Shader = Nothing
                End Try

                ' stored vertices, one per position; white where the group has no colours
                Dim Positions As Vector3() = OldPrimGroupChunk.GetPositionList.Positions
                Dim NormalList As P3D.NormalListChunk = OldPrimGroupChunk.GetNormalList
                Dim UVList As P3D.UVListChunk = OldPrimGroupChunk.GetUVList
                Dim ColourList As P3D.ColourListChunk = OldPrimGroupChunk.GetColourList
                ' Normals, UVs and colours are indexed by position index, so each list that is
                ' present must have at least as many entries as there are positions.
                ReDim StartVertices(Positions.Length - 1)
                For i As Integer = 0 To Positions.Length - 1
                    StartVertices(i).Position = Positions(i)
                    If NormalList IsNot Nothing Then StartVertices(i).Normal = NormalList.Normals(i)
                    If UVList IsNot Nothing Then StartVertices(i).UV = UVList.UVs(i)
                    ' ToArgb packs the colour into the Integer layout that the declaration's Color
                    ' element reads.
                    StartVertices(i).Colour = If(ColourList IsNot Nothing, ColourList.Colours(i), Drawing.Color.White).ToArgb
                Next

                ' indices, weights and matrices, Nothing where the group has none
                If OldPrimGroupChunk.GetIndexList IsNot Nothing Then Indices = OldPrimGroupChunk.GetIndexList.Indices
                If OldPrimGroupChunk.GetWeightList IsNot Nothing Then Weights = OldPrimGroupChunk.GetWeightList.Weights
                If OldPrimGroupChunk.GetMatrixPalette IsNot Nothing Then MatrixPalette = OldPrimGroupChunk.GetMatrixPalette.Matrices
                If OldPrimGroupChunk.GetMatrixList IsNot Nothing Then MatrixList = OldPrimGroupChunk.GetMatrixList.Matrices

                ' The buffer is drawn from vertex 0 without indices, so the stored vertices are
                ' expanded through the index list.
                If Indices IsNot Nothing Then
                    ReDim Vertices(Indices.Length - 1)
                    For i As Integer = 0 To Indices.Length - 1
                        ' Example: four stored vertices and indices 0, 1, 2, 2, 1, 3 give six
                        ' vertices, which as a triangle list draw two triangles sharing an edge.
                        Vertices(i) = StartVertices(Indices(i))
                    Next
                Else
                    ' Clone copies the structure values, so later edits to Vertices leave
                    ' StartVertices unchanged.
                    Vertices = CType(StartVertices.Clone, Vertex())
                End If

                Select Case OldPrimGroupChunk.PrimitiveType
                    Case 0
                        PrimitiveType = Direct3D.PrimitiveType.TriangleList
                        ' Counts follow the topology. Nine vertices make 3 listed triangles, a
                        ' strip of 9 makes 7 triangles, a line list of 9 makes 4 lines, and a line
                        ' strip of 9 makes 8 lines.
                        PrimitiveCount = Vertices.Length \ 3
                    Case 1
                        PrimitiveType = Direct3D.PrimitiveType.TriangleStrip
                        PrimitiveCount = Vertices.Length - 2
                    Case 2
                        PrimitiveType = Direct3D.PrimitiveType.LineList
                        PrimitiveCount = Vertices.Length \ 2
                    Case 3
                        PrimitiveType = Direct3D.PrimitiveType.LineStrip
                        PrimitiveCount = Vertices.Length - 1
                    Case Else
                        ' An unknown type is warned about and leaves PrimitiveCount at 0.
                        LoadedFile.Pure3DControl.OnWarning(Me, "Unrecognised primitive type """ + OldPrimGroupChunk.PrimitiveType.ToString + """.")
                End Select

                ' In the managed pool Direct3D keeps a system-memory copy and restores the buffer
                ' after a device reset without this code reloading it. There is one slot per
                ' expanded vertex.
                VertexBuffer = New VertexBuffer(GetType(Vertex), Vertices.Length, LoadedFile.Pure3DControl.D3DDevice, Usage.WriteOnly, VertexFormats.None, Pool.Managed)
                SetVertices()
            End Sub

            ' object subs
            Public Sub SetVertices()
                ' Overwrites the whole buffer from offset 0 with the current Vertices array.
                VertexBuffer.SetData(Vertices, 0, LockFlags.None)
            End Sub

#Region " IDisposable Support "
            Private disposedValue As Boolean        ' To detect redundant calls

            ' IDisposable
            Protected Overridable Sub Dispose(ByVal disposing As Boolean)
                If Not Me.disposedValue Then
                    If disposing Then
                        ' Releases the Direct3D buffer; the group must not be rendered after this.
                        VertexBuffer.Dispose()
                    End If
                End If
                Me.disposedValue = True
            End Sub

            Public Sub Dispose() Implements IDisposable.Dispose
                Dispose(True)
                GC.SuppressFinalize(Me)
            End Sub
#End Region

            Public Sub Render(ByVal Matrix As Matrix, ByVal ViewPoint As ViewPoint, ByVal ZBufferWriteEnable As Boolean) Implements IRenderable.Render
                ' Device state is set per group from its shader. A group whose shader was not
                ' found gets the flat fallback colour from SetStates.
                Mesh.LoadedFile.Pure3DControl.SetStates(Shader, Drawing.Color.White)
                ' The declaration is created in OnDeviceReset, and its offsets match the Vertex
                ' structure below.
                Mesh.LoadedFile.Pure3DControl.D3DDevice.VertexDeclaration = LoadedFile.Pure3DControl.OldPrimGroupVertexDeclaration
                Mesh.LoadedFile.Pure3DControl.D3DDevice.SetStreamSource(0, VertexBuffer, 0)
                LoadedFile.Pure3DControl.D3DDevice.Transform.World = Matrix
                ' Depth testing is always on; only depth writes follow the caller, and the sky
                ' pass turns them off.
                Mesh.LoadedFile.Pure3DControl.D3DDevice.RenderState.ZBufferWriteEnable = ZBufferWriteEnable
                Mesh.LoadedFile.Pure3DControl.D3DDevice.RenderState.ZBufferEnable = True
                Mesh.LoadedFile.Pure3DControl.D3DDevice.DrawPrimitives(PrimitiveType, 0, PrimitiveCount)
            End Sub

            Public Function GetCentre() As Microsoft.DirectX.Vector3 Implements IRenderable.GetCentre
                Return New Microsoft.DirectX.Vector3(0, 0, 0)
            End Function

            ''' <summary>
            ''' Field order and sizes fix the buffer layout: position at 0 (12 bytes), normal at 12
            ''' (12 bytes), colour at 24 (4 bytes) and UV at 28 (8 bytes), for 32 bytes per vertex,
            ''' matching OldPrimGroupVertexDeclaration. Reordering the fields breaks that match.
            ''' </summary>
            Public Structure Vertex
                Public Position As Vector3
                Public Normal As Vector3
                Public Colour As Integer
                Public UV As Vector2
            End Structure

        End Class

    End Class
End Class
End Namespace
