' A product or category tile that highlights while the mouse is over it and forwards clicks on its
' labels or picture to DocumentoEmis. The enter and leave handlers of the control and its four
' children share _hovering, so the saved base colour is restored only once the cursor really
' leaves the tile. Envia reads LblDesc.Tag to choose between adding the item stored in Me.Tag and
' opening this tile as a category.
Imports System.Windows.Forms

Public Class CustomButton
    Dim _baseColor As System.Drawing.Color
    Private Shared ReadOnly HoverColor As Color = Color.FromArgb(214, 232, 248)
    ''' <summary>
    ''' Set on the first enter so that later enters from child controls neither re-save nor
    ''' overwrite the base colour.
    ''' </summary>
    Private _hovering As Boolean = False
    Private Sub CustomButton_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Cursor = Cursors.Hand
        ' Only direct children are covered, since they hide most of the tile's surface.
        For Each ctrl As Control In Me.Controls
            ctrl.Cursor = Cursors.Hand
        Next
    End Sub

    Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
    End Sub

    Private Sub Entra(sender As Object, e As EventArgs) Handles Me.MouseEnter, LblItem.MouseEnter, LblPrice.MouseEnter, LblDesc.MouseEnter, picImg.MouseEnter
        ' Crossing from the tile onto a child raises another MouseEnter, and without this return
        ' _baseColor would capture HoverColor and the tile would stay highlighted.
        If Me._hovering Then Return
        Me._hovering = True
        Me._baseColor = Me.BackColor
        Me.BackColor = HoverColor
    End Sub

    Private Sub Sale(sender As Object, e As EventArgs) Handles Me.MouseLeave, LblItem.MouseLeave, LblPrice.MouseLeave, LblDesc.MouseLeave, picImg.MouseLeave
        ' A child's MouseLeave also fires while the cursor is still over the tile, so the colour
        ' is restored only when the cursor, in client coordinates, lies outside ClientRectangle.
        If Me._hovering AndAlso Not Me.ClientRectangle.Contains(Me.PointToClient(Cursor.Position)) Then
            Me._hovering = False
            Me.BackColor = Me._baseColor
        End If
    End Sub

    Private Sub LblArtic_Click(sender As Object, e As EventArgs) Handles LblDesc.Click
        Envia()
    End Sub
    Private Sub Envia()
        ' Any other Tag value, including Nothing, makes the click do nothing.
        If LblDesc.Tag = "Articulo" Then
            DocumentoEmis.AddItemTactil(Me.Tag)
        End If
        If LblDesc.Tag = "Categoria" Then
            DocumentoEmis.AddCategoria(Me)
        End If
    End Sub
    Private Sub LblItem_Click(sender As Object, e As EventArgs) Handles LblItem.Click
        Envia()
    End Sub

    Private Sub LblPrice_Click(sender As Object, e As EventArgs) Handles LblPrice.Click
        Envia()
    End Sub

    Private Sub picImg_Click(sender As Object, e As EventArgs) Handles picImg.Click
        Envia()
    End Sub


End Class
