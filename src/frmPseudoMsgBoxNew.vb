''' <summary>
''' Message text goes in tbxMessage; word wrap is off and both scroll bars show, so long lines
''' scroll sideways instead of wrapping.
''' </summary>
Public Class frmPseudoMsgBoxNew


    Public Sub HowToUsePseudoMsgBoxNew()

        'you can use it to display messages with functionality of the MsgBox.

        'declare a new instance of this form, then put your message into
        'the text of tbxMessage (this is a multiline textbox).

        'to show it, use .Show() for showing it in a not modal manner,
        'use .ShowDialog() if you want to show it modally, thus
        'blocking the calling form until it is closed.

        'when it is not a modal box and you show it with .Show(), then close it before
        'leaving the procedure in which it has been opened!!!

    End Sub


    Private Sub frmPseudoMsgBoxNew_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        Me.StartPosition = FormStartPosition.CenterScreen

    End Sub


    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        ' After Show() this disposes the form; after ShowDialog() it only hides it, so the caller
        ' disposes it.
        Me.Close()

    End Sub

    Private Sub frmPseudoMsgBoxNew_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint


    End Sub


    Private Sub tbxMessage_TextChanged(sender As System.Object, e As System.EventArgs) Handles tbxMessage.TextChanged

    End Sub

    Private Sub frmPseudoMsgBoxNew_LostFocus(sender As System.Object, e As System.EventArgs) Handles Me.LostFocus

    End Sub

End Class
