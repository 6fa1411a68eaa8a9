Partial Class frmLeyendaEstadosRecepcion
    Inherits Form

End Class
