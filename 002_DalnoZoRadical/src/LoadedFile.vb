' Holds everything loaded from one file, sorted into typed lists, and turns the file's chunks into
' those objects. LoadChunk dispatches on the chunk identifier, recursing into group chunks, and
' adds each built object to its list under that list's own lock. Lookups elsewhere reach these
' lists through the TryGet functions by exact name. Unloading walks the lists in a fixed order: it
' disposes every texture and any drawable or world object that implements IDisposable, and simply
' removes the rest. Dispose unloads everything.
Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Public Class LoadedFile
        Implements IDisposable

        ' object fields
        Public Pure3DControl As Pure3DControl
        ''' <summary>
        ''' A caller-supplied value stored as given; nothing in this class reads it.
        ''' </summary>
        Public Tag As Object
        Public Path As String
        Public LoadedShaders As New List(Of LoadedShader)
        Public LoadedTextures As New List(Of LoadedTexture)
        ''' <summary>
        ''' Meshes, skins, composites and billboard groups that can be looked up by name. Drawables
        ''' built inside props and world meshes are held by their owners, not here.
        ''' </summary>
        Public LoadedDrawables As New List(Of LoadedDrawable)
        ''' <summary>
        ''' Holds static world meshes, props and world meshes.
        ''' </summary>
        Public LoadedWorld As New List(Of LoadedWorld)
        Public LoadedSkeletons As New List(Of LoadedSkeleton)
        Public LoadedLocators As New List(Of LoadedLocator)
        Public LoadedScenegraphs As New List(Of LoadedScenegraph)

        ' object subs
        Public Sub UnloadChunks(ByVal CheckCallback As Func(Of LoadedChunk, Boolean))

            ' Each list is locked on its own and released before the next, so the method never
            ' holds two of these locks at once.
            SyncLock LoadedDrawables
                Dim LoadedDrawableIndex As Integer
                LoadedDrawableIndex = 0
                Do While LoadedDrawableIndex < LoadedDrawables.Count
                    ' The index moves on only when the item stays. With [A, B, C] and A removed,
                    ' index 0 now holds B, which is tested next.
                    If CheckCallback(LoadedDrawables(LoadedDrawableIndex)) Then
                        ' Dispose is called only when the runtime type implements IDisposable.
                        ' LoadedMesh and LoadedSkin do; LoadedCompositeDrawable and
                        ' LoadedOldBillboardQuadGroup do not.
                        If GetType(IDisposable).IsAssignableFrom(LoadedDrawables(LoadedDrawableIndex).GetType) Then CType(LoadedDrawables(LoadedDrawableIndex), IDisposable).Dispose()
                        LoadedDrawables.RemoveAt(LoadedDrawableIndex)
                    Else
                        LoadedDrawableIndex += 1
                    End If
                Loop
            End SyncLock
            SyncLock LoadedWorld
                Dim LoadedWorldMeshIndex As Integer
                LoadedWorldMeshIndex = 0
                Do While LoadedWorldMeshIndex < LoadedWorld.Count
                    If CheckCallback(LoadedWorld(LoadedWorldMeshIndex)) Then
                        ' Among world objects only LoadedStaticWorldMesh implements IDisposable;
                        ' props and world meshes are removed without a dispose call.
                        If GetType(IDisposable).IsAssignableFrom(LoadedWorld(LoadedWorldMeshIndex).GetType) Then CType(LoadedWorld(LoadedWorldMeshIndex), IDisposable).Dispose()
                        LoadedWorld.RemoveAt(LoadedWorldMeshIndex)
                    Else
                        LoadedWorldMeshIndex += 1
                    End If
                Loop
            End SyncLock
            SyncLock LoadedSkeletons
                Dim LoadedSkeletonIndex As Integer
                LoadedSkeletonIndex = 0
                Do While LoadedSkeletonIndex < LoadedSkeletons.Count
                    If CheckCallback(LoadedSkeletons(LoadedSkeletonIndex)) Then
                        ' Skeletons, shaders, locators and scenegraphs are removed without any
                        ' dispose call.
                        LoadedSkeletons.RemoveAt(LoadedSkeletonIndex)
                    Else
                        LoadedSkeletonIndex += 1
                    End If
                Loop
            End SyncLock
            SyncLock LoadedShaders
                Dim LoadedShaderIndex As Integer
                LoadedShaderIndex = 0
                Do While LoadedShaderIndex < LoadedShaders.Count
                    If CheckCallback(LoadedShaders(LoadedShaderIndex)) Then
                        LoadedShaders.RemoveAt(LoadedShaderIndex)
                    Else
                        LoadedShaderIndex += 1
                    End If
                Loop
            End SyncLock
            SyncLock LoadedTextures
                Dim LoadedTextureIndex As Integer
                LoadedTextureIndex = 0
                Do While LoadedTextureIndex < LoadedTextures.Count
                    If CheckCallback(LoadedTextures(LoadedTextureIndex)) Then
                        ' Every removed texture is disposed, since each one owns a Direct3D
                        ' texture.
                        LoadedTextures(LoadedTextureIndex).Dispose()
                        LoadedTextures.RemoveAt(LoadedTextureIndex)
                    Else
                        LoadedTextureIndex += 1
                    End If
                Loop
            End SyncLock
            SyncLock LoadedLocators
                Dim LoadedLocatorIndex As Integer
                LoadedLocatorIndex = 0
                Do While LoadedLocatorIndex < LoadedLocators.Count
                    If CheckCallback(LoadedLocators(LoadedLocatorIndex)) Then
                        LoadedLocators.RemoveAt(LoadedLocatorIndex)
                    Else
                        LoadedLocatorIndex += 1
                    End If
                Loop
            End SyncLock
            SyncLock LoadedScenegraphs
                Dim LoadedScenegraphIndex As Integer
                LoadedScenegraphIndex = 0
                Do While LoadedScenegraphIndex < LoadedScenegraphs.Count
                    If CheckCallback(LoadedScenegraphs(LoadedScenegraphIndex)) Then
                        LoadedScenegraphs.RemoveAt(LoadedScenegraphIndex)
                    Else
                        LoadedScenegraphIndex += 1
                    End If
                Loop
            End SyncLock
        End Sub

        ''' <summary>
        ''' Unconditional form of the loop above: it applies the same dispose rules in the same list
        ''' order, then clears each list.
        ''' </summary>
        Public Sub UnloadChunks()
            SyncLock LoadedDrawables
                For Each Drawable As LoadedDrawable In LoadedDrawables
                    If GetType(IDisposable).IsAssignableFrom(Drawable.GetType) Then CType(Drawable, IDisposable).Dispose()
                Next
                LoadedDrawables.Clear()
            End SyncLock
            SyncLock LoadedWorld
                For Each WorldMesh As LoadedWorld In LoadedWorld
                    If GetType(IDisposable).IsAssignableFrom(WorldMesh.GetType) Then CType(WorldMesh, IDisposable).Dispose()
                Next
                LoadedWorld.Clear()
            End SyncLock
            SyncLock LoadedSkeletons
                LoadedSkeletons.Clear()
            End SyncLock
            SyncLock LoadedShaders
                LoadedShaders.Clear()
            End SyncLock
            SyncLock LoadedTextures
                For Each Texture As LoadedTexture In LoadedTextures
                    Texture.Dispose()
                Next
                LoadedTextures.Clear()
            End SyncLock
            SyncLock LoadedLocators
                LoadedLocators.Clear()
            End SyncLock
            SyncLock LoadedScenegraphs
                LoadedScenegraphs.Clear()
            End SyncLock
        End Sub

        ''' <summary>
        ''' Linear search by exact name. The first match in load order wins, and Nothing means no
        ''' match. Returning from inside SyncLock releases the lock.
        ''' </summary>
        Public Function TryGetLoadedShader(ByVal Name As String) As LoadedShader
            SyncLock LoadedShaders
                For Each Chunk As LoadedShader In LoadedShaders
                    If Chunk.Name = Name Then Return Chunk
                Next
            End SyncLock
            Return Nothing
        End Function

        Public Function TryGetLoadedTexture(ByVal Name As String) As LoadedTexture
            SyncLock LoadedTextures
                For Each Chunk As LoadedTexture In LoadedTextures
                    If Chunk.Name = Name Then Return Chunk
                Next
            End SyncLock
            Return Nothing
        End Function

        Public Function TryGetLoadedDrawable(ByVal Name As String) As LoadedDrawable
            SyncLock LoadedDrawables
                For Each Chunk As LoadedDrawable In LoadedDrawables
                    If Chunk.Name = Name Then Return Chunk
                Next
            End SyncLock
            Return Nothing
        End Function

        Public Function TryGetLoadedSkeleton(ByVal Name As String) As LoadedSkeleton
            SyncLock LoadedSkeletons
                For Each Chunk As LoadedSkeleton In LoadedSkeletons
                    If Chunk.Name = Name Then Return Chunk
                Next
            End SyncLock
            Return Nothing
        End Function

        Public Function TryGetLoadedLocator(ByVal Name As String) As LoadedLocator
            SyncLock LoadedLocators
                For Each Chunk As LoadedLocator In LoadedLocators
                    If Chunk.Name = Name Then Return Chunk
                Next
            End SyncLock
            Return Nothing
        End Function

        Public Function TryGetLoadedScenegraph(ByVal Name As String) As LoadedScenegraph
            SyncLock LoadedScenegraphs
                For Each Chunk As LoadedScenegraph In LoadedScenegraphs
                    If Chunk.Name = Name Then Return Chunk
                Next
            End SyncLock
            Return Nothing
        End Function

        ''' <summary>
        ''' Builds the loaded object for one chunk and files it in the matching list; identifiers
        ''' with no branch are ignored without a warning. Each object is constructed before its list
        ''' lock is taken, which keeps the locked section to a single Add.
        ''' </summary>
        Public Sub LoadChunk(ByVal Chunk As P3D.Chunk)
            If Chunk._Identifier = P3D.Chunk.Identifier.Texture Then
                Dim TextureChunk As P3D.TextureChunk = Chunk
                ' Top-level chunks get Nothing as parent, so their ToString is just their name.
                Dim NewTexture As New LoadedTexture(Me, Nothing, TextureChunk)
                SyncLock LoadedTextures
                    LoadedTextures.Add(NewTexture)
                End SyncLock
            ElseIf Chunk._Identifier = P3D.Chunk.Identifier.TextureGroup Then
                Dim TextureGroupChunk As P3D.TextureGroupChunk = Chunk
                ' A texture group contributes only its texture children, and each is loaded as if
                ' it stood at top level.
                For Each TextureChunk As P3D.TextureChunk In TextureGroupChunk.GetChildrenOfType(Of P3D.TextureChunk)(P3D.Chunk.Identifier.Texture, Nothing)
                    LoadChunk(TextureChunk)
                Next
            ElseIf Chunk._Identifier = P3D.Chunk.Identifier.Shader Then
                Dim ShaderChunk As P3D.ShaderChunk = Chunk
                Dim NewShader As New LoadedShader(Me, Nothing, ShaderChunk)
                SyncLock LoadedShaders
                    LoadedShaders.Add(NewShader)
                End SyncLock
            ElseIf Chunk._Identifier = P3D.Chunk.Identifier.Mesh Then
                Dim MeshChunk As P3D.MeshChunk = Chunk
                ' The mesh builds its vertex buffers on the control's device during construction,
                ' so the device must exist before files are loaded.
                Dim NewMesh As New LoadedMesh(Me, Nothing, MeshChunk)
                SyncLock LoadedDrawables
                    LoadedDrawables.Add(NewMesh)
                End SyncLock
            ElseIf Chunk._Identifier = P3D.Chunk.Identifier.Skin Then
                Dim SkinChunk As P3D.SkinChunk = Chunk
                Dim NewSkin As New LoadedSkin(Me, Nothing, SkinChunk)
                SyncLock LoadedDrawables
                    LoadedDrawables.Add(NewSkin)
                End SyncLock
            ElseIf Chunk._Identifier = P3D.Chunk.Identifier.StaticWorldMesh Then
                ' Static world meshes and world props go to LoadedWorld rather than
                ' LoadedDrawables, so GetLoadedDrawable cannot find them by name.
                Dim StaticWorldMeshChunk As P3D.WorldChunk = Chunk
                Dim NewStaticWorldMesh As New LoadedStaticWorldMesh(Me, Nothing, StaticWorldMeshChunk)
                SyncLock LoadedWorld
                    LoadedWorld.Add(NewStaticWorldMesh)
                End SyncLock
            ElseIf Chunk._Identifier = P3D.Chunk.Identifier.CompositeDrawable Then
                Dim CompositeDrawableChunk As P3D.CompositeDrawableChunk = Chunk
                ' A top-level composite resolves its parts while it is being constructed, so the
                ' meshes it names must already be loaded.
                Dim NewCompositeDrawable As New LoadedCompositeDrawable(Me, Nothing, CompositeDrawableChunk)
                SyncLock LoadedDrawables
                    LoadedDrawables.Add(NewCompositeDrawable)
                End SyncLock
            ElseIf Chunk._Identifier = P3D.Chunk.Identifier.OldBillboardQuadGroup Then
                Dim OldBillboardQuadGroupChunk As P3D.OldBillboardQuadGroupChunk = Chunk
                Dim NewOldBillboardQuadGroup As New LoadedOldBillboardQuadGroup(Me, Nothing, OldBillboardQuadGroupChunk)
                SyncLock LoadedDrawables
                    LoadedDrawables.Add(NewOldBillboardQuadGroup)
                End SyncLock
            ElseIf Chunk._Identifier = P3D.Chunk.Identifier.Skeleton Then
                Dim SkeletonChunk As P3D.SkeletonChunk = Chunk
                ' A skeleton computes its joints' absolute matrices during construction, so it is
                ' usable as soon as it is added.
                Dim NewSkeleton As New LoadedSkeleton(Me, Nothing, SkeletonChunk)
                SyncLock LoadedSkeletons
                    LoadedSkeletons.Add(NewSkeleton)
                End SyncLock
            ElseIf Chunk._Identifier = P3D.Chunk.Identifier.HitAndRunLocator Then
                Dim LocatorChunk As P3D.HitAndRunLocatorChunk = Chunk
                Dim NewLocator As LoadedLocator
                ' Locator type 5 gets the subclass that also reads the chunk's data as a string.
                ' Every other type keeps only name and position.
                If LocatorChunk.LocatorType = 5 Then
                    NewLocator = New LoadedLoaderLocator(Me, Nothing, LocatorChunk)
                Else
                    NewLocator = New LoadedLocator(Me, Nothing, LocatorChunk)
                End If
                SyncLock LoadedLocators
                    LoadedLocators.Add(NewLocator)
                End SyncLock
            ElseIf Chunk._Identifier = P3D.Chunk.Identifier.WorldSky Then
                ' Every child of the sky chunk is dispatched through this method, so whatever
                ' types the children are, they land in the same lists as top-level chunks.
                For Each SubChunk As P3D.Chunk In Chunk.Children
                    LoadChunk(SubChunk)
                Next
            ElseIf Chunk._Identifier = P3D.Chunk.Identifier.Scenegraph Then
                ' Scenegraphs resolve their drawables while they are constructed. A leaf whose
                ' drawable is not yet loaded is dropped with a warning.
                Dim ScenegraphChunk As P3D.NamedDataChunk = Chunk
                Dim NewScenegraph As New LoadedScenegraph(Me, Nothing, ScenegraphChunk)
                SyncLock LoadedScenegraphs
                    LoadedScenegraphs.Add(NewScenegraph)
                End SyncLock
            ElseIf Chunk._Identifier = P3D.Chunk.Identifier.BreakableWorldProp OrElse Chunk._Identifier = P3D.Chunk.Identifier.StaticWorldProp Then
                Dim PropChunk As P3D.WorldChunk = Chunk
                ' Static and breakable props both take their single mesh child; the identifier
                ' only decides the Type recorded on the prop.
                Dim MeshChunk As P3D.MeshChunk = PropChunk.GetChildOfType(Of P3D.MeshChunk)(P3D.Chunk.Identifier.Mesh, Nothing)
                Dim MeshProp As New LoadedProp(Me, Nothing, PropChunk, If(Chunk._Identifier = P3D.Chunk.Identifier.BreakableWorldProp, LoadedProp.Type.Breakable, LoadedProp.Type.Static), MeshChunk)
                SyncLock LoadedWorld
                    LoadedWorld.Add(MeshProp)
                End SyncLock
            ElseIf Chunk._Identifier = P3D.Chunk.Identifier.BreakableWorldProp2 Then

                Dim PropChunk As P3D.WorldChunk = Chunk
                Dim CompositeDrawableChunk As P3D.CompositeDrawableChunk

                ' load prop body
                Dim BreakableDrawableMeshListSurrogateChunk As P3D.Chunk = PropChunk.GetChildOfType(Of P3D.Chunk)(CType(&H3F00010, P3D.Chunk.Identifier), Nothing)
                If BreakableDrawableMeshListSurrogateChunk IsNot Nothing Then
                    ' The loop variable is the Chunk parameter itself, so from here on Chunk no
                    ' longer names the prop, and the code below uses PropChunk. Non-composite
                    ' children are loaded first so that the composite's props and skins, built
                    ' next, can find their meshes by name.
                    For Each Chunk In BreakableDrawableMeshListSurrogateChunk.Children ' these could be static world meshes or meshes
                        If Chunk._Identifier <> P3D.Chunk.Identifier.CompositeDrawable Then LoadChunk(Chunk)
                    Next
                    CompositeDrawableChunk = BreakableDrawableMeshListSurrogateChunk.GetChildOfType(Of P3D.CompositeDrawableChunk)(P3D.Chunk.Identifier.CompositeDrawable, Nothing)
                Else
                    Dim BreakableDrawableMeshListSurrogate2Chunk As P3D.Chunk = PropChunk.GetChildOfType(Of P3D.Chunk)(CType(&H3F0000F, P3D.Chunk.Identifier), Nothing)
                    For Each Chunk In BreakableDrawableMeshListSurrogate2Chunk.Children ' these could be breakable world meshes or meshes
                        If Chunk._Identifier <> P3D.Chunk.Identifier.CompositeDrawable Then LoadChunk(Chunk)
                    Next
                    CompositeDrawableChunk = BreakableDrawableMeshListSurrogate2Chunk.GetChildOfType(Of P3D.CompositeDrawableChunk)(P3D.Chunk.Identifier.CompositeDrawable, Nothing)
                End If

                ' The composite is built inside the prop, with the prop as parent, and is not
                ' added to LoadedDrawables.
                Dim BreakablePropMesh As New LoadedProp(Me, Nothing, PropChunk, LoadedProp.Type.Breakable2, CompositeDrawableChunk)
                SyncLock LoadedWorld
                    LoadedWorld.Add(BreakablePropMesh)
                End SyncLock

            ElseIf Chunk._Identifier = P3D.Chunk.Identifier.WorldMesh Then
                Dim WorldMeshChunk As P3D.WorldChunk = Chunk
                For Each Chunk In WorldMeshChunk.Children
                    ' Children other than the composite are loaded before LoadedWorldMesh builds
                    ' it, so its parts can find their meshes by name.
                    If Chunk._Identifier <> P3D.Chunk.Identifier.CompositeDrawable Then LoadChunk(Chunk)
                Next
                Dim LoadedWorldMesh As New LoadedWorldMesh(Me, Nothing, WorldMeshChunk)
                SyncLock LoadedWorld
                    LoadedWorld.Add(LoadedWorldMesh)
                End SyncLock
            End If
        End Sub

        ' object constructors
        Public Sub New(ByVal Pure3DControl As Pure3DControl, ByVal Tag As Object, ByVal Path As String)
            ' The constructor only stores references. Chunks arrive later through LoadChunk, which
            ' LoadFile calls for each top-level child.
            MyBase.New()
            Me.Pure3DControl = Pure3DControl
            Me.Tag = Tag
            Me.Path = Path
        End Sub

#Region " IDisposable Support "
        ''' <summary>
        ''' Set after the first Dispose call, so later calls do nothing.
        ''' </summary>
        Private disposedValue As Boolean = False        ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' UnloadChunks runs only on the disposing path.
                    UnloadChunks()
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class
End Class
End Namespace
