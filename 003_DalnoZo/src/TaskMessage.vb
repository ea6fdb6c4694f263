''' <summary>
''' A task message: shown as a MessageBox over the application's main form, titled with the
''' assembly's title.
''' </summary>
Public Class TaskMessage
    Public Enum TaskMessageIcon
        None = MessageBoxIcon.None
        Asterisk = MessageBoxIcon.Asterisk
    End Enum

    Public Enum TaskMessageButtons
        OK = MessageBoxButtons.OK
    End Enum

    ''' <summary>
    ''' Shows Text, followed by Details when given. The two Booleans are taken for the callers; no
    ''' behaviour depends on them.
    ''' </summary>
    Public Shared Function Show(ByVal ApplicationContext As ApplicationContext, ByVal Info As ApplicationServices.AssemblyInfo, ByVal Icon As TaskMessageIcon, ByVal Buttons As TaskMessageButtons, ByVal Text As String, ByVal Details As String, ByVal Reserved1 As Boolean, ByVal Reserved2 As Boolean) As DialogResult
        Dim Owner As Form = If(ApplicationContext Is Nothing, Nothing, ApplicationContext.MainForm)
        Return MessageBox.Show(Owner, Text & If(Details Is Nothing, "", vbNewLine & vbNewLine & Details), If(Info Is Nothing, "", Info.Title), CType(Buttons, MessageBoxButtons), CType(Icon, MessageBoxIcon))
    End Function
End Class
