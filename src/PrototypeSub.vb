''' <summary>
''' Defines one parameterless public subroutine whose body only declares a local string variable.
''' </summary>
Module PrototypeSub

    Public Sub PrototypeSubroutineTemplate()
        Dim t As String = ""
    End Sub

End Module
