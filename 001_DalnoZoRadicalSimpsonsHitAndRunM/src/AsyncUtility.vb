' Disables a form's enabled top-level controls while work runs and returns the exact list it
' changed, so ReenableWindow can restore only those controls and then detach the handler that
' blocks closing.
Imports System.Windows.Forms

Public Class AsyncUtility
    Private Shared Sub DisableWindowFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
        ' Cancelling every close request keeps the form open while its controls are disabled.
        e.Cancel = True
    End Sub

    Public Shared Function DisableWindow(ByVal Form As Form, Optional ByVal AllowClose As Boolean = False, Optional ExcludedControls() As Control = Nothing) As List(Of Control)
        If Not AllowClose Then
            AddHandler Form.FormClosing, AddressOf DisableWindowFormClosing
        End If

        Dim Ret As New List(Of Control)
        ' Only direct children are visited; nested controls appear disabled through their disabled
        ' container.
        For Each Control As Control In Form.Controls
            ' Already-disabled controls are skipped, so re-enabling won't turn on controls that
            ' were off before.
            If Control.Enabled Then
                If AllowClose AndAlso Control Is Form.CancelButton Then
                    Continue For
                End If
                If ExcludedControls IsNot Nothing AndAlso ExcludedControls.Contains(Control) Then
                    Continue For
                End If

                Control.Enabled = False
                Ret.Add(Control)
            End If
        Next
        Return Ret
    End Function

    Public Shared Sub ReenableWindow(ByVal Form As Form, ByVal Controls As IList(Of Control))
        For Each Control As Control In Controls
            Control.Enabled = True
        Next

        ' Runs even when AllowClose was true and no handler was added.
        RemoveHandler Form.FormClosing, AddressOf DisableWindowFormClosing
    End Sub
End Class
