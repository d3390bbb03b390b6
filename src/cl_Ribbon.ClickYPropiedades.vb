' Routes clicks from the C1 ribbon controls to this class's events, and offers lookups by numeric
' ID or by name over the option list ListaID that read and change each control's enabled, text,
' pressed and visible state. prc_BotonClick filters the sender, checks that its tab is visible
' and, for a contextual tab, selected, then finds the sender's entry in ListaID and raises
' Ribbon_Click. Every property goes through MiOpcion, a linear scan of ListaID, and most of them
' check that the entry exists and swallow errors, falling back to False or an empty string.
' Dispose detaches the handlers on each control, frees button images, disposes every registered
' control and the ribbon, then empties and releases ListaID, F_ID and F_IDAux.
Imports C1.Win.C1Ribbon

Partial Public Class cl_Ribbon
    Implements IDisposable

    ''' <summary>
    ''' Raised for every accepted click with the matching option entry, whichever ID range the entry
    ''' falls in.
    ''' </summary>
    Public Event Ribbon_Click As Ribbon_ClickEventHandler
    ''' <summary>
    ''' Raised by prc_OpcionConsulta, pairing an option entry with a search string.
    ''' </summary>
    Public Event Ribbon_Consulta As Ribbon_ConsultaEventHandler

#Region " identifica la opcion Pulsada. Gestiona controles como una unica opcion"

    'Como las opciones pulsadas deben pintar contra un control nunca 
    'lanzare el evento que deseo del control. Lo lanzare contra su contenedor
    'ahi que utilizar  una colección mas para saber que control esta incluido
    'en otro contenedor. Asi cuando se  utilizar un splitbutton que realmente
    '. esta recogido por el evento click del control contenedor recogo que en el 
    'contenedor. 


    Public Sub prc_BotonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Only buttons, groups (through their dialog launcher) and split buttons go on; any other
        ' sender returns without raising anything.
        If Not (TypeOf sender Is RibbonButton OrElse TypeOf sender Is RibbonGroup OrElse TypeOf sender Is RibbonSplitButton) Then
            Exit Sub
        End If

        ' sender is typed Object, so Tab is resolved late-bound at run time; a click from a
        ' control on a hidden tab is dropped here.
        If sender.Tab.Visible = False Then
            Exit Sub
        End If


        Dim oMenu As OpcionesMenu


        ' A click on a contextual tab counts only while that tab is selected. A control on any
        ' other tab finds no entry here and is not checked.
        oMenu = (From c As OpcionesMenu In ListaID Where (c.Tipo = OpcionesMenu.TipoControl.tTabContext AndAlso c.Objeto.Tabs(0) Is sender.Tab)).FirstOrDefault

        If oMenu.Tipo = OpcionesMenu.TipoControl.tTabContext Then
            If oMenu.Objeto.Tabs(0).selected = False Then
                Exit Sub
            End If
        End If


        Try
            ' First throws when the sender has no entry in ListaID; the empty Catch turns that
            ' into a silently ignored click. It does the same for any exception thrown by a
            ' Ribbon_Click handler, because RaiseEvent runs inside this Try.
            oMenu = (From c As OpcionesMenu In ListaID Where (c.Objeto Is sender)).First

            ' For example, ID 9999 goes to prc_OpcionSuite, while ID 10000 or higher goes to
            ' prc_OpcionPulsada. Both raise the same Ribbon_Click with the same entry, so the
            ' threshold only decides which private method the click passes through.
            Select Case oMenu.ID
                Case Is < 10000
                    prc_OpcionSuite(oMenu)
                Case Else
                    prc_OpcionPulsada(oMenu)
            End Select

        Catch ex As Exception
        End Try


    End Sub

    Private Sub prc_OpcionSuite(ByVal Opcion As OpcionesMenu)
        RaiseEvent Ribbon_Click(Opcion)
    End Sub
    Private Sub prc_OpcionPulsada(ByVal Opcion As OpcionesMenu)
        RaiseEvent Ribbon_Click(Opcion)
    End Sub
    Private Sub prc_OpcionConsulta(ByVal Opcion As OpcionesMenu, ByVal TextoBusqueda As String)
        RaiseEvent Ribbon_Consulta(Opcion, TextoBusqueda)
    End Sub

    ''' <summary>
    ''' Runs the managed cleanup and tells the garbage collector not to call a finalizer for this
    ''' object.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Overloads Sub Dispose(ByVal Disposing As Boolean)
        ' The Disposed flag makes a second call do nothing. The flag is also set when Disposing is
        ' False, in which case nothing is released.
        If Not Disposed Then
            If Disposing Then

                handle.Dispose()


                'Quito los enlaces de eventos de cada control pintado
                Dim oTab As RibbonTab
                ' Walks tabs, groups and items to detach each handler with the same delegate
                ' target, so the controls stop calling back into this object. This has to run
                ' before the tabs are cleared further down, because it enumerates them.
                For Each oTab In MiRibbon.Tabs
                    RemoveHandler oTab.Select, AddressOf prc_TabSeleccionada

                    Dim oGrp As RibbonGroup
                    For Each oGrp In oTab.Groups
                        RemoveHandler oGrp.DialogLauncherClick, AddressOf prc_BotonClick
                        Dim oItem As RibbonItem
                        For Each oItem In oGrp.Items
                            ' Color pickers are matched first and left untouched, so none of the
                            ' later branches applies to them.
                            If TypeOf oItem Is RibbonColorPicker Then
                            ElseIf TypeOf oItem Is RibbonEditBox Then
                                RemoveHandler CType(oItem, RibbonEditBox).KeyPress, AddressOf prc_MiTipoConsulta_KeyPress
                            ElseIf TypeOf oItem Is RibbonButton Then
                                RemoveHandler CType(oItem, RibbonButton).Click, AddressOf prc_BotonClick
                                ' Each button-like type frees its small and large images, skipping
                                ' any that are Nothing.
                                If Not CType(oItem, RibbonButton).SmallImage Is Nothing Then
                                    CType(oItem, RibbonButton).SmallImage.Dispose()
                                End If
                                If Not CType(oItem, RibbonButton).LargeImage Is Nothing Then
                                    CType(oItem, RibbonButton).LargeImage.Dispose()
                                End If

                            ElseIf TypeOf oItem Is RibbonToggleButton Then
                                RemoveHandler CType(oItem, RibbonToggleButton).Click, AddressOf prc_BotonClick
                                If Not CType(oItem, RibbonToggleButton).SmallImage Is Nothing Then
                                    CType(oItem, RibbonToggleButton).SmallImage.Dispose()
                                End If
                                If Not CType(oItem, RibbonToggleButton).LargeImage Is Nothing Then
                                    CType(oItem, RibbonToggleButton).LargeImage.Dispose()
                                End If

                            ElseIf TypeOf oItem Is RibbonSplitButton Then
                                RemoveHandler CType(oItem, RibbonSplitButton).Click, AddressOf prc_BotonClick
                                RemoveHandler CType(oItem, RibbonSplitButton).DropDown, AddressOf prc_DropDownSplit

                                If Not CType(oItem, RibbonSplitButton).SmallImage Is Nothing Then
                                    CType(oItem, RibbonSplitButton).SmallImage.Dispose()
                                End If
                                If Not CType(oItem, RibbonSplitButton).LargeImage Is Nothing Then
                                    CType(oItem, RibbonSplitButton).LargeImage.Dispose()
                                End If

                                Dim oButSplit As Object
                                ' Items inside a split button have their own Click handler plus
                                ' owner-draw DrawItem and MeasureItem handlers, and both of the
                                ' latter point to the one drawing routine. Items that are not
                                ' RibbonButton are skipped.
                                For Each oButSplit In CType(oItem, RibbonSplitButton).Items
                                    If TypeOf oButSplit Is RibbonButton Then
                                        RemoveHandler CType(oButSplit, RibbonButton).Click, AddressOf prc_BotonClick
                                        RemoveHandler CType(oButSplit, RibbonButton).DrawItem, AddressOf prc_DibujaBotonEnSplit
                                        RemoveHandler CType(oButSplit, RibbonButton).MeasureItem, AddressOf prc_DibujaBotonEnSplit
                                        If Not CType(oButSplit, RibbonButton).SmallImage Is Nothing Then
                                            CType(oButSplit, RibbonButton).SmallImage.Dispose()
                                        End If
                                        If Not CType(oButSplit, RibbonButton).LargeImage Is Nothing Then
                                            CType(oButSplit, RibbonButton).LargeImage.Dispose()
                                        End If
                                    End If
                                Next

                            ElseIf TypeOf oItem Is RibbonMenu Then

                                RemoveHandler CType(oItem, RibbonMenu).DropDown, AddressOf prc_DropDownMenu

                                If Not CType(oItem, RibbonMenu).SmallImage Is Nothing Then
                                    CType(oItem, RibbonMenu).SmallImage.Dispose()
                                End If
                                If Not CType(oItem, RibbonMenu).LargeImage Is Nothing Then
                                    CType(oItem, RibbonMenu).LargeImage.Dispose()
                                End If

                                Dim oButMenu As Object
                                ' Buttons held in a drop-down menu are unhooked and freed the same
                                ' way as split-button items.
                                For Each oButMenu In CType(oItem, RibbonMenu).Items
                                    If TypeOf oButMenu Is RibbonButton Then
                                        RemoveHandler CType(oButMenu, RibbonButton).Click, AddressOf prc_BotonClick
                                        RemoveHandler CType(oButMenu, RibbonButton).DrawItem, AddressOf prc_DibujaBotonEnSplit
                                        RemoveHandler CType(oButMenu, RibbonButton).MeasureItem, AddressOf prc_DibujaBotonEnSplit
                                        If Not CType(oButMenu, RibbonButton).SmallImage Is Nothing Then
                                            CType(oButMenu, RibbonButton).SmallImage.Dispose()
                                        End If
                                        If Not CType(oButMenu, RibbonButton).LargeImage Is Nothing Then
                                            CType(oButMenu, RibbonButton).LargeImage.Dispose()
                                        End If
                                    End If
                                Next


                            End If

                        Next

                    Next

                Next


                Dim op As OpcionesMenu
                ' Disposes each registered control through late binding. The per-entry Try keeps
                ' one failing dispose from stopping the rest, and entries with no control are
                ' skipped.
                For Each op In ListaID
                    Try
                        If Not (op.Objeto Is Nothing) Then
                            op.Objeto.dispose()
                        End If
                    Catch ex As Exception

                    End Try
                Next

                ' The tabs and the ribbon are released after the individual controls. The three
                ' lists are then emptied and set to Nothing, so a later property read that reaches
                ' ListaID fails and, where a Try surrounds it, returns its default.
                MiRibbon.Tabs.ClearAndDisposeTabs()
                MiRibbon.Dispose()
                F_IDAux.Clear()
                F_IDAux = Nothing

                F_ID.Clear()
                F_ID = Nothing

                ListaID.Clear()
                ListaID = Nothing


            End If
        End If

        Disposed = True

    End Sub

#Region "Finalizador que libera recursos no gestionados"


    ' propiedad de tipo Handle que se utilizará para contener y manejar 
    ' el puntero no gestionado


#End Region


#End Region


#Region " metodos. Acciones. Propiedades........"
    ''' <summary>
    ''' Scans ListaID in order and returns the first entry with this ID, so with duplicate IDs the
    ''' earlier entry wins. Most callers check Count first, so they never look up an ID that is
    ''' missing.
    ''' </summary>
    Private Function MiOpcion(ByVal ID As Integer) As OpcionesMenu
        Return (From k As OpcionesMenu In ListaID Where k.ID = ID Take 1)(0)
    End Function
    ''' <summary>
    ''' Same scan keyed on Nombre; with duplicate names, the first match wins.
    ''' </summary>
    Private Function MiOpcion(ByVal Nombre As String) As OpcionesMenu
        Return (From k As OpcionesMenu In ListaID Where k.Nombre = Nombre Take 1)(0)
    End Function


    ''' <summary>
    ''' Because this is the Default property, the class can be indexed directly, for example
    ''' obj(10005) or obj("name"). There is no Try here, so lookup errors reach the caller.
    ''' </summary>
    Default Public ReadOnly Property OpcionMenu(ByVal ID As Integer) As OpcionesMenu
        Get
            Return MiOpcion(ID)
        End Get

    End Property

    Default Public ReadOnly Property OpcionMenu(ByVal Nombre As String) As OpcionesMenu
        Get
            Return MiOpcion(Nombre)
        End Get

    End Property

    Public ReadOnly Property Control(ByVal ID As Integer) As Clase_BotonRibbon
        Get
            ' A new Clase_BotonRibbon is built around the entry on every read, so two reads give
            ' two distinct objects.
            Return New Clase_BotonRibbon(MiOpcion(ID))
        End Get
    End Property


    Public ReadOnly Property Control(ByVal Nombre As String) As Clase_BotonRibbon
        Get
            Return New Clase_BotonRibbon(MiOpcion(Nombre))
        End Get
    End Property


    Public Property Activo(ByVal ID As Integer) As Boolean
        Get
            ' ID 0 counts as no option and returns False without scanning the list.
            If ID = 0 Then
                Return False
            Else
                Try
                    ' The Count check avoids looking up a missing ID. Both the missing case and
                    ' any late-bound failure on enabled read as False.
                    If (From k As OpcionesMenu In ListaID Where k.ID = ID).Count = 0 Then
                        Return False
                    End If


                    Return MiOpcion(ID).Objeto.enabled
                Catch ex As Exception
                    Return False
                End Try
            End If

        End Get
        Set(value As Boolean)
            ' An ID of 0, an unknown ID and any error are all ignored silently, so a failed change
            ' leaves no trace.
            If ID <> 0 Then
                Try
                    If (From k As OpcionesMenu In ListaID Where k.ID = ID).Count > 0 Then
                        MiOpcion(ID).Objeto.enabled = value
                    End If

                Catch ex As Exception
                End Try
            End If
        End Set
    End Property


    ''' <summary>
    ''' Mirrors Activo, but reads and writes the control's text and falls back to an empty string.
    ''' </summary>
    Public Property Texto(ByVal ID As Integer) As String
        Get
            If ID = 0 Then
                Return ""
            Else
                Try
                    If (From k As OpcionesMenu In ListaID Where k.ID = ID).Count = 0 Then
                        Return ""
                    End If


                    Return MiOpcion(ID).Objeto.text
                Catch ex As Exception
                    Return ""
                End Try
            End If

        End Get
        Set(value As String)
            If ID <> 0 Then
                Try
                    If (From k As OpcionesMenu In ListaID Where k.ID = ID).Count > 0 Then
                        MiOpcion(ID).Objeto.Text = value
                    End If

                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' The name-keyed twin: an empty name is treated like ID 0, and an unknown name reads as an
    ''' empty string.
    ''' </summary>
    Public Property Texto(ByVal Nombre As String) As String
        Get
            If Nombre = "" Then
                Return ""
            Else
                Try
                    If (From k As OpcionesMenu In ListaID Where k.Nombre = Nombre).Count = 0 Then
                        Return ""
                    End If
                    Return MiOpcion(Nombre).Objeto.text
                Catch ex As Exception
                    Return ""
                End Try
            End If

        End Get
        Set(value As String)
            If Nombre <> "" Then
                Try
                    If (From k As OpcionesMenu In ListaID Where k.Nombre = Nombre).Count > 0 Then
                        MiOpcion(Nombre).Objeto.Text = value
                    End If

                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as the ID version, but keyed on Nombre; an empty or unknown name reads False
    ''' and is ignored when set.
    ''' </summary>
    Public Property Activo(ByVal Nombre As String) As Boolean
        Get
            If Nombre = "" Then
                Return False
            Else
                Try
                    If (From k As OpcionesMenu In ListaID Where k.Nombre = Nombre).Count = 0 Then
                        Return False
                    End If
                    Return MiOpcion(Nombre).Objeto.enabled
                Catch ex As Exception
                    Return False
                End Try
            End If

        End Get
        Set(value As Boolean)
            If Nombre <> "" Then
                Try
                    If (From k As OpcionesMenu In ListaID Where k.Nombre = Nombre).Count > 0 Then
                        MiOpcion(Nombre).Objeto.enabled = value
                    End If

                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    Public Property Presionado(ByVal Nombre As String) As Boolean
        Get
            If Nombre = "" Then
                Return False
            Else
                Try
                    ' Only toggle buttons, either on the ribbon or in a pop-up, have a Pressed
                    ' state; every other type reads False. There is no Count check here, so an
                    ' unknown name relies on the Catch to give False. Each MiOpcion call rescans
                    ' ListaID, up to four times per read.
                    If MiOpcion(Nombre).Tipo = OpcionesMenu.TipoControl.tToggleButton Or MiOpcion(Nombre).Tipo = OpcionesMenu.TipoControl.tToggleButtonEnPopUp Then
                        If Not (MiOpcion(Nombre).Objeto Is Nothing) Then
                            Return MiOpcion(Nombre).Objeto.Pressed
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                Catch ex As Exception
                    Return False
                End Try
            End If

        End Get
        Set(value As Boolean)
            If Nombre <> "" Then
                Try
                    ' Pressed is written only for the two toggle types; any other type is left
                    ' unchanged, and errors are swallowed.
                    If MiOpcion(Nombre).Tipo = OpcionesMenu.TipoControl.tToggleButton Or MiOpcion(Nombre).Tipo = OpcionesMenu.TipoControl.tToggleButtonEnPopUp Then
                        MiOpcion(Nombre).Objeto.Pressed = value
                    End If
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Follows the Activo pattern, but on the control's visible flag: ID 0, an unknown ID or any
    ''' error reads False.
    ''' </summary>
    Public Property Visible(ByVal ID As Integer) As Boolean
        Get
            If ID = 0 Then
                Return False
            Else
                Try
                    If (From k As OpcionesMenu In ListaID Where k.ID = ID).Count = 0 Then
                        Return False
                    End If


                    Return MiOpcion(ID).Objeto.visible
                Catch ex As Exception
                    Return False
                End Try
            End If

        End Get
        Set(value As Boolean)
            If ID <> 0 Then
                Try
                    If (From k As OpcionesMenu In ListaID Where k.ID = ID).Count > 0 Then
                        MiOpcion(ID).Objeto.visible = value
                    End If

                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Visibility by name. An empty or unknown name reads False and is ignored when set.
    ''' </summary>
    Public Property Visible(ByVal Nombre As String) As Boolean
        Get
            If Nombre = "" Then
                Return False
            Else
                Try
                    If (From k As OpcionesMenu In ListaID Where k.Nombre = Nombre).Count = 0 Then
                        Return False
                    End If
                    Return MiOpcion(Nombre).Objeto.visible
                Catch ex As Exception
                    Return False
                End Try
            End If

        End Get
        Set(ByVal value As Boolean)

            If Nombre <> "" Then
                Try
                    ' Uses a lambda form of the same name filter; the entry's visibility changes
                    ' only when at least one entry matches.
                    If Me.ListaID.Where(Function(Opc As OpcionesMenu) Opc.Nombre = Nombre).Count > 0 Then
                        Me.MiOpcion(Nombre).Objeto.visible = value
                    End If
                Catch ex As Exception
                End Try
            End If
        End Set

    End Property


#End Region



End Class
