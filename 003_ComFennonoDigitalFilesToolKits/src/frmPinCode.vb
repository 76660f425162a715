''' <summary>
''' Asks for the smart card PIN. PinCode is the typed PIN after OK, and "" after Cancel or when the
''' window is closed, never Nothing.
''' </summary>
Public Class frmPinCode

    Public ReadOnly Property PinCode As String
        Get
            If Me.DialogResult = Windows.Forms.DialogResult.OK Then
                Return textBoxPinCode.Text
            End If
            Return ""
        End Get
    End Property

    Private Sub buttonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub buttonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
