Imports System.Windows.Forms

Partial Public Class frmColaImpresion

    Private lista As ListView
    Private lblResumen As Label
    Private WithEvents refresco As Timer

End Class
