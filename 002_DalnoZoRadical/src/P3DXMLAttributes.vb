' Two marker attributes with reflection checks: one reports whether a type carries
' CanWriteValueValuesAttribute, the other whether a member lacks ShouldNotWriteValueAttribute.
Namespace DalnoZo.Radical
Public Class P3DXMLAttributes

    Public Class ShouldNotWriteValueAttribute
        Inherits System.Attribute
    End Class

    Public Class CanWriteValueValuesAttribute
        Inherits System.Attribute
    End Class

    Public Shared Function CanWriteValueValues(ByVal Type As Type) As Boolean
        ' Inherit is True, so a mark on a base class also counts.
        If Type.GetCustomAttributes(GetType(P3DXMLAttributes.CanWriteValueValuesAttribute), True).Length > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function ShouldWriteValue(ByVal Member As Reflection.MemberInfo) As Boolean
        ' Inherit is False, and an unmarked member returns True.
        If Member.GetCustomAttributes(GetType(P3DXMLAttributes.ShouldNotWriteValueAttribute), False).Length > 0 Then
            Return False
        Else
            Return True
        End If
    End Function


End Class
End Namespace
