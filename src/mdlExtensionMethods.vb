Imports Microsoft.Win32
''' <summary>
''' The Extension attribute lets Contains be called on a string, as in strX.Contains(y, comp), with
''' that string as the source.
''' </summary>
Module mdlExtensionMethods
    ' Recommended from VB.Net tips on CodeProject
    '  Make a new module  to add a "Contains" string function which is
    '      non-case-sensitive.
    <System.Runtime.CompilerServices.Extension()>
    Public Function Contains(ByVal source As String, ByVal toCheck As String, ByVal comp As StringComparison) As Boolean
        Dim MyStr = ""
        Dim ex As Exception

        Try
            If toCheck Is Nothing Then
                Throw New ArgumentNullException("toCheck", "toCheck cannot be null.")
            End If

            If Not [Enum].IsDefined(GetType(StringComparison), comp) Then
                Throw New ArgumentException("comp is not a member of StringComparison",
                                            "comp")
            End If
            ' Every failure, including a null source or an undefined comp, shows a message box and
            ' returns False, so False can also mean an error.
            Contains = source.IndexOf(toCheck, comp) >= 0
        Catch ex
            GoTo bye
        End Try
        Exit Function
bye:

        If MyStr <> "" Then
            MsgBox("Error in Extension Method ""Contains"" : Contains" & vbCrLf & MyStr, MsgBoxStyle.Exclamation, "Contains")
        Else
            If ex.Message <> "" Then
                MsgBox("Error in Extension Method ""Contains"" : Contains" & vbCrLf &
                        "This routine got an error. The message returned is:" & vbCrLf &
                       ex.Message, MsgBoxStyle.Exclamation, "Contains")
            Else
                MsgBox("Error in Extension Method ""Contains"" : Contains" & vbCrLf &
                        "Unknown Error result", MsgBoxStyle.Exclamation, "Contains")
            End If
        End If
    End Function

End Module
