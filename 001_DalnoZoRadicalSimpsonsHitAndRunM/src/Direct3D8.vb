''' <summary>
''' What the launcher knows of Direct3D 8, the game's renderer.
''' </summary>
Public Module Direct3D8
    ''' <summary>
    ''' The multisample types Direct3D 8 defines, by sample count (D3DMULTISAMPLE_2_SAMPLES to _16_SAMPLES). An MSAA
    ''' setting's options follow this list, so its default, the most samples, is at index Last() - 2.
    ''' </summary>
    Public ReadOnly MultiSampleTypes As Integer() = Enumerable.Range(2, 15).ToArray()
End Module
