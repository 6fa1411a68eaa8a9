''' <summary>
''' metodos must be the alias of metodos_de_pago in the calling query. Every fragment reads
''' comporta first.
''' </summary>
Public Module CajaSigno

    ''' <summary>
    ''' Fragmento SQL que devuelve el signo de una fila de metodos_de_pago:
    ''' comporta si no es 0; si es 0 o NULL, devuelve 1.
    ''' </summary>
    Public Function Signo(Optional metodos As String = "m") As String
        ' A comporta of -1 gives -1. A comporta of 0 or NULL gives 1, so an unset method adds
        ' money.
        Return $"IFNULL(NULLIF({metodos}.comporta, 0), 1)"
    End Function

    ''' <summary>
    ''' Fragmento SQL para un monto con el signo aplicado.
    ''' </summary>
    Public Function MontoConSigno(Optional monto As String = "monto", Optional metodos As String = "m") As String
        ' For example, monto 50 with comporta -1 gives -50.
        Return $"({monto} * {Signo(metodos)})"
    End Function

    ''' <summary>
    ''' Fragmento SQL boolean que indica si una fila de metodos_de_pago es un
    ''' egreso de caja (comporta = -1 o, en su defecto, grupo = 1).
    ''' </summary>
    Public Function EsEgreso(Optional metodos As String = "m") As String
        ' grupo decides only when comporta is 0 or NULL. A comporta other than 1 or -1 makes
        ' this and EsIngreso both false.
        Return $"(CASE WHEN IFNULL({metodos}.comporta, 0) <> 0 " &
               $"THEN {metodos}.comporta = -1 ELSE {metodos}.grupo = 1 END)"
    End Function

    ''' <summary>
    ''' Fragmento SQL boolean que indica si una fila de metodos_de_pago es un
    ''' ingreso de caja (comporta = 1 o, en su defecto, grupo = 0).
    ''' </summary>
    Public Function EsIngreso(Optional metodos As String = "m") As String
        Return $"(CASE WHEN IFNULL({metodos}.comporta, 0) <> 0 " &
               $"THEN {metodos}.comporta = 1 ELSE {metodos}.grupo = 0 END)"
    End Function

End Module
