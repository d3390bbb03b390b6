Namespace Global.sWELTEVAN

    ''' <summary>
    ''' Builds the ribbon's search box: a panel holding the text box and the list of matches.
    ''' </summary>
    Friend Module ControlBusqueda

        ''' <summary>
        ''' Stores the panel, text box and list in the ribbon's WithEvents fields, so its handlers
        ''' receive their events, and returns the panel to be hosted on the ribbon.
        ''' </summary>
        Friend Function fnc_ControlBusqueda(ByVal Clase_Ribbon As FormsWELTEVAN.cl_Ribbon, ByVal ColorText As Color) As Control
            Dim Panel As New Panel With {.Size = New Size(220, 22)}
            Dim Texto As New TextBox With {.Dock = DockStyle.Fill, .ForeColor = ColorText}
            Dim Lista As New cmbCOM With {.Dock = DockStyle.Bottom, .Height = 0}
            Panel.Controls.Add(Texto)
            Panel.Controls.Add(Lista)
            Clase_Ribbon.panBUS = Panel
            Clase_Ribbon.txtBUS = Texto
            Clase_Ribbon.cmbBUS = Lista
            Return Panel
        End Function

    End Module

    ''' <summary>
    ''' The list of options whose text holds the search text. It sits under the search text box,
    ''' and the matches are shown in mItemsCombo, placed on the form just below it.
    ''' </summary>
    Public Class cmbCOM
        Inherits Control

        ''' <summary>ID and text of every option that can be searched.</summary>
        Public Valores As New Dictionary(Of Integer, String)
        ''' <summary>ID of the option chosen last.</summary>
        Public Seleccionado As Integer
        Public WithEvents mItemsCombo As ListBox
        Public Event SelectedIndexChanged As EventHandler

        Private mIDs As New List(Of Integer)
        ''' <summary>Counts the listings started or cancelled; a listing stops when it changes.</summary>
        Private mCarga As Integer

        ''' <summary>
        ''' Lists the entries whose text holds Texto, ignoring case. Pending events are handled
        ''' every 50 entries, so a key pressed meanwhile can cancel the listing.
        ''' </summary>
        Public Sub prc_MostrarItems(ByVal Texto As String)
            If mItemsCombo Is Nothing Then mItemsCombo = New ListBox With {.Width = 320}
            mCarga += 1
            Dim Carga As Integer = mCarga
            mItemsCombo.Items.Clear()
            mIDs.Clear()
            For Each Valor In Valores
                If Valor.Value.IndexOf(Texto, StringComparison.CurrentCultureIgnoreCase) >= 0 Then
                    mIDs.Add(Valor.Key)
                    mItemsCombo.Items.Add(Valor.Value.Replace(vbCrLf, " - "))
                    If mIDs.Count Mod 50 = 0 Then Application.DoEvents()
                    If Carga <> mCarga Then Exit Sub
                End If
            Next
            Dim Formulario As Form = FindForm()
            If Formulario IsNot Nothing Then
                Formulario.Controls.Add(mItemsCombo)
                Dim Punto As Point = Formulario.PointToClient(PointToScreen(Point.Empty))
                mItemsCombo.Location = New Point(Math.Min(Punto.X, Formulario.ClientSize.Width - mItemsCombo.Width), Punto.Y)
                mItemsCombo.Height = mItemsCombo.ItemHeight * Math.Min(mIDs.Count, 10) + 4
                mItemsCombo.BringToFront()
            End If
            mItemsCombo.Visible = mIDs.Count > 0
        End Sub

        Public Sub prc_CierraItems()
            If mItemsCombo IsNot Nothing Then mItemsCombo.Visible = False
        End Sub

        Public Sub prc_CancelarCarga()
            mCarga += 1
        End Sub

        ''' <summary>A click or Enter on an entry chooses it.</summary>
        Private Sub mItemsCombo_Click(sender As Object, e As EventArgs) Handles mItemsCombo.Click
            If mItemsCombo.SelectedIndex < 0 Then Exit Sub
            Seleccionado = mIDs(mItemsCombo.SelectedIndex)
            RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
        End Sub

        Private Sub mItemsCombo_KeyDown(sender As Object, e As KeyEventArgs) Handles mItemsCombo.KeyDown
            If e.KeyCode = Keys.Enter Then mItemsCombo_Click(sender, e)
        End Sub

    End Class

End Namespace
