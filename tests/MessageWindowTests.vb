''' <summary>
''' Shows both message windows. frmPseudoMsgBox takes its caption from the part of its Tag before
''' pmbSeparator, while frmPseudoMsgBoxNew is filled directly through its tbxMessage box.
''' </summary>
Public Class MessageWindowTests

    <Fact>
    Public Sub MessageWindows_ShowTheirText()
        RunOnUiThread(
            Sub()
                My.Forms.frmPseudoMsgBox.Tag = "A title" & My.Forms.frmPseudoMsgBox.pmbSeparator & "The message"
                My.Forms.frmPseudoMsgBox.Show()
                Assert.True(WaitFor(Function() My.Forms.frmPseudoMsgBox.Text = "A title", 5))

                Dim frmNew As New frmPseudoMsgBoxNew
                frmNew.tbxMessage.Text = "A longer message"
                frmNew.Show()
                Assert.True(frmNew.Visible)
                Assert.NotNull(frmNew.Icon)
                Assert.Equal("A longer message", frmNew.Controls("tbxMessage").Text)
            End Sub)
    End Sub

End Class
