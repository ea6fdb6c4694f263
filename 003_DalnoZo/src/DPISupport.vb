''' <summary>
''' Helpers for forms shown at any DPI.
''' </summary>
Public NotInheritable Class DPISupport
    ''' <summary>
    ''' Gives the form the system's message font, at the system's DPI; a form that scales by font
    ''' (AutoScaleMode.Font) then scales its layout to match.
    ''' </summary>
    Public Shared Sub UpdateFont(ByVal Form As Form)
        Form.Font = SystemFonts.MessageBoxFont
    End Sub
End Class
