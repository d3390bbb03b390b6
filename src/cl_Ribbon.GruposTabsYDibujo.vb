' Builds C1 Ribbon tabs, contextual tab groups, groups, menus and toggle groups from menu option
' records looked up by key in F_IDAux. Each builder stamps the control's Tag with the key, links
' the record to the control through Objeto, and adds the record to F_ID when the key is new.
' Toggle buttons can also be added and removed at run time, and these are tracked in both F_IDAux
' and ListaID. The DropDown handlers compute the shared AnchoSplit width, and the measure handler
' sizes items from it. The draw handler paints each item's icon, text and shortcut, and tab
' selection keeps UltimoTabVisible current.
Imports C1.Win.C1Ribbon

Partial Public Class cl_Ribbon
    Implements IDisposable

#Region "Variables"
#End Region

#Region "Create Controles"
    ''' <summary>
    ''' Builds a popup menu from the F_IDAux record for Clave, so that key must already be
    ''' registered there. Text, description, tooltip, visibility and icons all come from the record.
    ''' </summary>
    Private Function fnc_NuevoRibbonMenu(ByVal Clave As String) As RibbonMenu
        Dim Boton As New RibbonMenu
        Dim MiOpcion As OpcionesMenu = F_IDAux(Clave)

        ' A purely numeric Nombre such as "42" becomes the control name "s42". Groups, tabs and
        ' contextual tabs use the same rule, but toggle groups do not.
        If IsNumeric(MiOpcion.Nombre) Then
            Boton.Name = "s" & MiOpcion.Nombre
        Else
            Boton.Name = MiOpcion.Nombre
        End If

        Boton.Text = MiOpcion.Descripcion
        Boton.Description = MiOpcion.Descripcion
        Boton.ToolTip = fnc_ToolTip(MiOpcion.Descripcion, MiOpcion.ToolTip)
        Boton.Visible = MiOpcion.Visible

        ' The text is cleared only after Description and ToolTip were filled from Descripcion, so
        ' an icon-only menu still carries its description.
        If MiOpcion.SoloIcono Then
            Boton.Text = ""
        End If

        If Not MiOpcion.Icono = "" Then
            ' Each bitmap is cloned into the control and the temporary one is disposed. Any
            ' exception while loading icons skips the remaining images silently and leaves the
            ' menu without them.
            Try
                Dim bmp As Image = fnc_Icono(MiOpcion.Icono, 0, True, True).ToBitmap
                Boton.SmallImage = bmp.Clone
                bmp.Dispose()
                ' A large image is only set for TamanoIcono.Grande.
                If MiOpcion.TamaIco = TamanoIcono.Grande Then
                    bmp = fnc_Icono(MiOpcion.Icono, 1, True, False).ToBitmap
                    Boton.LargeImage = bmp.Clone
                    bmp.Dispose()
                End If
            Catch ex As System.Exception
            End Try
        End If

        ' The key in Tag lets handlers such as prc_DibujaBotonEnSplit find the record again.
        ' Wiring DropDown to prc_DropDownMenu recomputes AnchoSplit each time this menu opens.
        Boton.Tag = Clave
        AddHandler Boton.DropDown, AddressOf Me.prc_DropDownMenu

        MiOpcion.Objeto = Boton
        ' The Contains check keeps a repeated call for the same key from adding it to F_ID a
        ' second time.
        If Me.F_ID.Contains(Clave) = False Then
            Me.F_ID.Add(MiOpcion, Clave)
        End If
        Return Boton
    End Function
    ''' <summary>
    ''' The three fnc_CreaPopUpBoton overloads differ only in the parent collection. Any failure,
    ''' such as an unregistered key, returns Nothing instead of raising, so callers must test for
    ''' Nothing.
    ''' </summary>
    Private Function fnc_CreaPopUpBoton(ByVal Boton As RibbonMenu,
                                        ByVal Clave As String) As RibbonMenu
        Try
            Dim NuevoMenu As RibbonMenu = fnc_NuevoRibbonMenu(Clave)
            Boton.Items.Add(NuevoMenu)
            Return NuevoMenu
        Catch ex As System.Exception
            Return Nothing
        End Try
    End Function
    Private Function fnc_CreaPopUpBoton(ByVal Boton As RibbonSplitButton,
                                        ByVal Clave As String) As RibbonMenu
        Try
            Dim NuevoMenu As RibbonMenu = fnc_NuevoRibbonMenu(Clave)
            Boton.Items.Add(NuevoMenu)
            Return NuevoMenu
        Catch ex As System.Exception
            Return Nothing
        End Try
    End Function
    Private Function fnc_CreaPopUpBoton(ByVal Grupo As RibbonGroup,
                                        ByVal Clave As String) As RibbonMenu
        Try
            Dim NuevoMenu As RibbonMenu = fnc_NuevoRibbonMenu(Clave)
            Grupo.Items.Add(NuevoMenu)
            Return NuevoMenu
        Catch ex As System.Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Turns on the launcher button of an existing group, using the option's tooltip, and routes
    ''' launcher clicks to prc_BotonClick. The group's name, text and Tag are left as they were.
    ''' </summary>
    Private Sub prc_CreaGrupoBotonCFG(ByVal Grupo As RibbonGroup,
                                      ByVal clave As String)
        Dim MiOpcion As OpcionesMenu = F_IDAux(clave)

        Grupo.HasLauncherButton = True
        Grupo.LauncherToolTip = fnc_ToolTip(MiOpcion.Descripcion, MiOpcion.ToolTip)
        If Me.F_ID.Contains(clave) = False Then
            Me.F_ID.Add(MiOpcion, clave)
        End If
        AddHandler Grupo.DialogLauncherClick, AddressOf Me.prc_BotonClick
    End Sub
    ''' <summary>
    ''' Adds the new group to the end of the tab's Groups, so groups appear in the order they are
    ''' created. No icon or tooltip is applied here.
    ''' </summary>
    Private Function fnc_CreaGrupo(ByVal Tab As RibbonTab,
                                   ByVal Clave As String) As RibbonGroup
        Dim Grupo As New RibbonGroup
        Dim MiOpcion As OpcionesMenu = F_IDAux(Clave)

        With Grupo
            If IsNumeric(MiOpcion.Nombre) Then
                .Name = "s" & MiOpcion.Nombre
            Else
                .Name = MiOpcion.Nombre
            End If
            .Text = MiOpcion.Descripcion
            .Visible = MiOpcion.Visible
        End With

        Grupo.Tag = Clave

        MiOpcion.Objeto = Grupo
        If F_ID.Contains(Clave) = False Then
            F_ID.Add(MiOpcion, Clave)
        End If

        Tab.Groups.Add(Grupo)
        Return Grupo
    End Function
    ''' <summary>
    ''' Toggle groups are named with the raw Clave and always start visible, whatever the record's
    ''' Visible says. AllowAllButtonsUp = False keeps one button pressed at all times. The three
    ''' overloads differ only in the parent that receives the group.
    ''' </summary>
    Private Function fnc_CreaToggleGroup(ByVal Gru As RibbonGroup,
                                         ByVal Clave As String) As RibbonToggleGroup
        Dim ToggleGroup As New RibbonToggleGroup
        Dim MiOpcion As OpcionesMenu = F_IDAux(Clave)

        With ToggleGroup
            .Name = Clave
            .Visible = True
            .AllowAllButtonsUp = False
        End With
        ToggleGroup.Tag = Clave
        MiOpcion.Objeto = ToggleGroup
        If F_ID.Contains(Clave) = False Then
            F_ID.Add(MiOpcion, Clave)
        End If
        Gru.Items.Add(ToggleGroup)

        Return ToggleGroup
    End Function
    ''' <summary>
    ''' Same construction as the group overload, but the toggle group is placed inside a popup menu.
    ''' </summary>
    Private Function fnc_CreaToggleGroup(ByVal PopUpMenu As RibbonMenu,
                                         ByVal Clave As String) As RibbonToggleGroup
        Dim ToggleGroup As New RibbonToggleGroup
        Dim MiOpcion As OpcionesMenu = F_IDAux(Clave)

        With ToggleGroup
            .Name = Clave
            .Visible = True
            .AllowAllButtonsUp = False
        End With
        ToggleGroup.Tag = Clave
        MiOpcion.Objeto = ToggleGroup
        If F_ID.Contains(Clave) = False Then
            F_ID.Add(MiOpcion, Clave)
        End If
        PopUpMenu.Items.Add(ToggleGroup)

        Return ToggleGroup
    End Function
    ''' <summary>
    ''' Same construction again, with the toggle group placed inside a split button's drop-down.
    ''' </summary>
    Private Function fnc_CreaToggleGroup(ByVal SplitButton As RibbonSplitButton,
                                         ByVal Clave As String) As RibbonToggleGroup
        Dim ToggleGroup As New RibbonToggleGroup
        Dim MiOpcion As OpcionesMenu = F_IDAux(Clave)

        With ToggleGroup
            .Name = Clave
            .Visible = True
            .AllowAllButtonsUp = False
        End With
        ToggleGroup.Tag = Clave
        MiOpcion.Objeto = ToggleGroup
        If F_ID.Contains(Clave) = False Then
            F_ID.Add(MiOpcion, Clave)
        End If
        SplitButton.Items.Add(ToggleGroup)

        Return ToggleGroup
    End Function
    ''' <summary>
    ''' The record goes into F_IDAux under its Nombre before fnc_CreaToggleBoton runs, because that
    ''' builder reads it back by key, so the Nombre must not already be a key there. When
    ''' ObjetoPadre is Nothing, the TypeOf test fails and Nothing is returned, yet the record is
    ''' still added to F_IDAux and ListaID.
    ''' </summary>
    Public Function fnc_NuevoBotonDinamicoToggleGroup(ByVal ObjetoPadre As RibbonToggleGroup,
                                             ByVal OpcionMenu As OpcionesMenu) As RibbonToggleButton

        Dim Boton As RibbonToggleButton = Nothing
        F_IDAux.Add(OpcionMenu, OpcionMenu.Nombre)
        If TypeOf ObjetoPadre Is RibbonToggleGroup Then Boton = fnc_CreaToggleBoton(ObjetoPadre, OpcionMenu.Nombre, OpcionMenu.Presionado)

        OpcionMenu.Objeto = Boton
        ListaID.Add(OpcionMenu)
        Return Boton
    End Function
    ''' <summary>
    ''' Builds an icon-less tToggleButtonEnPopUp record. Me.Control(IDPadre).Objeto must hold a
    ''' RibbonToggleGroup created earlier, otherwise converting it to the parameter type raises.
    ''' </summary>
    Public Function fnc_NuevoBotonDinamicoToggleGroupEnPopUp(ByVal ID As Integer, ByVal IDPadre As Integer, ByVal Nombre As String, ByVal Descripcion As String, Optional Presionado As Boolean = False, Optional Visible As Boolean = True) As RibbonToggleButton
        Dim MiOpcion As OpcionesMenu
        MiOpcion = New OpcionesMenu
        MiOpcion.ID = ID
        MiOpcion.IDPadre = IDPadre
        MiOpcion.Nombre = Nombre
        MiOpcion.Tipo = OpcionesMenu.TipoControl.tToggleButtonEnPopUp

        MiOpcion.Descripcion = Descripcion
        MiOpcion.Presionado = Presionado
        MiOpcion.Icono = ""
        MiOpcion.TamaIco = 0
        MiOpcion.SoloIcono = False
        MiOpcion.Visible = Visible

        Return fnc_NuevoBotonDinamicoToggleGroup(Me.Control(MiOpcion.IDPadre).Objeto, MiOpcion)
    End Function
    ''' <summary>
    ''' Removes the runtime buttons of toggle group IDPadre whose Nombre starts with ComienzoNombre,
    ''' from F_IDAux, ListaID and the group's items. For example, the prefix "Vista" removes
    ''' "Vista1" and "Vista2" but keeps "Modo1". The result is True whenever the parent control is a
    ''' toggle group, even with no matches.
    ''' </summary>
    Public Function fnc_EliminarBotonesDinamicoToggleGroup(ByVal IDPadre As Integer, ByVal ComienzoNombre As String) As Boolean
        Dim MiID As OpcionesMenu = MiOpcion(IDPadre)
        If TypeOf MiID.Objeto Is RibbonToggleGroup Then

            ' ToArray takes a snapshot, so removing entries from ListaID inside the loop does not
            ' disturb the iteration. The name match is a prefix match among this group's buttons.
            Dim BotonesDinamicos As OpcionesMenu() = Me.ListaID.FindAll(Function(z) z.IDPadre = IDPadre AndAlso z.Nombre.StartsWith(ComienzoNombre)).ToArray
            If BotonesDinamicos.Length > 0 Then
                Dim MiControl As OpcionesMenu
                For Each MiControl In BotonesDinamicos
                    Me.F_IDAux.Remove(MiControl.Nombre)
                    Me.ListaID.Remove(MiControl)
                    CType(MiID.Objeto, RibbonToggleGroup).Items.Remove(MiControl.Objeto)
                Next
            End If
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Empties the whole toggle group. Records are found through each button's Name, so they are
    ''' removed only when that Name equals the Nombre they were registered under. Items.Clear runs
    ''' after the loop so the indexes stay valid while reading.
    ''' </summary>
    Public Function fnc_EliminarBotonesDinamicoToggleGroup(ByVal IDPadre As Integer) As Boolean
        Dim MiID As OpcionesMenu = MiOpcion(IDPadre)
        If TypeOf MiID.Objeto Is RibbonToggleGroup Then

            Dim i As Integer
            For i = 0 To CType(MiID.Objeto, RibbonToggleGroup).Items.Count - 1
                Me.F_IDAux.Remove(CType(MiID.Objeto, RibbonToggleGroup).Items.Item(i).Name)
                Me.ListaID.Remove(MiOpcion(CType(MiID.Objeto, RibbonToggleGroup).Items.Item(i).Name))
            Next
            CType(MiID.Objeto, RibbonToggleGroup).Items.Clear()
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' The contextual group takes its color from the record and joins MiRibbon.ContextualTabGroups.
    ''' Tabs join it later through fnc_CreaTab's second argument.
    ''' </summary>
    Private Function fnc_CreaTabContextual(ByVal Clave As String) As RibbonContextualTabGroup
        Dim TabContextual As New RibbonContextualTabGroup
        Dim MiOpcion As OpcionesMenu = F_IDAux(Clave)

        With TabContextual
            .Color = MiOpcion.Color
            If IsNumeric(MiOpcion.Nombre) Then
                .Name = "s" & MiOpcion.Nombre
            Else
                .Name = MiOpcion.Nombre
            End If
            .Text = MiOpcion.Descripcion
            .Font = New Font("Segoe UI", 11)
            .Visible = MiOpcion.Visible
        End With

        TabContextual.Tag = Clave

        MiOpcion.Objeto = TabContextual
        If F_ID.Contains(Clave) = False Then
            F_ID.Add(MiOpcion, Clave)
        End If

        MiRibbon.ContextualTabGroups.Add(TabContextual)
        Return TabContextual
    End Function
    ''' <summary>
    ''' The tab is placed on the ribbon itself unless a contextual group is passed, in which case it
    ''' is nested there. Its Select event feeds prc_TabSeleccionada.
    ''' </summary>
    Private Function fnc_CreaTab(ByVal Clave As String,
                                 Optional ByVal TabContextual As RibbonContextualTabGroup = Nothing) As RibbonTab
        Dim Tab As New RibbonTab()
        Dim MiOpcion As OpcionesMenu = F_IDAux(Clave)

        With Tab
            If IsNumeric(MiOpcion.Nombre) Then
                .Name = "s" & MiOpcion.Nombre
            Else
                .Name = MiOpcion.Nombre
            End If
            .Text = MiOpcion.Descripcion
            .Font = New Font("Segoe UI", 11)
            .Visible = MiOpcion.Visible
        End With

        If TabContextual Is Nothing Then
            MiRibbon.Tabs.Add(Tab)
        Else
            TabContextual.Tabs.Add(Tab)
        End If
        Tab.Tag = Clave
        MiOpcion.Objeto = Tab

        If F_ID.Contains(Clave) = False Then
            F_ID.Add(MiOpcion, Clave)
        End If

        AddHandler Tab.Select, AddressOf Me.prc_TabSeleccionada

        Return Tab
    End Function
#End Region

#Region "ToolTip"
    ''' <summary>
    ''' An empty ToolTip yields "" even when a description exists, so no tooltip is shown. Otherwise
    ''' the [NAME] and [TOOLTIP] placeholders in ToolTipBase are replaced case-sensitively. If
    ''' ToolTipBase were "[NAME]: [TOOLTIP]", then "Guardar" with "Saves" would give "Guardar:
    ''' Saves".
    ''' </summary>
    Public Function fnc_ToolTip(ByVal Descripcion As String, ByVal ToolTip As String) As String
        If ToolTip = "" Then
            Return ""
        Else
            Return Replace(Replace(ToolTipBase, "[NAME]", Descripcion, , , CompareMethod.Binary), "[TOOLTIP]", ToolTip, , , CompareMethod.Binary)
        End If
    End Function
#End Region

#Region "Variables Privadas alamcenadas por Iniciar"
#End Region

#Region "Dibujados"
    ''' <summary>
    ''' Sets AnchoSplit to the widest item width, capped at TextoAnchoMax. Each width is the text
    ''' width plus TextoAnchoExtra plus a shortcut column, and items that are not buttons count as
    ''' empty text.
    ''' </summary>
    Private Sub prc_DropDownSplit(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Boton As RibbonSplitButton = CType(sender, RibbonSplitButton)
        Dim AnchoLado As Integer = 0
        Dim MiTexto As String
        Dim Acceso As String

        AnchoSplit = 0
        Dim i As Integer
        For i = 0 To Boton.Items.Count - 1
            Dim ShortcutKey As String
            If TypeOf Boton.Items.Item(i) Is RibbonButton Then
                MiTexto = CType(Boton.Items.Item(i), RibbonButton).Text
                Acceso = fnc_DescripcionParaSplit(CType(Boton.Items.Item(i), RibbonButton))
                ShortcutKey = CType(Boton.Items.Item(i), RibbonButton).ShortcutKeyDisplayString
            Else
                MiTexto = ""
                Acceso = ""
                ShortcutKey = ""
            End If

            If MostrarShortCut And ShortcutKey <> "" Then
                ' The shortcut column is the shortcut's measured width plus a 10-pixel gap.
                AnchoLado = GraficoFuentes.MeasureString(ShortcutKey, FuenteRibbon).Width + 10
            End If
            ' Worked case: text 80 px, TextoAnchoExtra 20 and shortcut "Ctrl+S" 40 px give
            ' AnchoLado 50 and a candidate width of 150.
            If GraficoFuentes.MeasureString(MiTexto, FuenteRibbon).Width + TextoAnchoExtra + AnchoLado > AnchoSplit Then
                AnchoSplit = GraficoFuentes.MeasureString(MiTexto, FuenteRibbon).Width + TextoAnchoExtra + AnchoLado
            End If

        Next
        If AnchoSplit > TextoAnchoMax Then AnchoSplit = TextoAnchoMax
    End Sub
    ''' <summary>
    ''' Same calculation as prc_DropDownSplit, except the shortcut column is added whenever
    ''' MostrarShortCut is on. That means the 10-pixel gap counts even for items without a shortcut.
    ''' </summary>
    Private Sub prc_DropDownMenu(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Boton As RibbonMenu = CType(sender, RibbonMenu)
        Dim AnchoLado As Integer = 0
        Dim MiTexto As String
        Dim Acceso As String

        AnchoSplit = 0
        Dim i As Integer
        For i = 0 To Boton.Items.Count - 1
            Dim ShortcutKey As String
            If TypeOf Boton.Items.Item(i) Is RibbonButton Then
                MiTexto = CType(Boton.Items.Item(i), RibbonButton).Text
                Acceso = fnc_DescripcionParaSplit(CType(Boton.Items.Item(i), RibbonButton))
                ShortcutKey = CType(Boton.Items.Item(i), RibbonButton).ShortcutKeyDisplayString
            Else
                MiTexto = ""
                Acceso = ""
                ShortcutKey = ""
            End If

            If MostrarShortCut Then
                AnchoLado = GraficoFuentes.MeasureString(ShortcutKey, FuenteRibbon).Width + 10
            End If
            If GraficoFuentes.MeasureString(MiTexto, FuenteRibbon).Width + TextoAnchoExtra + AnchoLado > AnchoSplit Then
                AnchoSplit = GraficoFuentes.MeasureString(MiTexto, FuenteRibbon).Width + TextoAnchoExtra + AnchoLado
            End If

        Next
        If AnchoSplit > TextoAnchoMax Then AnchoSplit = TextoAnchoMax
    End Sub
    ''' <summary>
    ''' Owner-draws one drop-down item. It paints a 16x16 icon at x 5, the text at TextoPosX, and
    ''' the shortcut right-aligned 5 px from the right edge. Disabled items use the disabled brush,
    ''' and any exception leaves the item partly drawn.
    ''' </summary>
    Private Sub prc_DibujaBotonEnSplit(ByVal sender As Object, ByVal e As C1.Win.C1Ribbon.DrawItemEventArgs)
        Dim MiOpcion As OpcionesMenu = F_IDAux(CType(sender, RibbonButton).Tag)
        Try
            Dim MiTablaGrafico As Rectangle = New Rectangle(5,
                                                            e.Bounds.Top + 2,
                                                            16,
                                                            16) 'Tamaño Icono 16*16

            e.DrawBackground()
            If Not MiOpcion.Icono = "" Then
                e.Graphics.DrawIcon(fnc_Icono(MiOpcion.Icono, 0, Activo(MiOpcion.Nombre), True), MiTablaGrafico)
            End If

            'DrawBackground dibuja el fondo
            e.Graphics.DrawString(sender.Text,
                              FuenteRibbon,
                              IIf(sender.enabled = False, FuenteBrochaPopupDisabled, FuenteBrochaPopup),
                              New PointF(TextoPosX, e.Bounds.Top + 2))
            If MostrarShortCut And sender.ShortcutKeyDisplayString <> "" Then
                e.Graphics.DrawString(sender.ShortcutKeyDisplayString,
                              FuenteRibbon,
                              IIf(sender.enabled = False, FuenteBrochaPopupDisabled, FuenteBrochaPopup),
                              New PointF(e.Bounds.Right - (GraficoFuentes.MeasureString(sender.ShortcutKeyDisplayString, FuenteRibbon).Width + 5), e.Bounds.Top + 2 _
                                         )
                             )
            End If
        Catch ex As System.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Reads the text from the tooltip markup, starting 31 characters after the last "&lt;div" and
    ''' ending at the next "&lt;/parm&gt;". When no "&lt;/parm&gt;" follows, the length is zero or
    ''' negative and Description is used instead. Without any "&lt;div", the search starts at
    ''' position 31.
    ''' </summary>
    Private Function fnc_DescripcionParaSplit(ByVal sender As Object) As String
        Dim Resultado As String
        Dim Pos1 As Integer
        Dim Tamano As Integer
        Resultado = sender.tooltip
        Pos1 = InStrRev(Resultado, "<div") + 31
        Tamano = InStr(Pos1, Resultado, "</parm>") - Pos1
        If Tamano > 0 Then
            Resultado = Mid(Resultado, Pos1, Tamano)
        Else
            Resultado = sender.Description
        End If
        Return Resultado.Trim
    End Function
    ''' <summary>
    ''' Returns the first line of Descripcion that fits TextoAnchoMax. With Cortar, the line ends in
    ''' "..." and Descripcion is untouched. Without it, the ByRef Descripcion is shortened to the
    ''' rest, so repeated calls yield successive lines. Text that fits entirely is returned whole
    ''' and leaves Descripcion unchanged.
    ''' </summary>
    Public Function fnc_LineaDescripcion(ByRef Descripcion As String, ByVal Cortar As Boolean) As String
        Dim Linea As String = ""
        Dim Letra As String
        For Each Letra In Descripcion
            ' Characters are added while the measured width plus TextoAnchoExtra stays within
            ' TextoAnchoMax. On overflow the line is cut back to its last space, or where it
            ' overflows when it has none.
            If GraficoFuentes.MeasureString(Linea & Letra, FuenteRibbon).Width + TextoAnchoExtra > TextoAnchoMax Then
                Dim i1 As Integer = Linea.Length - 1
                Do While i1 >= 0
                    If Linea.Substring(i1, 1) = " " Then
                        If Not Cortar Then
                            ' Linea is always a prefix of Descripcion, so the space at i1 sits at
                            ' the same index in both. The remainder starts just after it. For
                            ' example, if "Abrir archivo reciente" overflows inside "reciente",
                            ' the result is "Abrir archivo" and the rest is "reciente".
                            Descripcion = Descripcion.Substring(i1 + 1, Descripcion.Length - i1 - 1)
                        End If
                        Return Linea.Substring(0, i1) & IIf(Cortar, "...", "")
                    End If
                    i1 += -1
                Loop
                ' With no space to break at, the cut falls exactly at the character that
                ' overflowed.
                If Not Cortar Then Descripcion = Descripcion.Substring(Linea.Length)
                Return Linea & IIf(Cortar, "...", "")
            Else
                Linea &= Letra
            End If
        Next
        Return Linea
    End Function
    ''' <summary>
    ''' Measure-item overload: each item is 26 px tall and 34 px wider than AnchoSplit. It relies on
    ''' the most recent DropDown handler having set AnchoSplit.
    ''' </summary>
    Private Sub prc_DibujaBotonEnSplit(ByVal sender As Object, ByVal e As C1.Win.C1Ribbon.MeasureItemEventArgs)
        e.ItemHeight = 26
        e.ItemWidth = AnchoSplit + 34
    End Sub
#End Region

#Region "Visibilidad Tab"
    ''' <summary>
    ''' Finds the first ListaID record whose Nombre equals the tab's Tag key. Only a record of type
    ''' tTab updates UltimoTabVisible. Any exception from the lookup ends in the empty Catch with
    ''' the value unchanged.
    ''' </summary>
    Private Sub prc_TabSeleccionada(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim Tab As RibbonTab = CType(sender, RibbonTab)
            If ListaID.Where(Function(item) item.Nombre = Tab.Tag).Take(1).ElementAtOrDefault(0).Tipo = OpcionesMenu.TipoControl.tTab Then
                UltimoTabVisible = Tab.Tag
            End If
        Catch ex As System.Exception
        End Try
    End Sub

#End Region

End Class
