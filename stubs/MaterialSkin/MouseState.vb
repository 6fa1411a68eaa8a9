' Stand-in for MaterialSkin.MouseState: the pointer state a MaterialSkin control is drawn for.
Namespace MaterialSkin

    Public Enum MouseState
        HOVER
        DOWN
        OUT
    End Enum

End Namespace
