' Interop types for Windows property-system values. PROPERTYKEY pairs a format GUID with a
' property ID. PROPVARIANT is a 16-byte explicit layout with a type tag at offset 0 and a payload
' at offset 8. Its constructors set the tag and fill the payload, copying strings into COM task
' memory. GetString reads the payload back according to the tag, and Dispose hands the object to
' PropVariantClear to release it.
Imports System.Runtime.InteropServices

Public Structure PROPERTYKEY
    Public fmtid As Guid
    Public pid As UInteger
    Public Sub New(fmtid As Guid, pid As UInteger)
        Me.fmtid = fmtid
        Me.pid = pid
    End Sub
End Structure

<StructLayout(LayoutKind.Explicit, Size:=16)>
Public Class PROPVARIANT
    Implements IDisposable
    <FieldOffset(0)> Public vt As UShort
    ''' <summary>
    ''' pwszVal and boolVal overlap at offset 8, so only the field that matches vt is meaningful,
    ''' and writing one overwrites the other.
    ''' </summary>
    <FieldOffset(8)> Public pwszVal As IntPtr
    <FieldOffset(8)> Public boolVal As Short

    Private Const VARIANT_TRUE As Short = -1
    Private Const VARIANT_FALSE As Short = 0

    ''' <summary>
    ''' PreserveSig False turns a failing HRESULT into a thrown exception instead of a return value.
    ''' </summary>
    <DllImport("Ole32.dll", EntryPoint:="PropVariantClear", PreserveSig:=False)>
    Private Shared Sub PropVariantClear(<[In], Out> pvar As PROPVARIANT)
    End Sub

    Public Sub New()
        vt = 0
    End Sub

    Public Sub New(Value As String)
        ' A Nothing string leaves vt at 0, so nothing is allocated and GetString returns Nothing.
        If Value Is Nothing Then
            vt = 0
        Else
            vt = 31 '[VT_LPWSTR]
            ' This copy stays allocated until Dispose clears the variant.
            pwszVal = Marshal.StringToCoTaskMemUni(Value)
        End If
    End Sub

    Public Sub New(Value As Boolean)
        vt = 11 '[VT_BOOL]
        If Value Then
            boolVal = VARIANT_TRUE
        Else
            boolVal = VARIANT_FALSE
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        PropVariantClear(Me)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Boolean variants and any unlisted tag come back as Nothing rather than as text.
    ''' </summary>
    Public Function GetString() As String
        Select Case vt
            Case 0
                Return Nothing
            Case 8 '[VT_BSTR]
                Return Marshal.PtrToStringBSTR(pwszVal)
            Case 30 '[VT_LPSTR]
                Return Marshal.PtrToStringAnsi(pwszVal)
            Case 31 '[VT_LPWSTR]
                Return Marshal.PtrToStringUni(pwszVal)
            Case Else
                Return Nothing
        End Select
    End Function
End Class
