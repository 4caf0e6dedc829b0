''' <summary>
''' Holds a single Short constant, zero, private to this module by default.
''' </summary>
Module mdlTAPwrapper
    Const conTAPerrorsNdx As Short = 0


End Module
