Public Class frmPseudoMsgBox

    Dim pseudoMsgBoxFont As New Font("Lucida Console", 10)

    Public pmbSeparator As String = "_pmbSEPARATOR_" 'separates the title from the message in the Tag of this form

    'how to use this form:
    '---------------------

    '1. get an instance of the form and set its Tag to the text you need.
    '   you can set a title of the msgbox as follows: write the title,
    '   then the separator, then the message.

    '2. show it. when shown with .Show() it is not modal, so there must be a manual close operation.

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Enter and Esc both press this button; with Show() its DialogResult does not close the
        ' form, so Close is needed.
        Me.Close()
    End Sub

    Private Sub frmPseudoMsgBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        ' w/o AutoSizeMode = GrowAndshrink, the material displayed by the paint event doesnt fit into the form!

    End Sub

    Private Sub frmPseudoMsgBox_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' With an empty Tag nothing is drawn and the title keeps its last value.
        If Not String.IsNullOrEmpty(Me.Tag) Then
            Dim sepStartPos As Integer
            Dim message As String
            Dim tag As String = Me.Tag.ToString
            ' Only the first separator splits; e.g. "Alert_pmbSEPARATOR_Call missed" gives title
            ' "Alert" and, from index 5+14=19, message "Call missed".
            sepStartPos = tag.IndexOf(pmbSeparator, 0)
            If sepStartPos >= 0 Then
                Me.Text = tag.Substring(0, sepStartPos)
                sepStartPos = sepStartPos + pmbSeparator.Length
                message = tag.Substring(sepStartPos, tag.Length - sepStartPos)
            Else
                message = Me.Tag
            End If
            e.Graphics.DrawString(message, pseudoMsgBoxFont, Brushes.Black, 10, 10)
        End If
    End Sub
End Class
