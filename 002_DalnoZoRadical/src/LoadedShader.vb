' Reads a shader chunk's named parameters into fields that SetStates turns into device state.
' These are an optional texture looked up by name, alpha testing, blend mode, lighting, shininess,
' two-sidedness and diffuse colour.
Imports Microsoft.DirectX.Direct3D

Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Public Class LoadedShader
        Inherits LoadedNamedChunk

        ' object fields
        Public Texture As LoadedTexture
        Public AlphaTest As Boolean
        Public BlendMode As UInteger
        ''' <summary>
        ''' True only when the LIT parameter is exactly 1, whereas alpha testing accepts any
        ''' non-zero ATST value.
        ''' </summary>
        Public Lit As Boolean
        Public Shininess As Single
        Public _2Sided As Boolean
        Public Diffuse As Drawing.Color

        ' object subs
        Public Sub New(ByVal LoadedFile As LoadedFile, ByVal Parent As LoadedChunk, ByVal ShaderChunk As P3D.ShaderChunk)
            MyBase.New(LoadedFile, Parent, ShaderChunk.Name)

            ' texture
            Try
                ' An empty texture name gives Nothing without a warning. A name that no file has
                ' throws, and that is warned about below.
                Texture = LoadedFile.Pure3DControl.GetLoadedTexture(ShaderChunk.GetTextureParam("TEX", ""))
            Catch ex As Exception
                LoadedFile.Pure3DControl.OnWarning(Me, ex.Message)
                Texture = Nothing
            End Try

            ' alpha test
            AlphaTest = (ShaderChunk.GetIntParam("ATST", 0) <> 0)

            ' blend mode
            BlendMode = ShaderChunk.GetIntParam("BLMD", 0)
            Select Case BlendMode
                Case &H0, &H1, &H2
                Case Else
                    ' An unknown mode is kept, and SetStates treats any value other than 1 or 2
                    ' like 0, opaque.
                    LoadedFile.Pure3DControl.OnWarning(Me, "Unrecognised blend mode """ + BlendMode.ToString + """.")
            End Select

            ' lit
            Lit = (ShaderChunk.GetIntParam("LIT", 0) = &H1)

            ' shininess
            Shininess = ShaderChunk.GetFloatParam("SHIN", 0)

            ' 2-sided
            _2Sided = (ShaderChunk.GetIntParam("2SID", 0) = &H1)

            ' diffuse
            Diffuse = ShaderChunk.GetColourParam("DIFF", Drawing.Color.White)

        End Sub

    End Class
End Class
End Namespace
