Imports DalnoZo.Radical.Simpsons.HitAndRun.ModLauncherSupport

Public Class AsyncUtilityTests
    <Fact>
    Public Sub DisablesWindowWhileBusy()
        Using Form As New Form(), Busy As New Button(), Cancel As New Button(), Off As New TextBox() With {.Enabled = False}
            Form.Controls.AddRange({Busy, Cancel, Off})
            Form.CancelButton = Cancel
            Form.Show()
            ' Closing is refused while disabled; controls that were already disabled stay so.
            Dim Disabled = AsyncUtility.DisableWindow(Form)
            Assert.Equal({Busy, Cancel}, Disabled)
            Form.Close()
            Assert.True(Form.Visible AndAlso Not Form.IsDisposed)
            AsyncUtility.ReenableWindow(Form, Disabled)
            Assert.True(Busy.Enabled AndAlso Cancel.Enabled AndAlso Not Off.Enabled)
            ' With AllowClose the cancel button stays usable and the window closes.
            Assert.Equal({Busy}, AsyncUtility.DisableWindow(Form, True))
            Form.Close()
            Assert.False(Form.Visible)
        End Using
    End Sub
End Class
