Partial Class FormVisorXmlCpe
    Private WithEvents WebView As Microsoft.Web.WebView2.WinForms.WebView2
    Private WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Private WithEvents btnXml As System.Windows.Forms.ToolStripButton
    Private WithEvents btnCdr As System.Windows.Forms.ToolStripButton
    Private WithEvents btnGuardar As System.Windows.Forms.ToolStripButton
    Private lblInfo As System.Windows.Forms.ToolStripLabel

End Class
