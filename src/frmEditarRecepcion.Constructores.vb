' Builds the reception form three ways (empty, from a purchase order id, or from a reception id),
' and every overload first runs the parameterless setup.
Partial Public Class frmEditarRecepcion
    Inherits System.Windows.Forms.Form

    ' *** Variables de control ***
    Private _esNuevo As Boolean = True
    Private _modoEdicion As Boolean = False
    Private _esRecepcionDesdeOC As Boolean = False
    Private _motivoCargaFallida As String = ""

    Public Sub New()
        InitializeComponent()
        InicializarControles()
    End Sub

    Public Sub New(ByVal idOC As Integer, ByVal esNuevaRecepcion As Boolean)
        ' Chaining here creates and initializes the controls before the flags are set and the
        ' order is loaded.
        Me.New()
        _esNuevo = esNuevaRecepcion
        _esRecepcionDesdeOC = True
        CargarOrdenCompra(idOC)
    End Sub

    Public Sub New(ByVal idRecepcion As Integer)
        Me.New()
        ' A reception opened by id always counts as existing, never new.
        _esNuevo = False
        CargarRecepcion(idRecepcion)
    End Sub

End Class
