' Runs the ribbon's search box and keyboard shortcuts, shows or hides the separator in front of a
' ribbon item, and wraps ribbon elements in small helper classes. Typing in txtBUS restarts a
' timer; when the timer fires, cmbBUS lists matches for the typed text, and picking one goes
' through the same prc_BotonClick path as a button click. Ribbon_KeyDown sends a key combination
' to the first registered option whose control carries it. The handlers share two flags:
' mPerderFoco decides whether losing focus may close the list, and V_ComboCerrado decides whether
' releasing a key may restart the timer.
Imports C1.Win.C1Ribbon
Imports sWELTEVAN
Imports C1.C1Zip

Partial Public Class cl_Ribbon
    Implements IDisposable

    ''' <summary>
    ''' Callback signature for handing over a C1Ribbon control.
    ''' </summary>
    Public Delegate Sub AsignarRibbonDelegado(ByVal RibbonAsociado As C1.Win.C1Ribbon.C1Ribbon)

    ''' <summary>
    ''' The values are widely spaced and not consecutive, so they cannot be used as list indexes;
    ''' sNONE is the only zero member.
    ''' </summary>
    Public Enum ContextTabs As Integer
        sNONE = 0
        GestionArticulos = 15000
        GestionClientes = 15200
        GestionProveedores = 15400
        GestionPresupuestos = 15700
        GestionPedidosClientes = 15900
        GestionAlbaranes = 16100
        GestionFacturas = 16300
        GestionAbonos = 16500
        GestionPedidosProveedores = 16700
        GestionEntradas = 16900
        GestionFacturasRecibidas = 17100
        GestionDevoluciones = 17300
        GestionBienesInversion = 17500
        GestionLibroFacturasEmitidas = 17700
        GestionLibroFacturasRecibidas = 17900
        EstimaSOLFacturas = 18100
        GestionSII = 18300
        ContabilidadEfectosCobrar = 35000
        ContabilidadEfectosPagar = 35200
        ContabilidadPresupuestosCuentasAsignacion = 37500
        LaboralTrabajadores = 43500
        LaboralTrabajadoresContratos = 44000
        LaboralNominas = 44500
        LaboralIncapacidadesTemporales = 45000
        LaboralAcumulados = 45500
        LaboralRetribucionesEspeciales = 46000
        LaboralAusencias = 46500
        GestionServicios = 53000
        GestionGastos = 55000
        Veriricacion = 71000
    End Enum

    ''' <summary>
    ''' Members have no explicit values, so they number from 0 (Suite) up to 6 (EstimaSOL).
    ''' </summary>
    Enum TabsVisibles
        Suite
        Contabilidad
        Gestion
        Laboral
        TPV
        GestorSOL
        EstimaSOL
    End Enum

    ''' <summary>
    ''' The list closes only when neither the combo nor its item list took the focus. While
    ''' Temporizador_Tick is showing items, mPerderFoco is False, so the focus moves it causes do
    ''' not close the list again.
    ''' </summary>
    Private Sub txtBUS_LostFocus(sender As Object, e As EventArgs) Handles txtBUS.LostFocus

        If Me.mPerderFoco = True Then
            If Not Me.cmbBUS.ContainsFocus AndAlso Me.cmbBUS.mItemsCombo IsNot Nothing Then
                If Not Me.cmbBUS.mItemsCombo.ContainsFocus Then
                    Me.cmbBUS.prc_CierraItems()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Any key press stops the pending timer and cancels a load in progress, so the search waits
    ''' until the user pauses.
    ''' </summary>
    Private Sub txtBUS_KeyDown(sender As Object, e As KeyEventArgs) Handles txtBUS.KeyDown

        Me.Temporizador.Enabled = False
        Me.V_ComboCerrado = False

        Call cmbBUS.prc_CancelarCarga()

        If e.KeyCode = Keys.Escape Then

            ' Marking the list as closed stops the KeyUp that follows from restarting the timer.
            Me.V_ComboCerrado = True

            'Para que no se cierre el formularios
            e.SuppressKeyPress = True

            'Cerramos lista y límpiamos texto buscado
            Me.txtBUS.Text = ""
            cmbBUS.prc_CierraItems()

        End If

    End Sub

    ''' <summary>
    ''' Clearing the box closes the list and marks it closed. Any other text restarts the timer,
    ''' unless Escape closed the list on the matching KeyDown.
    ''' </summary>
    Private Sub txtBUS_KeyUp(sender As Object, e As KeyEventArgs) Handles txtBUS.KeyUp

        If Me.txtBUS.Text = "" Then
            Me.V_ComboCerrado = True
            cmbBUS.prc_CierraItems()
        End If

        ' Because KeyDown always disables the timer, enabling it here starts the interval again
        ' from zero. Each keystroke delays the search.
        If Me.V_ComboCerrado = False Then
            Me.Temporizador.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Fires once per pause in typing, because the timer turns itself off. Focus goes back to
    ''' txtBUS so the user can keep typing while the list is open.
    ''' </summary>
    Private Sub Temporizador_Tick(sender As Object, e As EventArgs) Handles Temporizador.Tick

        Me.mPerderFoco = False
        Me.Temporizador.Enabled = False
        Me.cmbBUS.prc_MostrarItems(Me.txtBUS.Text)
        Me.txtBUS.Focus()
        Me.mPerderFoco = True
    End Sub

    ''' <summary>
    ''' Sends focus straight back to the text box, so keystrokes always arrive through the txtBUS
    ''' handlers.
    ''' </summary>
    Private Sub cmbBUS_GotFocus(sender As Object, e As EventArgs) Handles cmbBUS.GotFocus

        Me.txtBUS.Focus()

    End Sub

    ''' <summary>
    ''' Clears the box and closes the list before running the option. DoEvents lets the close and
    ''' the focus changes finish first.
    ''' </summary>
    Private Sub cmbBUS_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbBUS.SelectedIndexChanged

        Try
            Me.txtBUS.Text = ""
            cmbBUS.prc_CierraItems()
            Application.DoEvents()
            Dim seleccionado As Integer = Me.cmbBUS.Seleccionado
            ' Zero or a negative value means nothing usable was picked, and no action runs.
            If seleccionado > 0 Then
                Dim opc As OpcionesMenu = Me.MiOpcion(seleccionado)
                Me.prc_BotonClick(opc.Objeto, New EventArgs)
            End If

        Catch ex As Exception
            'Para que no de problemas el cambio de lista al perder el foco 
        End Try

    End Sub

#Region "EventosButons"


    ''' <summary>
    ''' Only options with a non-empty ShortCut string are checked. KeyData includes the modifier
    ''' keys, so Ctrl+F only matches a control whose ShortcutKeys is Ctrl+F. The first match runs
    ''' and ends the loop, so if two controls share a combination, the one earlier in ListaID wins.
    ''' Control types other than the three below are ignored, and any exception is swallowed.
    ''' </summary>
    Public Sub Ribbon_KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        If ListaID IsNot Nothing Then
            Try
                Dim lst = ListaID.Where(Function(Opc As OpcionesMenu) Opc.ShortCut <> "")

                For Each Opc As OpcionesMenu In lst
                    If TypeOf Opc.Objeto Is RibbonButton Then
                        With CType(Opc.Objeto, RibbonButton)
                            ' Controls without shortcut keys are skipped, so a bare key press
                            ' never triggers them.
                            If .ShortcutKeys <> Nothing AndAlso .ShortcutKeys = e.KeyData Then
                                Me.prc_BotonClick(Opc.Objeto, New EventArgs)
                                e.Handled = True
                                Exit For
                            End If
                        End With
                    ElseIf TypeOf Opc.Objeto Is RibbonToggleButton Then
                        With CType(Opc.Objeto, RibbonToggleButton)
                            If .ShortcutKeys <> Nothing AndAlso .ShortcutKeys = e.KeyData Then
                                Me.prc_BotonClick(Opc.Objeto, New EventArgs)
                                e.Handled = True
                                Exit For
                            End If
                        End With
                    ElseIf TypeOf Opc.Objeto Is RibbonSplitButton Then
                        With CType(Opc.Objeto, RibbonSplitButton)
                            If .ShortcutKeys <> Nothing AndAlso .ShortcutKeys = e.KeyData Then
                                Me.prc_BotonClick(Opc.Objeto, New EventArgs)
                                e.Handled = True
                                Exit For
                            End If
                        End With
                    End If
                Next

            Catch ex As Exception
            End Try
        End If

    End Sub


#End Region

#Region " Visibilidad de botones y separadores "



    ''' <summary>
    ''' ID 0 is ignored. Checking that the ID exists first means an unknown ID does nothing instead
    ''' of reaching MiOpcion.
    ''' </summary>
    Public WriteOnly Property VisibleSeparador(ByVal ID As Integer) As Boolean
        Set(ByVal value As Boolean)

            If ID <> 0 Then
                Try
                    If Me.ListaID.Where(Function(Opc As OpcionesMenu) Opc.ID = ID).Count > 0 Then
                        Me.prc_VisibleSeparador(Me.MiOpcion(ID).Objeto, value)
                    End If
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same as the ID overload, but looks the option up by Nombre; an empty name is ignored.
    ''' </summary>
    Public WriteOnly Property VisibleSeparador(ByVal Nombre As String) As Boolean
        Set(ByVal value As Boolean)

            If Nombre <> "" Then
                Try
                    If Me.ListaID.Where(Function(Opc As OpcionesMenu) Opc.Nombre = Nombre).Count > 0 Then
                        Me.prc_VisibleSeparador(Me.MiOpcion(Nombre).Objeto, value)
                    End If
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property


    ''' <summary>
    ''' Finds the item inside its own group and changes the visibility of the item just before it,
    ''' if that item is a separator. ItemAnterior trails the loop index by one. For example, with
    ''' items [btnA, separator, btnB], reaching btnB at index 2 gives ItemAnterior = 1, and that
    ''' separator is shown or hidden. The first item in a group has nothing before it, so nothing
    ''' changes. Items are matched by Name. If the preceding item is not a separator, the loop goes
    ''' on and may match a later item with the same name.
    ''' </summary>
    Private Sub prc_VisibleSeparador(ByVal Opcion As Object, ByVal value As Boolean)

        ' If Opcion is not a RibbonItem, this cast throws; the calling property catches it.
        Dim oGrupo As RibbonGroup = CType(Opcion, RibbonItem).Group

        Dim ItemAnterior As Integer = -1
        For Each oItem As RibbonItem In oGrupo.Items
            If CType(Opcion, RibbonItem).Name = oItem.Name And ItemAnterior >= 0 Then
                If TypeOf oGrupo.Items(ItemAnterior) Is RibbonSeparator Then
                    oGrupo.Items(ItemAnterior).Visible = value
                    Return
                End If
            End If
            ItemAnterior += 1
        Next

    End Sub

#End Region

End Class

''' <summary>
''' Gives one uniform Text/Description/ToolTip view over an option, whatever kind of ribbon control
''' its Objeto holds.
''' </summary>
Public Class Clase_BotonRibbon
    Private MiOpcion As OpcionesMenu
    Public Sub New(ByRef Opcion As OpcionesMenu)
        Me.MiOpcion = Opcion
    End Sub

    Public Property Text As String
        Get
            ' A menu or split button is handled directly. Anything else is tried as a
            ' RibbonButton, and a failed cast returns an empty string.
            If TypeOf Me.MiOpcion.Objeto Is RibbonMenu Then
                Return CType(Me.MiOpcion.Objeto, RibbonMenu).Text
            ElseIf TypeOf Me.MiOpcion.Objeto Is RibbonSplitButton Then
                Return CType(Me.MiOpcion.Objeto, RibbonSplitButton).Text
            Else
                Try
                    Return CType(Me.MiOpcion.Objeto, RibbonButton).Text
                Catch ex As Exception
                    Return ""
                End Try
            End If
        End Get
        Set(ByVal value As String)
            If TypeOf Me.MiOpcion.Objeto Is RibbonMenu Then
                CType(Me.MiOpcion.Objeto, RibbonMenu).Text = value
            ElseIf TypeOf Me.MiOpcion.Objeto Is RibbonSplitButton Then
                CType(Me.MiOpcion.Objeto, RibbonSplitButton).Text = value
            Else
                Try
                    CType(Me.MiOpcion.Objeto, RibbonButton).Text = value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property


    Public Property Description As String
        Get
            If TypeOf Me.MiOpcion.Objeto Is RibbonMenu Then
                Return CType(Me.MiOpcion.Objeto, RibbonMenu).Description
            ElseIf TypeOf Me.MiOpcion.Objeto Is RibbonSplitButton Then
                Return CType(Me.MiOpcion.Objeto, RibbonSplitButton).Description
            Else
                Try
                    Return CType(Me.MiOpcion.Objeto, RibbonButton).Description
                Catch ex As Exception
                    Return ""
                End Try
            End If
        End Get
        Set(ByVal value As String)
            If TypeOf Me.MiOpcion.Objeto Is RibbonMenu Then
                CType(Me.MiOpcion.Objeto, RibbonMenu).Description = value
            ElseIf TypeOf Me.MiOpcion.Objeto Is RibbonSplitButton Then
                CType(Me.MiOpcion.Objeto, RibbonSplitButton).Description = value
            Else
                Try
                    CType(Me.MiOpcion.Objeto, RibbonButton).Description = value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    Public Property ToolTip As String
        Get
            If TypeOf Me.MiOpcion.Objeto Is RibbonMenu Then
                Return CType(Me.MiOpcion.Objeto, RibbonMenu).ToolTip
            ElseIf TypeOf Me.MiOpcion.Objeto Is RibbonSplitButton Then
                Return CType(Me.MiOpcion.Objeto, RibbonSplitButton).ToolTip
            Else
                Try
                    Return CType(Me.MiOpcion.Objeto, RibbonButton).ToolTip
                Catch ex As Exception
                    Return ""
                End Try
            End If
        End Get
        Set(ByVal value As String)
            ' Wraps the tooltip in markup, with the current Description as a bold heading and the
            ' given text in an indented block. Set Description before ToolTip, because the heading
            ' is copied in at this point. The getter then returns this markup, not the plain text
            ' that was passed in.
            Dim vDescripcion As String = "<table><tr>" & _
                                              "    <td><parm></parm></td>" & _
                                              "    <td><b><parm>" & Description & "</parm></b></td>" & _
                                              "  </tr></table>" & _
                                              "  <parm></parm>" & _
                                              "  <div style='margin:1 12'><parm>" & _
                                              "    " & value & "" & _
                                              "  </parm></div>" & _
                                              "  <parm></parm><table><tr>" & _
                                              "    <td><parm></parm></td>" & _
                                              "    <td><b><parm></parm></b></td>" & _
                                              "  </tr></table>"
            If TypeOf Me.MiOpcion.Objeto Is RibbonMenu Then
                CType(Me.MiOpcion.Objeto, RibbonMenu).ToolTip = vDescripcion
            ElseIf TypeOf Me.MiOpcion.Objeto Is RibbonSplitButton Then
                CType(Me.MiOpcion.Objeto, RibbonSplitButton).ToolTip = vDescripcion
            Else
                ' For a control that is not a button, the cast fails and the tooltip is left
                ' unchanged.
                Try
                    CType(Me.MiOpcion.Objeto, RibbonButton).ToolTip = vDescripcion
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads and replaces the control stored in the wrapped option, and the other properties use
    ''' it.
    ''' </summary>
    Public Property Objeto As Object
        Get
            Return Me.MiOpcion.Objeto
        End Get
        Set(ByVal value As Object)
            Me.MiOpcion.Objeto = value
        End Set
    End Property


End Class

''' <summary>
''' Hosts the search control that ControlBusqueda builds for the given cl_Ribbon and text color, so
''' it can sit inside the ribbon.
''' </summary>
Public Class Clase_RibbonTextBusqueda
    Inherits RibbonControlHost
    Public Sub New(ByVal Clase_Ribbon As cl_Ribbon, ByVal ColorText As Color)
        MyBase.New(ControlBusqueda.fnc_ControlBusqueda(Clase_Ribbon, ColorText))
    End Sub

End Class

''' <summary>
''' Hosts any control in the ribbon, and keeps it in cControlAux so callers can reach it with its
''' own type.
''' </summary>
Public Class Clase_RibbonControlPersonalizado
    Inherits RibbonControlHost
    Public cControlAux As Control
    Public Sub New(ByVal ControlPersonalizado As Control)
        MyBase.New(ControlPersonalizado)
        Me.cControlAux = ControlPersonalizado
    End Sub
End Class
