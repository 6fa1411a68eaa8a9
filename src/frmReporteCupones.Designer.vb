Partial Class frmReporteCupones
    Private lblPasivo, lblResumen As Label
    Private cboSituacion As ComboBox
    Private lista As ListView
End Class
