' Applies colours and brushes to the ribbon, switches contextual tab groups with their keyboard
' shortcuts, and tints the panBUS panel. prc_AspectoVisualRibbon writes entries of
' MiRibbon.RibbonStyle by numeric enum casts and rebuilds BrochaApp and BrochaForm on every call.
' prc_ActivaTabContext and prc_QuitaTabContext share ListaID and MiOpcion: each hides or shows a
' group's first tab, then maps each item's name to an OpcionesMenu entry and turns its ShortCut
' text into Keys through fnc_ShortCutKeys. prc_FondotxtBUS parses an "R;G;B" string into
' panBUS.BackColor.
Imports System.Windows.Forms
Imports C1.Win.C1Ribbon
Imports C1.Win.C1Command
Imports System.Math


Partial Public Class cl_Ribbon

    Implements IDisposable

#Region " Proceimientos Privados"

#Region " Aspecto "

    ''' <summary>
    ''' Fills brush and colour slots of MiRibbon.RibbonStyle. BrochaHot, BrochaPressed,
    ''' BrochaToggled, BrochaDropDownHotItem, BrochaDropDownPressedItem and BrochaMenuCheckBox must
    ''' already exist, because they are passed as they are. Only BrochaApp and BrochaForm are
    ''' created here.
    ''' </summary>
    Private Sub prc_AspectoVisualRibbon()
        'Menu
        'Caras del menu
        MiRibbon.RibbonStyle.BrushSet.SetBrush(CType(15, StyleBrush), BrochaHot)
        MiRibbon.RibbonStyle.BrushSet.SetBrush(CType(16, StyleBrush), BrochaPressed)
        MiRibbon.RibbonStyle.BrushSet.SetBrush(CType(17, StyleBrush), BrochaToggled)
        MiRibbon.RibbonStyle.BrushSet.SetBrush(CType(31, StyleBrush), BrochaDropDownHotItem)
        MiRibbon.RibbonStyle.BrushSet.SetBrush(CType(32, StyleBrush), BrochaDropDownPressedItem)

        'Bordes de los botontes Hover 
        MiRibbon.RibbonStyle.ColorSet(CType(75, StyleColor)) = Color.FromArgb(162, 162, 162)
        ' Several slots are given the same grey (162,162,162), and the pressed slots below get the
        ' darker (125,125,125).
        MiRibbon.RibbonStyle.ColorSet(CType(78, StyleColor)) = Color.FromArgb(162, 162, 162)
        MiRibbon.RibbonStyle.ColorSet(CType(76, StyleColor)) = Color.FromArgb(162, 162, 162)

        'Bordes de los botontes Pressed 
        MiRibbon.RibbonStyle.ColorSet(CType(124, StyleColor)) = Color.FromArgb(125, 125, 125)
        MiRibbon.RibbonStyle.ColorSet(CType(123, StyleColor)) = Color.FromArgb(125, 125, 125)

        'Bordes de los botontes Checked 
        MiRibbon.RibbonStyle.ColorSet(CType(69, StyleColor)) = Color.FromArgb(162, 162, 162)

        'Menu dropdown 
        MiRibbon.RibbonStyle.ColorSet(CType(45, StyleColor)) = Color.FromArgb(162, 162, 162)
        MiRibbon.RibbonStyle.ColorSet(CType(57, StyleColor)) = Color.FromArgb(125, 125, 125)
        MiRibbon.RibbonStyle.ColorSet(CType(58, StyleColor)) = Color.FromArgb(188, 188, 188)

        ' These two slots take a dark grey and black rather than the lighter greys used for the
        ' dropdown borders above.
        MiRibbon.RibbonStyle.ColorSet(CType(59, StyleColor)) = Color.FromArgb(57, 60, 65)
        MiRibbon.RibbonStyle.ColorSet(CType(60, StyleColor)) = Color.Black

        'CheckBox del menu 
        MiRibbon.RibbonStyle.BrushSet.SetBrush(CType(34, StyleBrush), BrochaMenuCheckBox)
        ' The checkbox brush slot is paired with a black colour slot. The brush comes from a
        ' field, so its colour is set wherever BrochaMenuCheckBox is built.
        MiRibbon.RibbonStyle.ColorSet(CType(27, StyleColor)) = Color.Black

        'DEFINCION DE COLORES PARA FONDOS
        Dim ColorBase As Color = cl_Ribbon.ColorBaseRibbon
        ' Both colours are read through the class name. ColorBase feeds the colour slots and
        ' BrochaApp, while ColorLight is used only for BrochaForm.
        Dim ColorLight As Color = cl_Ribbon.ColorLightRibbon
        'FONDOS PARA LA APP EN GENERAL 
        MiRibbon.RibbonStyle.ColorSet(CType(1, StyleColor)) = ColorBase
        MiRibbon.RibbonStyle.ColorSet(CType(6, StyleColor)) = ColorBase
        MiRibbon.RibbonStyle.ColorSet(CType(20, StyleColor)) = Color.Black
        MiRibbon.RibbonStyle.ColorSet(CType(21, StyleColor)) = Color.Black

        'FONDO PARA LOS FORMUARIOS 
        MiRibbon.RibbonStyle.ColorSet(CType(18, StyleColor)) = Color.White
        MiRibbon.RibbonStyle.ColorSet(CType(25, StyleColor)) = Color.White

        ' The check for Nothing covers the first call. Later calls dispose the previous brush
        ' before the field is replaced, so repeated calls do not pile up undisposed brushes.
        If Not BrochaApp Is Nothing Then
            BrochaApp.Dispose()
        End If
        BrochaApp = New SolidBrush(ColorBase)

        If Not BrochaForm Is Nothing Then
            BrochaForm.Dispose()
        End If
        BrochaForm = New SolidBrush(ColorLight)

        'Caras de la app 
        MiRibbon.RibbonStyle.BrushSet.SetBrush(CType(7, StyleBrush), BrochaApp)
        MiRibbon.RibbonStyle.BrushSet.SetBrush(CType(10, StyleBrush), BrochaApp)
        MiRibbon.RibbonStyle.BrushSet.SetBrush(CType(9, StyleBrush), BrochaApp)

        'Caras del formulario 
        MiRibbon.RibbonStyle.BrushSet.SetBrush(CType(2, StyleBrush), BrochaForm)
        MiRibbon.RibbonStyle.BrushSet.SetBrush(CType(3, StyleBrush), BrochaForm)
    End Sub

#End Region
#End Region

#Region "Proceimientos Publicos"

#Region " PestañasContextuales "

    ''' <summary>
    ''' sNONE returns at once with nothing changed. For any other ID, the requested group ends up
    ''' visible with its first tab selected.
    ''' </summary>
    Public Sub prc_ActivaTabContext(ByVal IDTab As ContextTabs)
        If IDTab = ContextTabs.sNONE Then Exit Sub
        Dim LaOpcion As OpcionesMenu
        ' Entries whose Objeto is Nothing are skipped. Every other contextual group is hidden and
        ' the requested one is shown further down; the rest of the ribbon is left as it is.
        For Each Opc In ListaID.Where(Function(Opcion) Opcion.Objeto IsNot Nothing)
            ' Groups whose ID differs from IDTab are hidden. The requested group is not hidden
            ' here, so it does not flicker.
            If Opc.ID <> IDTab And TypeOf Opc.Objeto Is RibbonContextualTabGroup Then Opc.Objeto.visible = False
            ' Shortcut keys are cleared on every contextual group, the requested one included. The
            ' requested group's keys are set again further down, so hidden contextual groups are
            ' left with none.
            If TypeOf Opc.Objeto Is RibbonContextualTabGroup Then
                ' Only Tabs(0) of each group is walked, and only buttons, toggle buttons and split
                ' buttons are touched. Other item types keep their keys.
                For Each Groups As RibbonGroup In CType(Opc.Objeto, RibbonContextualTabGroup).Tabs(0).Groups
                    For Each ele As C1.Win.C1Ribbon.RibbonItem In Groups.Items
                        If TypeOf ele Is C1.Win.C1Ribbon.RibbonButton Then
                            CType(ele, C1.Win.C1Ribbon.RibbonButton).ShortcutKeys = Keys.None
                        ElseIf TypeOf ele Is C1.Win.C1Ribbon.RibbonToggleButton Then
                            CType(ele, C1.Win.C1Ribbon.RibbonToggleButton).ShortcutKeys = Keys.None
                        ElseIf TypeOf ele Is C1.Win.C1Ribbon.RibbonSplitButton Then
                            CType(ele, C1.Win.C1Ribbon.RibbonSplitButton).ShortcutKeys = Keys.None
                            ' Only direct RibbonButton children of a split button are cleared.
                            For Each Hijo In CType(ele, C1.Win.C1Ribbon.RibbonSplitButton).Items
                                If TypeOf Hijo Is RibbonButton Then
                                    CType(Hijo, C1.Win.C1Ribbon.RibbonButton).ShortcutKeys = Keys.None
                                End If
                            Next
                        End If
                    Next
                Next
            End If
        Next

        ' Takes the first entry whose ID equals IDTab. Its Objeto is used straight away, with no
        ' check for Nothing. The requested ID must therefore be in ListaID with an object that
        ' exposes visible and Tabs.
        Dim op As OpcionesMenu = ListaID.Where(Function(Opcion) Opcion.ID = IDTab).Take(1)(0)
        op.Objeto.visible = True
        ' Selecting the first tab switches the ribbon to the newly shown group.
        op.Objeto.Tabs(0).Selected = True
        If TypeOf op.Objeto Is RibbonContextualTabGroup Then
            For Each Groups As RibbonGroup In CType(op.Objeto, RibbonContextualTabGroup).Tabs(0).Groups
                For Each ele As C1.Win.C1Ribbon.RibbonItem In Groups.Items
                    ' A name that starts with "s" is looked up by the number that follows it, so
                    ' "s12" becomes MiOpcion(12). Any other name is looked up as text. "sX" fails
                    ' CType and throws, because this Sub has no handler.
                    If Microsoft.VisualBasic.Left(ele.Name, 1) = "s" Then
                        LaOpcion = MiOpcion(CType(Microsoft.VisualBasic.Right(ele.Name, ele.Name.Length - 1), Integer))
                    Else
                        LaOpcion = MiOpcion(ele.Name)
                    End If

                    ' An entry with no object, or with an empty ShortCut, leaves the item at
                    ' Keys.None from the clearing pass.
                    If LaOpcion.Objeto IsNot Nothing Then
                        If LaOpcion.ShortCut <> "" Then
                            If TypeOf ele Is C1.Win.C1Ribbon.RibbonButton Then
                                CType(ele, C1.Win.C1Ribbon.RibbonButton).ShortcutKeys = fnc_ShortCutKeys(LaOpcion.ShortCut)
                            ElseIf TypeOf ele Is C1.Win.C1Ribbon.RibbonToggleButton Then
                                CType(ele, C1.Win.C1Ribbon.RibbonToggleButton).ShortcutKeys = fnc_ShortCutKeys(LaOpcion.ShortCut)
                            ElseIf TypeOf ele Is C1.Win.C1Ribbon.RibbonSplitButton Then
                                CType(ele, C1.Win.C1Ribbon.RibbonSplitButton).ShortcutKeys = fnc_ShortCutKeys(LaOpcion.ShortCut)
                                ' LaOpcion is overwritten for each child. The split button's own
                                ' entry is no longer needed after its keys are set just above.
                                For Each Hijo In CType(ele, C1.Win.C1Ribbon.RibbonSplitButton).Items
                                    If TypeOf Hijo Is RibbonButton Then
                                        'Defino la opcion
                                        If Microsoft.VisualBasic.Left(Hijo.Name, 1) = "s" Then
                                            LaOpcion = MiOpcion(CType(Microsoft.VisualBasic.Right(Hijo.Name, Hijo.Name.Length - 1), Integer))
                                        Else
                                            LaOpcion = MiOpcion(Hijo.Name)
                                        End If
                                        If LaOpcion.Objeto IsNot Nothing Then
                                            If LaOpcion.ShortCut <> "" Then
                                                CType(Hijo, C1.Win.C1Ribbon.RibbonButton).ShortcutKeys = fnc_ShortCutKeys(LaOpcion.ShortCut)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Unlike prc_ActivaTabContext, this has no sNONE guard. It looks the tab up through MiOpcion
    ''' instead of searching ListaID.
    ''' </summary>
    Public Sub prc_QuitaTabContext(ByVal IDTab As ContextTabs)
        Dim LaOpcion As OpcionesMenu
        Dim op As OpcionesMenu = MiOpcion(IDTab)
        If op.Objeto IsNot Nothing Then
            ' After hiding the group, the loop below gives its items their configured shortcuts
            ' rather than Keys.None.
            op.Objeto.visible = False
            If TypeOf op.Objeto Is RibbonContextualTabGroup Then
                ' Only the first tab's groups are walked. The same name-to-entry mapping as in
                ' prc_ActivaTabContext is used.
                For Each Groups As RibbonGroup In op.Objeto.Tabs(0).Groups
                    For Each ele As C1.Win.C1Ribbon.RibbonItem In Groups.Items
                        If Microsoft.VisualBasic.Left(ele.Name, 1) = "s" Then
                            LaOpcion = MiOpcion(CType(Microsoft.VisualBasic.Right(ele.Name, ele.Name.Length - 1), Integer))
                        Else
                            LaOpcion = MiOpcion(ele.Name)
                        End If
                        If LaOpcion.Objeto IsNot Nothing Then
                            If LaOpcion.ShortCut <> "" Then
                                If TypeOf ele Is C1.Win.C1Ribbon.RibbonButton Then
                                    CType(ele, C1.Win.C1Ribbon.RibbonButton).ShortcutKeys = fnc_ShortCutKeys(LaOpcion.ShortCut)
                                ElseIf TypeOf ele Is C1.Win.C1Ribbon.RibbonToggleButton Then
                                    CType(ele, C1.Win.C1Ribbon.RibbonToggleButton).ShortcutKeys = fnc_ShortCutKeys(LaOpcion.ShortCut)
                                ElseIf TypeOf ele Is C1.Win.C1Ribbon.RibbonSplitButton Then
                                    CType(ele, C1.Win.C1Ribbon.RibbonSplitButton).ShortcutKeys = fnc_ShortCutKeys(LaOpcion.ShortCut)
                                    For Each Hijo In CType(ele, C1.Win.C1Ribbon.RibbonSplitButton).Items
                                        If TypeOf Hijo Is RibbonButton Then
                                            'Defino la opcion
                                            If Microsoft.VisualBasic.Left(Hijo.Name, 1) = "s" Then
                                                LaOpcion = MiOpcion(CType(Microsoft.VisualBasic.Right(Hijo.Name, Hijo.Name.Length - 1), Integer))
                                            Else
                                                LaOpcion = MiOpcion(Hijo.Name)
                                            End If
                                            If LaOpcion.Objeto IsNot Nothing Then
                                                If LaOpcion.ShortCut <> "" Then
                                                    CType(Hijo, C1.Win.C1Ribbon.RibbonButton).ShortcutKeys = fnc_ShortCutKeys(LaOpcion.ShortCut)
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Next
                Next
            End If
        End If

        ' This stays in effect until the end of the Sub. If there is no articles entry or its
        ' Objeto is Nothing, the failure is swallowed. Err.Number is then non-zero and the
        ' shortcut pass below is skipped.
        On Error Resume Next
        ' Looks up the GestionArticulos entry, which becomes the selected group after any tab is
        ' removed.
        Dim opArticulo As OpcionesMenu = ListaID.Where(Function(Opcion) Opcion.ID = ContextTabs.GestionArticulos).Take(1)(0)
        ' Selected is set on the group object itself, not on its Tabs(0) as in
        ' prc_ActivaTabContext.
        opArticulo.Objeto.Selected = True

        ' A zero here means both lines above succeeded. Resume Next also covers the loop below, so
        ' a failing name conversion leaves LaOpcion holding the previous item's entry and
        ' execution carries on.
        If Err.Number = 0 Then
            If TypeOf opArticulo.Objeto Is RibbonContextualTabGroup Then
                ' Reapplies the articles group's configured shortcuts with the same rules used for
                ' the removed group.
                For Each Groups As RibbonGroup In opArticulo.Objeto.Tabs(0).Groups
                    For Each ele As C1.Win.C1Ribbon.RibbonItem In Groups.Items
                        If Microsoft.VisualBasic.Left(ele.Name, 1) = "s" Then
                            LaOpcion = MiOpcion(CType(Microsoft.VisualBasic.Right(ele.Name, ele.Name.Length - 1), Integer))
                        Else
                            LaOpcion = MiOpcion(ele.Name)
                        End If
                        If LaOpcion.Objeto IsNot Nothing Then
                            If LaOpcion.ShortCut <> "" Then
                                If TypeOf ele Is C1.Win.C1Ribbon.RibbonButton Then
                                    CType(ele, C1.Win.C1Ribbon.RibbonButton).ShortcutKeys = fnc_ShortCutKeys(LaOpcion.ShortCut)
                                ElseIf TypeOf ele Is C1.Win.C1Ribbon.RibbonToggleButton Then
                                    CType(ele, C1.Win.C1Ribbon.RibbonToggleButton).ShortcutKeys = fnc_ShortCutKeys(LaOpcion.ShortCut)
                                ElseIf TypeOf ele Is C1.Win.C1Ribbon.RibbonSplitButton Then
                                    CType(ele, C1.Win.C1Ribbon.RibbonSplitButton).ShortcutKeys = fnc_ShortCutKeys(LaOpcion.ShortCut)
                                    ' The children are typed as RibbonItem here. The two loops
                                    ' above leave their type to inference.
                                    For Each Hijo As C1.Win.C1Ribbon.RibbonItem In CType(ele, C1.Win.C1Ribbon.RibbonSplitButton).Items
                                        If TypeOf Hijo Is RibbonButton Then
                                            'Defino la opcion
                                            If Microsoft.VisualBasic.Left(Hijo.Name, 1) = "s" Then
                                                LaOpcion = MiOpcion(CType(Microsoft.VisualBasic.Right(Hijo.Name, Hijo.Name.Length - 1), Integer))
                                            Else
                                                LaOpcion = MiOpcion(Hijo.Name)
                                            End If
                                            If LaOpcion.Objeto IsNot Nothing Then
                                                If LaOpcion.ShortCut <> "" Then
                                                    CType(Hijo, C1.Win.C1Ribbon.RibbonButton).ShortcutKeys = fnc_ShortCutKeys(LaOpcion.ShortCut)
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Next
                Next
            End If
        End If
    End Sub

#End Region

#Region " Fondos para los txt"

    ''' <summary>
    ''' ColorText is expected as "R;G;B". For example, "200;230;255" gives three strings that are
    ''' converted to integers for Color.FromArgb. Extra parts are ignored. Fewer than three parts,
    ''' non-numeric text or a value outside 0 to 255 throws, and the empty Catch leaves BackColor
    ''' unchanged.
    ''' </summary>
    Public Sub prc_FondotxtBUS(ByVal ColorText As String)
        Try
            Dim MiArreglo As String() = ColorText.Split(";"c)
            ' The colour is compared first so an equal colour is not assigned again. Color
            ' equality also compares how the colour was made, so a named colour such as
            ' Color.White differs from FromArgb(255,255,255) and is still replaced.
            If Not (panBUS.BackColor = Color.FromArgb(MiArreglo(0), MiArreglo(1), MiArreglo(2))) Then
                panBUS.BackColor = Color.FromArgb(MiArreglo(0), MiArreglo(1), MiArreglo(2))
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region


#End Region

End Class
