' Stand-in for MaterialSkin.MaterialSkinManager: Declaraciones declares a variable of this type
' (Public materialSkinManager As MaterialSkinManager) and never sets or reads a member of it.
Namespace MaterialSkin

    Public Class MaterialSkinManager
    End Class

End Namespace
