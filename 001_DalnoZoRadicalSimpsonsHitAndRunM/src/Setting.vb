' Declares the fields every mod setting shares, while each concrete subclass reports its kind
' through Type.
Partial Public Class Launcher

    Partial Public Class [Mod]
        Partial Public MustInherit Class Setting
            Public Name As String
            Public Title As String
            Public ToolTip As String
            Public NoReset As Boolean
            Public Testing As Boolean
            Public [Mod] As Launcher.[Mod]
            Public ReadOnly MustOverride Property [Type] As Types
        End Class
    End Class
End Class
