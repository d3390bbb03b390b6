''' <summary>
''' A host of the library: a form with the ribbon at its top, built from the shipped menus, and
''' the side tab that closes it. The ribbon's clicks and queries are shown in a label.
''' </summary>
Public Class FormEjemplo
    Inherits Form

    Private WithEvents Menu As cl_Ribbon
    Private WithEvents Cierre As New cl_CierreLateral
    Private ReadOnly Etiqueta As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter,
                                                 .Text = "Busque una opción arriba a la derecha, o pulse Ctrl+F5 (Artículos)."}

    Public Sub New()
        Text = "Ejemplo"
        ClientSize = New Size(760, 360)
        KeyPreview = True
        Dim Ribbon As New C1Ribbon With {.Dock = DockStyle.Top, .Height = 110}
        Controls.Add(Etiqueta)
        Controls.Add(Ribbon)
        Menu = New cl_Ribbon(Ribbon, "", "", False, "", "0;116;200")
        Menu.prc_TabsVisibles(cl_Ribbon.TabsVisibles.Gestion)
    End Sub

    Private Sub Menu_Ribbon_Click(ByVal Opcion As OpcionesMenu) Handles Menu.Ribbon_Click
        Etiqueta.Text = "Pulsada: " & Opcion.Descripcion & " (" & Opcion.ID & ")"
    End Sub

    Private Sub Menu_Ribbon_Consulta(ByVal Opcion As OpcionesMenu, ByVal TextoBusqueda As String) Handles Menu.Ribbon_Consulta
        Etiqueta.Text = "Consulta " & Opcion.Descripcion & ": " & TextoBusqueda
    End Sub

    Private Sub FormEjemplo_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Menu.Ribbon_KeyDown(e)
    End Sub

    ''' <summary>Keeps the side tab at the middle of the form's right edge.</summary>
    Private Sub prc_ColocaCierre(sender As Object, e As EventArgs) Handles Me.Shown, Me.Move, Me.Resize
        If Not Visible Then Exit Sub
        If Not Cierre.Visible Then Cierre.Show(Me)
        Cierre.Location = PointToScreen(New Point(ClientSize.Width - Cierre.Width, ClientSize.Height \ 2 - 25))
    End Sub

    Private Sub Cierre_prc_CierreForm(sender As Object, e As EventArgs) Handles Cierre.prc_CierreForm
        Close()
    End Sub

    Public Shared Sub Main()
        Application.Run(New FormEjemplo)
    End Sub

End Class
