' Builds two static lookup tables for the P3D class, both keyed by chunk identifier: one picks the
' .NET type that represents a chunk, the other gives a readable name for it. The shared
' constructor fills both tables once, types first and then names, before any shared member of P3D
' is first used. Lookups do not fail on an unregistered identifier: GetChunkType falls back to the
' DataChunk type and GetTypeName to the string "Data". The two tables are independent, so an
' identifier can have a type without a name, or a name without a type.
Namespace DalnoZo.Radical
    Partial Public NotInheritable Class P3D

#Region "Types"

        ''' <summary>
        ''' Maps each registered identifier to the chunk class that represents it. Keys are unique
        ''' because SetChunkType stores them with Add, but values repeat: StaticWorldMesh,
        ''' WorldMesh, BreakableWorldProp, StaticWorldProp and BreakableWorldProp2 all map to
        ''' WorldChunk, and many identifiers map to NamedDataChunk.
        ''' </summary>
        Private Shared ChunkTypes As New Dictionary(Of P3D.Chunk.Identifier, Type)

        ''' <summary>
        ''' Readable names for identifiers, filled by SetTypeName. An identifier missing here is
        ''' reported as "Data" by GetTypeName.
        ''' </summary>
        Private Shared ChunkTypeNames As New Dictionary(Of P3D.Chunk.Identifier, String)

        ''' <summary>
        ''' Type that GetChunkType returns for any identifier not in ChunkTypes. It stays Nothing
        ''' until the last step of SetDefaultChunkTypes assigns DataChunk.
        ''' </summary>
        Private Shared ChunkUnknownType As Type = Nothing

        ''' <summary>
        ''' Registers the built-in identifier-to-class pairs. Each identifier may appear at most
        ''' once, because SetChunkType uses Dictionary.Add. A repeated identifier throws
        ''' ArgumentException inside the shared constructor, and every later access to P3D then
        ''' raises TypeInitializationException. To change the class for an identifier, edit its
        ''' existing line instead of adding a second one.
        ''' </summary>
        Private Shared Sub SetDefaultChunkTypes()
            ' Lookups go by key, so the order of these calls does not matter; only uniqueness
            ' does. ChunkUnknownType is still Nothing while these calls run, but this method does
            ' not read it.
            SetChunkType(P3D.Chunk.Identifier.ImageData, GetType(P3D.ImageDataChunk))
            SetChunkType(P3D.Chunk.Identifier.Image, GetType(P3D.ImageChunk))
            SetChunkType(P3D.Chunk.Identifier.Texture, GetType(P3D.TextureChunk))
            SetChunkType(P3D.Chunk.Identifier.TextureGroup, GetType(P3D.TextureGroupChunk))
            SetChunkType(P3D.Chunk.Identifier.Sprite, GetType(P3D.SpriteChunk))
            SetChunkType(P3D.Chunk.Identifier.TextureFont, GetType(P3D.TextureFontChunk))
            SetChunkType(P3D.Chunk.Identifier.TextureGlyphList, GetType(P3D.TextureGlyphListChunk))
            SetChunkType(P3D.Chunk.Identifier.Shader, GetType(P3D.ShaderChunk))
            SetChunkType(P3D.Chunk.Identifier.ShaderTextureParam, GetType(P3D.ShaderTextureParamChunk))
            SetChunkType(P3D.Chunk.Identifier.ShaderIntParam, GetType(P3D.ShaderIntParamChunk))
            SetChunkType(P3D.Chunk.Identifier.ShaderFloatParam, GetType(P3D.ShaderFloatParamChunk))
            SetChunkType(P3D.Chunk.Identifier.ShaderColourParam, GetType(P3D.ShaderColourParamChunk))
            ' StaticWorldMesh is the first of five identifiers that share WorldChunk. The other
            ' four are registered further down.
            SetChunkType(P3D.Chunk.Identifier.StaticWorldMesh, GetType(P3D.WorldChunk))
            SetChunkType(P3D.Chunk.Identifier.Mesh, GetType(P3D.MeshChunk))
            SetChunkType(P3D.Chunk.Identifier.Skin, GetType(P3D.SkinChunk))
            SetChunkType(P3D.Chunk.Identifier.PrimGroup, GetType(P3D.PrimGroupChunk))
            SetChunkType(P3D.Chunk.Identifier.OldPrimGroup, GetType(P3D.OldPrimGroupChunk))
            SetChunkType(P3D.Chunk.Identifier.VertexShader, GetType(P3D.VertexShaderChunk))
            SetChunkType(P3D.Chunk.Identifier.PositionList, GetType(P3D.PositionListChunk))
            SetChunkType(P3D.Chunk.Identifier.UVList, GetType(P3D.UVListChunk))
            SetChunkType(P3D.Chunk.Identifier.ColourList, GetType(P3D.ColourListChunk))
            SetChunkType(P3D.Chunk.Identifier.IndexList, GetType(P3D.IndexListChunk))
            SetChunkType(P3D.Chunk.Identifier.NormalList, GetType(P3D.NormalListChunk))
            SetChunkType(P3D.Chunk.Identifier.MatrixList, GetType(P3D.MatrixListChunk))
            SetChunkType(P3D.Chunk.Identifier.MatrixPalette, GetType(P3D.MatrixPaletteChunk))
            SetChunkType(P3D.Chunk.Identifier.WeightList, GetType(P3D.WeightListChunk))
            SetChunkType(P3D.Chunk.Identifier.HitAndRunLocator, GetType(P3D.HitAndRunLocatorChunk))
            SetChunkType(P3D.Chunk.Identifier.Trigger, GetType(P3D.TriggerChunk))
            SetChunkType(P3D.Chunk.Identifier.Locator2Matrix, GetType(P3D.Locator2MatrixChunk))
            SetChunkType(P3D.Chunk.Identifier.GroundCollision, GetType(P3D.GroundCollisionChunk))
            SetChunkType(P3D.Chunk.Identifier.WallCollision, GetType(P3D.WallCollisionChunk))
            SetChunkType(P3D.Chunk.Identifier.WallCollisionContainer, GetType(P3D.WallCollisionContainerChunk))
            SetChunkType(P3D.Chunk.Identifier.CollisionObject, GetType(P3D.CollisionObjectChunk))
            SetChunkType(P3D.Chunk.Identifier.CollisionVolumeOwner, GetType(P3D.CollisionVolumeOwnerChunk))
            SetChunkType(P3D.Chunk.Identifier.CollisionVolumeOwnerName, GetType(P3D.CollisionVolumeOwnerNameChunk))
            SetChunkType(P3D.Chunk.Identifier.CollisionVolume, GetType(P3D.CollisionVolumeChunk))
            SetChunkType(P3D.Chunk.Identifier.CollisionOBB, GetType(P3D.CollisionOBBChunk))
            SetChunkType(P3D.Chunk.Identifier.CollisionCylinder, GetType(P3D.CollisionCylinderChunk))
            SetChunkType(P3D.Chunk.Identifier.CollisionVector, GetType(P3D.CollisionVectorChunk))
            SetChunkType(P3D.Chunk.Identifier.CollisionObjectAttribute, GetType(P3D.CollisionObjectAttributeChunk))
            ' These three identifiers are written as raw numbers converted to the enum. CType
            ' accepts any Integer value for an enum type, so the key works whether or not the enum
            ' declares a member for it.
            SetChunkType(CType(&H3000004, Chunk.Identifier), GetType(P3D.NamedDataChunk))
            SetChunkType(CType(&H3000009, Chunk.Identifier), GetType(P3D.NamedDataChunk))
            SetChunkType(CType(&H3000002, Chunk.Identifier), GetType(P3D.NamedDataChunk))
            ' From here on, several unrelated chunk kinds map to the one NamedDataChunk class. The
            ' class alone does not tell them apart; in both tables the identifier is what
            ' distinguishes them.
            SetChunkType(P3D.Chunk.Identifier.WorldSky, GetType(P3D.NamedDataChunk))
            SetChunkType(P3D.Chunk.Identifier.Light, GetType(P3D.NamedDataChunk))
            SetChunkType(P3D.Chunk.Identifier.WorldMesh, GetType(P3D.WorldChunk))
            SetChunkType(P3D.Chunk.Identifier.ExportInfo, GetType(P3D.NamedDataChunk))
            SetChunkType(P3D.Chunk.Identifier.DynamicMesh, GetType(P3D.NamedDataChunk))
            SetChunkType(P3D.Chunk.Identifier.StaticMeshCollision, GetType(P3D.NamedDataChunk))
            SetChunkType(P3D.Chunk.Identifier.UnknownPropInstanceList, GetType(P3D.NamedDataChunk))
            ' Most frontend identifiers get their own classes. FrontendPure3DObject and
            ' FrontendPure3DResource, further down, are the only frontend ones mapped to
            ' NamedDataChunk.
            SetChunkType(P3D.Chunk.Identifier.FrontendImageResource, GetType(P3D.FrontendImageResourceChunk))
            SetChunkType(P3D.Chunk.Identifier.FrontendLayer, GetType(P3D.FrontendLayerChunk))
            SetChunkType(P3D.Chunk.Identifier.FrontendPage, GetType(P3D.FrontendPageChunk))
            SetChunkType(P3D.Chunk.Identifier.FrontendPolygon, GetType(P3D.FrontendPolygonChunk))
            SetChunkType(P3D.Chunk.Identifier.FrontendProject, GetType(P3D.FrontendProjectChunk))
            SetChunkType(P3D.Chunk.Identifier.FrontendPure3DObject, GetType(P3D.NamedDataChunk))
            SetChunkType(P3D.Chunk.Identifier.FrontendPure3DResource, GetType(P3D.NamedDataChunk))
            SetChunkType(P3D.Chunk.Identifier.FrontendScreen, GetType(P3D.FrontendScreenChunk))
            SetChunkType(P3D.Chunk.Identifier.FrontendTextBible, GetType(P3D.FrontendTextBibleChunk))
            SetChunkType(P3D.Chunk.Identifier.FrontendLanguage, GetType(P3D.FrontendLanguageChunk))
            SetChunkType(P3D.Chunk.Identifier.FrontendTextBibleResource, GetType(P3D.FrontendTextBibleResourceChunk))
            SetChunkType(P3D.Chunk.Identifier.FrontendTextStyleResource, GetType(P3D.FrontendTextStyleResourceChunk))
            SetChunkType(P3D.Chunk.Identifier.FrontendGroup, GetType(P3D.FrontendGroupChunk))
            SetChunkType(P3D.Chunk.Identifier.FrontendMultiText, GetType(P3D.FrontendMultiTextChunk))
            SetChunkType(P3D.Chunk.Identifier.FrontendMultiSprite, GetType(P3D.FrontendMultiSpriteChunk))
            SetChunkType(P3D.Chunk.Identifier.FrontendStringTextBible, GetType(P3D.FrontendStringTextBibleChunk))
            SetChunkType(P3D.Chunk.Identifier.FrontendStringHardCoded, GetType(P3D.FrontendStringHardCodedChunk))
            ' Scenegraph goes to the generic NamedDataChunk, while the four OldScenegraph
            ' identifiers that follow each have their own class.
            SetChunkType(P3D.Chunk.Identifier.Scenegraph, GetType(P3D.NamedDataChunk))
            SetChunkType(P3D.Chunk.Identifier.OldScenegraphBranch, GetType(P3D.OldScenegraphBranchChunk))
            SetChunkType(P3D.Chunk.Identifier.OldScenegraphTransform, GetType(P3D.OldScenegraphTransformChunk))
            SetChunkType(P3D.Chunk.Identifier.OldScenegraphDrawable, GetType(P3D.OldScenegraphDrawableChunk))
            SetChunkType(P3D.Chunk.Identifier.OldScenegraphSortOrder, GetType(P3D.OldScenegraphSortOrderChunk))
            SetChunkType(P3D.Chunk.Identifier.CompositeDrawable, GetType(P3D.CompositeDrawableChunk))
            SetChunkType(P3D.Chunk.Identifier.CompositeDrawablePropList, GetType(P3D.CompositeDrawablePropListChunk))
            SetChunkType(P3D.Chunk.Identifier.CompositeDrawableProp, GetType(P3D.CompositeDrawablePropChunk))
            SetChunkType(P3D.Chunk.Identifier.CompositeDrawableEffect, GetType(P3D.CompositeDrawableEffectChunk))
            SetChunkType(P3D.Chunk.Identifier.CompositeDrawableSortOrder, GetType(P3D.CompositeDrawableSortOrderChunk))
            SetChunkType(P3D.Chunk.Identifier.CompositeDrawableSkinList, GetType(P3D.CompositeDrawableSkinListChunk))
            SetChunkType(P3D.Chunk.Identifier.CompositeDrawableEffectList, GetType(P3D.CompositeDrawableEffectListChunk))
            SetChunkType(P3D.Chunk.Identifier.CompositeDrawableSkin, GetType(P3D.CompositeDrawableSkinChunk))
            SetChunkType(P3D.Chunk.Identifier.BBox, GetType(P3D.BoundingBoxChunk))
            SetChunkType(P3D.Chunk.Identifier.BSphere, GetType(P3D.BoundingSphereChunk))
            SetChunkType(P3D.Chunk.Identifier.PhysicsObject, GetType(P3D.PhysicsObjectChunk))
            SetChunkType(P3D.Chunk.Identifier.PhysicsJoint, GetType(P3D.PhysicsJointChunk))
            SetChunkType(P3D.Chunk.Identifier.PhysicsVector, GetType(P3D.PhysicsVectorChunk))
            SetChunkType(P3D.Chunk.Identifier.PhysicsInertiaMatrix, GetType(P3D.PhysicsInertiaMatrixChunk))
            SetChunkType(P3D.Chunk.Identifier.Skeleton, GetType(P3D.SkeletonChunk))
            SetChunkType(P3D.Chunk.Identifier.SkeletonJoint, GetType(P3D.SkeletonJointChunk))
            SetChunkType(P3D.Chunk.Identifier.SkeletonJointMirrorMap, GetType(P3D.SkeletonJointMirrorMapChunk))
            SetChunkType(P3D.Chunk.Identifier.SkeletonJointBonePreserve, GetType(P3D.SkeletonJointBonePreserveChunk))
            ' Two more raw numeric identifiers, each with its own class instead of NamedDataChunk.
            SetChunkType(CType(&H3F00005, Chunk.Identifier), GetType(P3D.Data3F00005Chunk))
            SetChunkType(CType(&H3F00006, Chunk.Identifier), GetType(P3D.Data3F00006Chunk))
            SetChunkType(P3D.Chunk.Identifier.BreakableWorldProp, GetType(P3D.WorldChunk))
            SetChunkType(P3D.Chunk.Identifier.StaticWorldProp, GetType(P3D.WorldChunk))
            SetChunkType(P3D.Chunk.Identifier.BreakableWorldProp2, GetType(P3D.WorldChunk))
            SetChunkType(P3D.Chunk.Identifier.Pure3DFile, GetType(P3D.Pure3DFileChunk))
            SetChunkType(P3D.Chunk.Identifier.Camera, GetType(P3D.CameraChunk))
            SetChunkType(P3D.Chunk.Identifier.GameAttr, GetType(P3D.GameAttrChunk))
            SetChunkType(P3D.Chunk.Identifier.GameAttrIntParam, GetType(P3D.GameAttrIntParamChunk))
            SetChunkType(P3D.Chunk.Identifier.CarCameraData, GetType(P3D.CarCameraDataChunk))
            SetChunkType(P3D.Chunk.Identifier.RoadNode, GetType(P3D.RoadNodeChunk))
            SetChunkType(P3D.Chunk.Identifier.RenderStatus, GetType(P3D.RenderStatusChunk))
            SetChunkType(P3D.Chunk.Identifier.LightGroup, GetType(P3D.LightGroupChunk))
            SetChunkType(P3D.Chunk.Identifier.History, GetType(P3D.HistoryChunk))
            SetChunkType(P3D.Chunk.Identifier.Animation, GetType(P3D.AnimationChunk))
            SetChunkType(P3D.Chunk.Identifier.AnimationGroup, GetType(P3D.AnimationGroupChunk))
            SetChunkType(P3D.Chunk.Identifier.OldBillboardQuadGroup, GetType(P3D.OldBillboardQuadGroupChunk))
            SetChunkType(P3D.Chunk.Identifier.OldBillboardQuad, GetType(P3D.OldBillboardQuadChunk))
            SetChunkType(P3D.Chunk.Identifier.OldBillboardDisplayInfo, GetType(P3D.OldBillboardDisplayInfoChunk))
            SetChunkType(P3D.Chunk.Identifier.OldBillboardPerspectiveInfo, GetType(P3D.OldBillboardPerspectiveInfoChunk))
            SetChunkType(P3D.Chunk.Identifier.OldParticleSystem, GetType(P3D.OldParticleSystemChunk))
            SetChunkType(P3D.Chunk.Identifier.OldSpriteEmitter, GetType(P3D.OldSpriteEmitterChunk))
            SetChunkType(P3D.Chunk.Identifier.OldBaseEmitter, GetType(P3D.OldBaseEmitterChunk))
            SetChunkType(P3D.Chunk.Identifier.UnknownGroundEffects, GetType(P3D.UnknownGroundEffectsChunk))
            SetChunkType(P3D.Chunk.Identifier.OldFrameController, GetType(P3D.OldFrameControllerChunk))
            SetChunkType(P3D.Chunk.Identifier.MultiController, GetType(P3D.MultiControllerChunk))
            SetChunkType(P3D.Chunk.Identifier.MultiControllerTracks, GetType(P3D.MultiControllerTracksChunk))
            SetChunkType(P3D.Chunk.Identifier.WorldInfo, GetType(P3D.WorldInfoChunk))
            ' This is assigned last, so the fallback is in place once registration ends.
            ' SetChunkType refuses DataChunk, so any identifier left without an entry reaches
            ' DataChunk through GetChunkType's fallback instead of through a table entry.
            ChunkUnknownType = GetType(P3D.DataChunk)
        End Sub

        ''' <summary>
        ''' Registers readable names. Unlike the type table, repeats are tolerated here: SetTypeName
        ''' replaces an existing name, so the last call for an identifier wins. The list also names
        ''' identifiers that have no SetChunkType line, such as Locator, ExpressionGroup and the
        ''' StateProp identifiers.
        ''' </summary>
        Private Shared Sub SetDefaultChunkTypeNames()
            ' The order of these calls does not matter for lookup; for a repeated identifier, only
            ' the last SetTypeName call counts.
            SetTypeName(P3D.Chunk.Identifier.Texture, "Texture")
            SetTypeName(P3D.Chunk.Identifier.TextureGlyphList, "Texture Glyph List")
            SetTypeName(P3D.Chunk.Identifier.Image, "Image")
            SetTypeName(P3D.Chunk.Identifier.ImageData, "Image Data")
            SetTypeName(P3D.Chunk.Identifier.TextureGroup, "Texture Group")
            SetTypeName(P3D.Chunk.Identifier.LightGroup, "Light Group")
            SetTypeName(P3D.Chunk.Identifier.Shader, "Shader")
            SetTypeName(P3D.Chunk.Identifier.Scenegraph, "Scenegraph")
            SetTypeName(P3D.Chunk.Identifier.Camera, "Camera")
            SetTypeName(P3D.Chunk.Identifier.Mesh, "Mesh")
            SetTypeName(P3D.Chunk.Identifier.StaticWorldMesh, "Static World Mesh")
            SetTypeName(P3D.Chunk.Identifier.ExportInfo, "Export Info")
            SetTypeName(P3D.Chunk.Identifier.Light, "Light")
            SetTypeName(P3D.Chunk.Identifier.GameAttr, "Game Attr")
            ' ParticleSystem gets a name but no SetChunkType line, so GetTypeName returns
            ' "Particle System" while GetChunkType returns the DataChunk fallback.
            SetTypeName(P3D.Chunk.Identifier.ParticleSystem, "Particle System")
            SetTypeName(P3D.Chunk.Identifier.OldParticleSystem, "Old Particle System")
            SetTypeName(P3D.Chunk.Identifier.FrontendProject, "Frontend Project")
            SetTypeName(P3D.Chunk.Identifier.Sprite, "Sprite")
            SetTypeName(P3D.Chunk.Identifier.TextureFont, "Texture Font")
            SetTypeName(P3D.Chunk.Identifier.ExpressionGroup, "Expression Group")
            SetTypeName(P3D.Chunk.Identifier.ExpressionMixer, "Expression Mixer")
            SetTypeName(P3D.Chunk.Identifier.Animation, "Animation")
            SetTypeName(P3D.Chunk.Identifier.Skeleton, "Skeleton")
            SetTypeName(P3D.Chunk.Identifier.Skeleton2, "Skeleton 2")
            SetTypeName(P3D.Chunk.Identifier.FrameController, "Frame Controller")
            SetTypeName(P3D.Chunk.Identifier.OldFrameController, "Old Frame Controller")
            SetTypeName(P3D.Chunk.Identifier.MultiController, "Multi Controller")
            SetTypeName(P3D.Chunk.Identifier.MultiController2, "Multi Controller 2")
            SetTypeName(P3D.Chunk.Identifier.CompositeDrawable, "Composite Drawable")
            SetTypeName(P3D.Chunk.Identifier.CompositeDrawable2, "Composite Drawable 2")
            SetTypeName(P3D.Chunk.Identifier.CompositeDrawableSkinList, "Composite Drawable Skin List")
            SetTypeName(P3D.Chunk.Identifier.CompositeDrawablePropList, "Composite Drawable Prop List")
            SetTypeName(P3D.Chunk.Identifier.CompositeDrawableEffectList, "Composite Drawable Effect List")
            SetTypeName(P3D.Chunk.Identifier.Skin, "Skin")
            SetTypeName(P3D.Chunk.Identifier.Locator, "Locator")
            SetTypeName(P3D.Chunk.Identifier.HitAndRunLocator, "Hit & Run Locator")
            SetTypeName(P3D.Chunk.Identifier.FrontendTextBible, "Frontend Text Bible")
            SetTypeName(P3D.Chunk.Identifier.FrontendLanguage, "Frontend Language")
            SetTypeName(P3D.Chunk.Identifier.BillboardQuadGroup, "Billboard Quad Group")
            SetTypeName(P3D.Chunk.Identifier.OldBillboardQuadGroup, "Old Billboard Quad Group")
            SetTypeName(P3D.Chunk.Identifier.History, "History")
            SetTypeName(P3D.Chunk.Identifier.MeshStats, "Mesh Stats")
            SetTypeName(P3D.Chunk.Identifier.GroundCollision, "Ground Collision")
            SetTypeName(P3D.Chunk.Identifier.WallCollisionContainer, "Wall Collision Container")
            SetTypeName(P3D.Chunk.Identifier.WallCollision, "Wall Collision")
            SetTypeName(P3D.Chunk.Identifier.UnknownObjectEffects, "Unknown Object Effects")
            SetTypeName(P3D.Chunk.Identifier.WorldMesh, "World Mesh")
            SetTypeName(P3D.Chunk.Identifier.StaticMeshCollision, "Static Mesh Collision")
            SetTypeName(P3D.Chunk.Identifier.PhysicsObject, "Physics Object")
            SetTypeName(P3D.Chunk.Identifier.CollisionObject, "Collision Object")
            SetTypeName(P3D.Chunk.Identifier.CollisionVolumeOwner, "Collision Volume Owner")
            SetTypeName(P3D.Chunk.Identifier.CollisionVolumeOwnerName, "Collision Volume Owner Name")
            SetTypeName(P3D.Chunk.Identifier.CollisionVolume, "Collision Volume")
            SetTypeName(P3D.Chunk.Identifier.CollisionAABB, "Collision AABB")
            SetTypeName(P3D.Chunk.Identifier.CollisionOBB, "Collision OBB")
            SetTypeName(P3D.Chunk.Identifier.CollisionVector, "Collision Vector")
            SetTypeName(P3D.Chunk.Identifier.CollisionSphere, "Collision Sphere")
            SetTypeName(P3D.Chunk.Identifier.CollisionObjectAttribute, "Collision Object Attribute")
            SetTypeName(P3D.Chunk.Identifier.BreakableWorldProp2, "Breakable World Prop 2")
            SetTypeName(P3D.Chunk.Identifier.PathNode, "Path Node")
            SetTypeName(P3D.Chunk.Identifier.UnknownGroundEffects, "Unknown Ground Effects")
            ' A display name need not match its enum member; DynamicMesh is shown as "Dynamic
            ' World Mesh". Search by identifier, not by the displayed text.
            SetTypeName(P3D.Chunk.Identifier.DynamicMesh, "Dynamic World Mesh")
            SetTypeName(P3D.Chunk.Identifier.StaticWorldProp, "Static World Prop")
            SetTypeName(P3D.Chunk.Identifier.Trigger, "Trigger")
            SetTypeName(P3D.Chunk.Identifier.BreakableWorldProp, "Breakable World Prop")
            ' OldPrimGroup and PrimGroup are separate keys with separate names and classes, so
            ' changing one leaves the other as it is.
            SetTypeName(P3D.Chunk.Identifier.OldPrimGroup, "Old Primitive Group")
            SetTypeName(P3D.Chunk.Identifier.BBox, "Bounding Box")
            SetTypeName(P3D.Chunk.Identifier.BSphere, "Bounding Sphere")
            SetTypeName(P3D.Chunk.Identifier.RenderStatus, "Render Status")
            SetTypeName(P3D.Chunk.Identifier.VertexShader, "Vertex Shader")
            SetTypeName(P3D.Chunk.Identifier.PositionList, "Position List")
            SetTypeName(P3D.Chunk.Identifier.PackedNormalList, "Packed Normal List")
            SetTypeName(P3D.Chunk.Identifier.NormalList, "Normal List")
            SetTypeName(P3D.Chunk.Identifier.UVList, "UV List")
            SetTypeName(P3D.Chunk.Identifier.IndexList, "Index List")
            SetTypeName(P3D.Chunk.Identifier.MatrixList, "Matrix List")
            SetTypeName(P3D.Chunk.Identifier.MatrixPalette, "Matrix Palette")
            SetTypeName(P3D.Chunk.Identifier.WeightList, "Weight List")
            SetTypeName(P3D.Chunk.Identifier.OldScenegraphRoot, "Old Scenegraph Root")
            SetTypeName(P3D.Chunk.Identifier.OldScenegraphBranch, "Old Scenegraph Branch")
            SetTypeName(P3D.Chunk.Identifier.OldScenegraphTransform, "Old Scenegraph Transform")
            SetTypeName(P3D.Chunk.Identifier.OldScenegraphDrawable, "Old Scenegraph Drawable")
            SetTypeName(P3D.Chunk.Identifier.OldScenegraphSortOrder, "Old Scenegraph Sort Order")
            SetTypeName(P3D.Chunk.Identifier.ShaderTextureParam, "Shader Texture Param")
            SetTypeName(P3D.Chunk.Identifier.ShaderIntParam, "Shader Int Param")
            SetTypeName(P3D.Chunk.Identifier.ShaderFloatParam, "Shader Float Param")
            SetTypeName(P3D.Chunk.Identifier.ShaderColourParam, "Shader Colour Param")
            SetTypeName(P3D.Chunk.Identifier.SkeletonJoint, "Skeleton Joint")
            SetTypeName(P3D.Chunk.Identifier.SkeletonJointMirrorMap, "Skeleton Joint Mirror Map")
            SetTypeName(P3D.Chunk.Identifier.SkeletonJointBonePreserve, "Skeleton Joint Bone Preserve")
            SetTypeName(P3D.Chunk.Identifier.OldBillboardQuad, "Old Billboard Quad")
            SetTypeName(P3D.Chunk.Identifier.OldBillboardDisplayInfo, "Old Billboard Display Info")
            SetTypeName(P3D.Chunk.Identifier.OldBillboardPerspectiveInfo, "Old Billboard Perspective Info")
            SetTypeName(P3D.Chunk.Identifier.PhysicsJoint, "Physics Joint")
            SetTypeName(P3D.Chunk.Identifier.PhysicsVector, "Physics Vector")
            SetTypeName(P3D.Chunk.Identifier.PhysicsInertiaMatrix, "Physics Inertia Matrix")
            SetTypeName(P3D.Chunk.Identifier.CompositeDrawableProp, "Composite Drawable Prop")
            SetTypeName(P3D.Chunk.Identifier.CompositeDrawableSortOrder, "Composite Drawable Sort Order")
            SetTypeName(P3D.Chunk.Identifier.ExportInfoNamedString, "Export Info Named String")
            SetTypeName(P3D.Chunk.Identifier.ExportInfoNamedInt, "Export Info Named Integer")
            SetTypeName(P3D.Chunk.Identifier.PrimGroup, "Primitive Group")
            SetTypeName(P3D.Chunk.Identifier.ColourList, "Colour List")
            SetTypeName(P3D.Chunk.Identifier.GameAttrIntParam, "Game Attribute Integer Parameter")
            SetTypeName(P3D.Chunk.Identifier.SortOrder, "Sort Order")
            SetTypeName(P3D.Chunk.Identifier.AnimatedObject, "Animated Object")
            SetTypeName(P3D.Chunk.Identifier.StatePropDataV1, "State Prop Data V1")
            SetTypeName(P3D.Chunk.Identifier.StatePropStateDataV1, "State Prop State Data V1")
            SetTypeName(P3D.Chunk.Identifier.StatePropVisibilitiesData, "State Prop Visibilities Data")
            SetTypeName(P3D.Chunk.Identifier.StatePropFrameControllerData, "State Prop Frame Controller Data")
            SetTypeName(P3D.Chunk.Identifier.OldParticleInstancingInfo, "Old Particle Instancing Info")
            SetTypeName(P3D.Chunk.Identifier.OldSpriteEmitter, "Old Sprite Emitter")
            SetTypeName(P3D.Chunk.Identifier.OldBaseEmitter, "Old Base Emitter")
            SetTypeName(P3D.Chunk.Identifier.OldParticleAnimation, "Old Particle Animation")
            SetTypeName(P3D.Chunk.Identifier.OldEmitterAnimation, "Old Emitter Animation")
            SetTypeName(P3D.Chunk.Identifier.OldGeneratorAnimation, "Old Generator Animation")
            SetTypeName(P3D.Chunk.Identifier.AnimationSize, "Animation Size")
            SetTypeName(P3D.Chunk.Identifier.AnimationGroupList, "Animation Group List")
            SetTypeName(P3D.Chunk.Identifier.AnimationGroup, "Animation Group")
            SetTypeName(P3D.Chunk.Identifier.IntChannel, "Integer Channel")
            SetTypeName(P3D.Chunk.Identifier.Float1Channel, "Float 1 Channel")
            SetTypeName(P3D.Chunk.Identifier.ChannelInterpolationMode, "Channel Interpolation Mode")
            SetTypeName(P3D.Chunk.Identifier.CompositeDrawableEffect, "Composite Drawable Effect")
            SetTypeName(P3D.Chunk.Identifier.StatePropEventData, "State Prop Event Data")
            SetTypeName(P3D.Chunk.Identifier.StatePropCallbackData, "State Prop Callback Data")
            SetTypeName(P3D.Chunk.Identifier.MultiControllerTracks, "Multi Controller Tracks")
            SetTypeName(P3D.Chunk.Identifier.Pure3DFile, "Pure3D File")
            SetTypeName(P3D.Chunk.Identifier.TristripAnimation, "Tristrip Animation")
            SetTypeName(P3D.Chunk.Identifier.FrontendPage, "Frontend Page")
            SetTypeName(P3D.Chunk.Identifier.FrontendLayer, "Frontend Layer")
            SetTypeName(P3D.Chunk.Identifier.FrontendPolygon, "Frontend Polygon")
            SetTypeName(P3D.Chunk.Identifier.FrontendImageResource, "Frontend Image Resource")
            SetTypeName(P3D.Chunk.Identifier.FrontendPure3DResource, "Frontend Pure3D Resource")
            SetTypeName(P3D.Chunk.Identifier.FrontendScreen, "Frontend Screen")
            SetTypeName(P3D.Chunk.Identifier.FrontendTextBibleResource, "Frontend Text Bible Resource")
            SetTypeName(P3D.Chunk.Identifier.FrontendTextStyleResource, "Frontend Text Style Resource")
            SetTypeName(P3D.Chunk.Identifier.FrontendPure3DObject, "Frontend Pure3D Object")
            SetTypeName(P3D.Chunk.Identifier.FrontendGroup, "Frontend Group")
            SetTypeName(P3D.Chunk.Identifier.FrontendMultiText, "Frontend Multi Text")
            SetTypeName(P3D.Chunk.Identifier.FrontendMultiSprite, "Frontend Multi Sprite")
            SetTypeName(P3D.Chunk.Identifier.FrontendStringTextBible, "Frontend String Text Bible")
            SetTypeName(P3D.Chunk.Identifier.FrontendStringHardCoded, "Frontend String Hard Coded")
            SetTypeName(P3D.Chunk.Identifier.CompositeDrawableSkin, "Composite Drawable Skin")
            SetTypeName(P3D.Chunk.Identifier.OldVertexAnimKeyFrame, "Old Vertex Anim Key Frame")
            SetTypeName(P3D.Chunk.Identifier.OldVectorOffsetList, "Old Vector Offset List")
            SetTypeName(P3D.Chunk.Identifier.Vector2DOFChannel, "Vector 2D OF Channel")
            SetTypeName(P3D.Chunk.Identifier.Vector3DOFChannel, "Vector 3D OF Channel")
            SetTypeName(P3D.Chunk.Identifier.QuaternionChannel, "Quaternion Channel")
            SetTypeName(P3D.Chunk.Identifier.CollisionCylinder, "Collision Cylinder")
            SetTypeName(P3D.Chunk.Identifier.WorldSky, "World Sky")
            SetTypeName(P3D.Chunk.Identifier.CarCameraData, "Car Camera Data")
            SetTypeName(P3D.Chunk.Identifier.RoadNode, "Road Node")
            SetTypeName(P3D.Chunk.Identifier.Locator2Matrix, "Locator 2 Matrix")
            SetTypeName(P3D.Chunk.Identifier.UnknownPropInstanceList, "Unknown Prop Instance List")
            SetTypeName(P3D.Chunk.Identifier.UnknownCollisionEffect, "Unknown Collision Effect")
            SetTypeName(P3D.Chunk.Identifier.WorldInfo, "World Info")
        End Sub

        ''' <summary>
        ''' The shared constructor runs once, before the first access to a shared member of P3D or
        ''' the first instance. Types are registered before names. Neither step reads the other's
        ''' table, so the order matters only because an exception in the first step stops the second
        ''' from running.
        ''' </summary>
        Shared Sub New()
            ' If this step throws, ChunkUnknownType is never assigned and the name table is never
            ' filled.
            SetDefaultChunkTypes()
            SetDefaultChunkTypeNames()
        End Sub

        ''' <summary>
        ''' Returns the class that represents a chunk with the given identifier. For example,
        ''' Texture returns TextureChunk, StaticWorldProp returns WorldChunk, and an identifier with
        ''' no entry returns ChunkUnknownType, which is DataChunk after initialization. The result
        ''' is a Type, not an instance; creating the chunk object is up to the caller.
        ''' </summary>
        Public Shared Function GetChunkType(ByVal Identifier As P3D.Chunk.Identifier) As Type
            ' ContainsKey guards the indexer below, which would throw KeyNotFoundException for a
            ' missing key.
            If Not (ChunkTypes.ContainsKey(Identifier)) Then Return ChunkUnknownType

            ' A registered identifier returns its stored class, which may be shared with other
            ' identifiers, as NamedDataChunk is.
            Return ChunkTypes(Identifier)
        End Function

        ''' <summary>
        ''' Adds one identifier-to-class entry. In this file it is called only from
        ''' SetDefaultChunkTypes, during the shared constructor.
        ''' </summary>
        Private Shared Sub SetChunkType(ByVal Identifier As P3D.Chunk.Identifier, ByVal Type As Type)
            ' A Nothing type is ignored, so the identifier stays on the fallback.
            If Type Is Nothing Then Exit Sub

            ' DataChunk is never stored, because GetChunkType already returns it for identifiers
            ' without an entry once ChunkUnknownType is set; an entry would only repeat the
            ' fallback.
            If Type Is GetType(P3D.DataChunk) Then Exit Sub

            ' Add is used instead of the indexer, so a second registration for the same identifier
            ' throws ArgumentException instead of replacing the first.
            ChunkTypes.Add(Identifier, Type)
        End Sub

        ''' <summary>
        ''' Returns the readable name for an identifier, or "Data" when none is registered. This
        ''' parallels GetChunkType's DataChunk fallback. For example, Texture gives "Texture" and
        ''' HitAndRunLocator gives "Hit &amp; Run Locator".
        ''' </summary>
        Public Shared Function GetTypeName(ByVal Identifier As P3D.Chunk.Identifier) As String
            ' The fallback string is fixed here and not stored in the table, so SetTypeName cannot
            ' change it.
            If Not (ChunkTypeNames.ContainsKey(Identifier)) Then Return "Data"

            ' The indexer is reached only after ContainsKey has confirmed the key, so it cannot
            ' throw here.
            Return ChunkTypeNames(Identifier)
        End Function

        ''' <summary>
        ''' Sets or clears a name. Removing the old entry first turns the call into an overwrite, so
        ''' a repeated identifier does not throw the way it does in SetChunkType.
        ''' </summary>
        Private Shared Sub SetTypeName(ByVal Identifier As P3D.Chunk.Identifier, ByVal Name As String)
            If ChunkTypeNames.ContainsKey(Identifier) Then ChunkTypeNames.Remove(Identifier)
            ' A Nothing name leaves the entry removed, which is how a name is cleared; GetTypeName
            ' then returns "Data" for that identifier.
            If Not (Name Is Nothing) Then ChunkTypeNames.Add(Identifier, Name)
        End Sub

#End Region

    End Class
End Namespace
