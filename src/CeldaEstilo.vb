''' <summary>
''' Integer-valued options for cell alignment, border sides and border weights, each enum numbered
''' from zero.
''' </summary>
Public Enum XlsxAlinH
    General = 0
    Izquierda = 1
    Centro = 2
    Derecha = 3
End Enum

Public Enum XlsxAlinV
    Abajo = 0
    Centro = 1
    Arriba = 2
End Enum

Public Enum XlsxLado
    Superior = 0
    Inferior = 1
    Izquierdo = 2
    Derecho = 3
End Enum

Public Enum XlsxBorde
    Ninguno = 0
    Fino = 1
    Medio = 2
End Enum
