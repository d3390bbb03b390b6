' Builds C1 Ribbon controls (combo, edit, numeric and colour-picker boxes, labels, split and
' toggle buttons, and query boxes) from the menu options held in F_IDAux. Each fnc_NuevoX factory
' looks up the option by key and copies its name, text, tooltip, visibility and icons onto a new
' control. It stores the key in the control's Tag, sets the control as the option's Objeto, and
' registers the option in F_ID unless that key is already there. The fnc_CreaX wrappers call a
' factory, add the result to a group, menu or split button, and turn any exception into Nothing.
' Query boxes and buttons also get their event handlers wired here, so clicks, drop-downs, owner
' drawing and Enter in a query box reach the class's shared handlers.
Imports C1.Win.C1Ribbon

Partial Public Class cl_Ribbon
    Implements IDisposable

#Region " Objetos Adicionales "
    'F_IDAux        -->  Devuelve las opciones de menú (sin objetos) de un archivo XML
    'F_ID           -->  Devuelve las opciones de menú (con objetos) que se crean dinámicamente y se iran agregando
    'ListaID        -->  Lista que se usa para almacenar el ID de los objetos que se crean dinámicamente
#End Region

#Region " Objetos "
    ''' <summary>
    ''' Wraps fnc_NuevoColorPicker and adds the picker to the group. Any failure, such as a key that
    ''' cannot be read from F_IDAux, returns Nothing instead of throwing, so callers must check for
    ''' Nothing.
    ''' </summary>
    Private Function fnc_CreaColorPicker(ByVal Grupo As C1.Win.C1Ribbon.RibbonGroup, ByVal Clave As String) As C1.Win.C1Ribbon.RibbonColorPicker
        Dim NuevaOpcionSColor As C1.Win.C1Ribbon.RibbonColorPicker
        Try
            'Primera parte
            NuevaOpcionSColor = fnc_NuevoColorPicker(Clave)
            Grupo.Items.Add(NuevaOpcionSColor)
            Return NuevaOpcionSColor
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Adds two items to the group: a caption label built inline, then the query edit box from
    ''' fnc_NuevoTipoConsulta. Only the edit box is returned and registered in F_ID. If the edit box
    ''' fails, the label is already in the group and Nothing is returned.
    ''' </summary>
    Private Function fnc_CreaTipoConsulta(ByVal Grupo As C1.Win.C1Ribbon.RibbonGroup, ByVal Clave As String) As C1.Win.C1Ribbon.RibbonEditBox
        Try
            'Primera parte
            Dim MiEtiquetaAux As New C1.Win.C1Ribbon.RibbonLabel
            Dim Opcion As OpcionesMenu = F_IDAux.Item(Clave)

            ' The label gets the same Name that fnc_NuevoTipoConsulta later gives the edit box,
            ' and both carry Clave in Tag.
            If IsNumeric(Opcion.Nombre) Then MiEtiquetaAux.Name = "s" & Opcion.Nombre Else MiEtiquetaAux.Name = Opcion.Nombre
            MiEtiquetaAux.Text = Opcion.Descripcion
            MiEtiquetaAux.Visible = Opcion.Visible
            MiEtiquetaAux.Tag = Clave
            Grupo.Items.Add(MiEtiquetaAux)
            'Segunda parte
            Dim NuevaOpcionSEditBox As C1.Win.C1Ribbon.RibbonEditBox
            NuevaOpcionSEditBox = fnc_NuevoTipoConsulta(Clave)
            Grupo.Items.Add(NuevaOpcionSEditBox)
            Return NuevaOpcionSEditBox
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Shared factory pattern, repeated by the other fnc_NuevoX functions: read the option for
    ''' Clave from F_IDAux, copy its settings onto a new control, load icons, and tag the control
    ''' with Clave. It then links the control back through Opcion.Objeto and registers the option in
    ''' F_ID. There is no Try here, so a failed lookup propagates to the caller.
    ''' </summary>
    Private Function fnc_NuevoCombo(ByVal Clave As String) As C1.Win.C1Ribbon.RibbonComboBox
        Dim MiComboAux As New C1.Win.C1Ribbon.RibbonComboBox
        Dim Opcion As OpcionesMenu = F_IDAux.Item(Clave)

        ' A purely numeric option name gets an "s" prefix, so "105" becomes "s105", while "Abrir"
        ' is kept as is.
        If IsNumeric(Opcion.Nombre) Then MiComboAux.Name = "s" & Opcion.Nombre Else MiComboAux.Name = Opcion.Nombre
        MiComboAux.Text = Opcion.Descripcion
        MiComboAux.Description = Opcion.Descripcion
        ' The first tooltip argument is the description plus the shortcut in parentheses when one
        ' exists. For example, "Guardar" with shortcut "Ctrl+G" gives "Guardar  (Ctrl+G) ". With
        ' no shortcut it is just "Guardar".
        MiComboAux.ToolTip = fnc_ToolTip(Opcion.Descripcion & IIf(Opcion.ShortCut <> "", "  (" & Opcion.ShortCut & ") ", ""), Opcion.ToolTip)
        MiComboAux.Visible = Opcion.Visible
        ' Icon-only options clear the visible text, but Description and ToolTip keep the
        ' description.
        If Opcion.SoloIcono Then MiComboAux.Text = ""

        ' Icon loading is best effort: any error is swallowed and the control simply keeps
        ' whatever images were set before the failure.
        If Opcion.Icono <> "" Then
            Try
                Dim Bit As Drawing.Bitmap = fnc_Icono(Opcion.Icono, 0, True, True).ToBitmap()
                ' The control keeps a clone, so disposing the temporary bitmap right after does
                ' not affect the image shown.
                MiComboAux.SmallImage = Bit.Clone
                Bit.Dispose()

                ' The large image is fetched with the second index only when the option asks for a
                ' large icon; otherwise LargeImage stays unset.
                If Opcion.TamaIco = TamanoIcono.Grande Then
                    Bit = fnc_Icono(Opcion.Icono, 1, True, False).ToBitmap()
                    MiComboAux.LargeImage = Bit.Clone
                    Bit.Dispose()
                End If
            Catch ex As Exception
            End Try
        End If
        MiComboAux.Tag = Clave

        ' If Clave is already in F_ID, the entry added first is kept. The new control is still
        ' returned and tagged, but it is not added again.
        Opcion.Objeto = MiComboAux
        If Not F_ID.Contains(Clave) Then _
            F_ID.Add(Opcion, Clave)
        Return MiComboAux
    End Function
    ''' <summary>
    ''' Same steps as fnc_NuevoCombo, producing a RibbonEditBox.
    ''' </summary>
    Private Function fnc_NuevoEditBox(ByVal Clave As String) As C1.Win.C1Ribbon.RibbonEditBox
        Dim MiEditBoxAux As New C1.Win.C1Ribbon.RibbonEditBox
        Dim Opcion As OpcionesMenu = F_IDAux.Item(Clave)

        If IsNumeric(Opcion.Nombre) Then MiEditBoxAux.Name = "s" & Opcion.Nombre Else MiEditBoxAux.Name = Opcion.Nombre
        MiEditBoxAux.Text = Opcion.Descripcion
        MiEditBoxAux.Description = Opcion.Descripcion
        MiEditBoxAux.ToolTip = fnc_ToolTip(Opcion.Descripcion & IIf(Opcion.ShortCut <> "", "  (" & Opcion.ShortCut & ") ", ""), Opcion.ToolTip)
        MiEditBoxAux.Visible = Opcion.Visible
        If Opcion.SoloIcono Then MiEditBoxAux.Text = ""

        If Opcion.Icono <> "" Then
            Try
                Dim Bit As Drawing.Bitmap = fnc_Icono(Opcion.Icono, 0, True, True).ToBitmap()
                MiEditBoxAux.SmallImage = Bit.Clone
                Bit.Dispose()

                If Opcion.TamaIco = TamanoIcono.Grande Then
                    Bit = fnc_Icono(Opcion.Icono, 1, True, False).ToBitmap()
                    MiEditBoxAux.LargeImage = Bit.Clone
                    Bit.Dispose()
                End If
            Catch ex As Exception
            End Try
        End If
        MiEditBoxAux.Tag = Clave

        Opcion.Objeto = MiEditBoxAux
        If Not F_ID.Contains(Clave) Then _
            F_ID.Add(Opcion, Clave)
        Return MiEditBoxAux
    End Function
    ''' <summary>
    ''' Differs from the combo factory: the description goes to Label rather than Text/Description,
    ''' and the tooltip is the raw option tooltip without fnc_ToolTip or the shortcut suffix.
    ''' </summary>
    Private Function fnc_NuevoNumBox(ByVal Clave As String) As C1.Win.C1Ribbon.RibbonNumericBox
        Dim MiNumBoxAux As New C1.Win.C1Ribbon.RibbonNumericBox
        Dim Opcion As OpcionesMenu = F_IDAux.Item(Clave)

        If IsNumeric(Opcion.Nombre) Then MiNumBoxAux.Name = "s" & Opcion.Nombre Else MiNumBoxAux.Name = Opcion.Nombre
        MiNumBoxAux.Label = Opcion.Descripcion
        MiNumBoxAux.ToolTip = Opcion.ToolTip
        MiNumBoxAux.Visible = Opcion.Visible
        ' Only Text is cleared for icon-only options; the Label set above still shows the
        ' description.
        If Opcion.SoloIcono Then MiNumBoxAux.Text = ""

        If Opcion.Icono <> "" Then
            Try
                Dim Bit As Drawing.Bitmap = fnc_Icono(Opcion.Icono, 0, True, True).ToBitmap()
                MiNumBoxAux.SmallImage = Bit.Clone
                Bit.Dispose()

                If Opcion.TamaIco = TamanoIcono.Grande Then
                    Bit = fnc_Icono(Opcion.Icono, 1, True, False).ToBitmap()
                    MiNumBoxAux.LargeImage = Bit.Clone
                    Bit.Dispose()
                End If
            Catch ex As Exception
            End Try
        End If
        MiNumBoxAux.Tag = Clave

        Opcion.Objeto = MiNumBoxAux
        If Not F_ID.Contains(Clave) Then _
            F_ID.Add(Opcion, Clave)
        Return MiNumBoxAux
    End Function
    ''' <summary>
    ''' Sets no text or description at all; apart from icons and tag, only the raw tooltip and
    ''' visibility come from the option.
    ''' </summary>
    Private Function fnc_NuevoColorPicker(ByVal Clave As String) As C1.Win.C1Ribbon.RibbonColorPicker
        Dim MiColorPickerAux As New C1.Win.C1Ribbon.RibbonColorPicker
        Dim Opcion As OpcionesMenu = F_IDAux.Item(Clave)

        If IsNumeric(Opcion.Nombre) Then MiColorPickerAux.Name = "s" & Opcion.Nombre Else MiColorPickerAux.Name = Opcion.Nombre
        MiColorPickerAux.ToolTip = Opcion.ToolTip
        MiColorPickerAux.Visible = Opcion.Visible
        If Opcion.SoloIcono Then MiColorPickerAux.Text = ""

        If Opcion.Icono <> "" Then
            Try
                Dim Bit As Drawing.Bitmap = fnc_Icono(Opcion.Icono, 0, True, True).ToBitmap()
                MiColorPickerAux.SmallImage = Bit.Clone
                Bit.Dispose()
                If Opcion.TamaIco = TamanoIcono.Grande Then
                    Bit = fnc_Icono(Opcion.Icono, 1, True, False).ToBitmap()
                    MiColorPickerAux.LargeImage = Bit.Clone
                    Bit.Dispose()
                End If
            Catch ex As Exception
            End Try
        End If
        MiColorPickerAux.Tag = Clave

        Opcion.Objeto = MiColorPickerAux
        If Not F_ID.Contains(Clave) Then _
            F_ID.Add(Opcion, Clave)
        Return MiColorPickerAux
    End Function
    ''' <summary>
    ''' Labels get only name, text, visibility and tag: no icon, no tooltip and no handlers.
    ''' </summary>
    Private Function fnc_NuevoLabel(ByVal Clave As String) As C1.Win.C1Ribbon.RibbonLabel
        Dim NuevoLabel As New C1.Win.C1Ribbon.RibbonLabel
        Dim Opcion As OpcionesMenu = F_IDAux.Item(Clave)

        If IsNumeric(Opcion.Nombre) Then NuevoLabel.Name = "s" & Opcion.Nombre Else NuevoLabel.Name = Opcion.Nombre
        NuevoLabel.Text = Opcion.Descripcion
        NuevoLabel.Visible = Opcion.Visible
        NuevoLabel.Tag = Clave

        Opcion.Objeto = NuevoLabel
        If Not F_ID.Contains(Clave) Then _
            F_ID.Add(Opcion, Clave)
        Return NuevoLabel
    End Function
    ''' <summary>
    ''' Creates the query input box used by fnc_CreaTipoConsulta. The option's tooltip becomes the
    ''' Description, and the box starts with no Text.
    ''' </summary>
    Private Function fnc_NuevoTipoConsulta(ByVal Clave As String) As C1.Win.C1Ribbon.RibbonEditBox
        Dim MiTipoConsulta As New C1.Win.C1Ribbon.RibbonEditBox
        Dim Opcion As OpcionesMenu = F_IDAux.Item(Clave)
        If IsNumeric(Opcion.Nombre) Then MiTipoConsulta.Name = "s" & Opcion.Nombre Else MiTipoConsulta.Name = Opcion.Nombre
        MiTipoConsulta.Description = Opcion.ToolTip
        MiTipoConsulta.Visible = Opcion.Visible

        ' Fixed width for the typing area, independent of the option settings.
        MiTipoConsulta.TextAreaWidth = 200
        MiTipoConsulta.Tag = Clave
        ' Enter in this box runs the query through prc_MiTipoConsulta_KeyPress; without this
        ' handler the typed text would never be used.
        AddHandler MiTipoConsulta.KeyPress, AddressOf prc_MiTipoConsulta_KeyPress

        Opcion.Objeto = MiTipoConsulta
        If Not F_ID.Contains(Clave) Then _
            F_ID.Add(Opcion, Clave)
        Return MiTipoConsulta
    End Function
    Private Sub prc_MiTipoConsulta_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Enter gives a carriage return; every other key falls through to normal typing.
        If e.KeyChar = ControlChars.Cr Then
            Try
                Dim CajaConsulta As C1.Win.C1Ribbon.RibbonEditBox = CType(sender, C1.Win.C1Ribbon.RibbonEditBox)
                ' The Tag holds Clave as a string, so Val turns it back into a number to match
                ' ListaID entries by ID. For example, Tag "25" matches the entry with ID 25, and
                ' only the first match is taken.
                Dim Opcion As OpcionesMenu = (From o In ListaID Where o.ID = Val(CajaConsulta.Tag) Take 1)(0)
                ' The box's current text is passed as the query value together with the matched
                ' option.
                prc_OpcionConsulta(Opcion, CajaConsulta.Text.ToString)

            Catch ex As Exception
                ' Any error while resolving or running the query is shown to the user instead of
                ' escaping the key handler.
                MsgBox(ex.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Built like the combo factory, but also wires the button's own click to the shared
    ''' prc_BotonClick and its drop-down to prc_DropDownSplit.
    ''' </summary>
    Private Function fnc_NuevoSplitBoton(ByVal Clave As String) As C1.Win.C1Ribbon.RibbonSplitButton
        Dim NuevoSplitBoton As New C1.Win.C1Ribbon.RibbonSplitButton
        Dim Opcion As OpcionesMenu = F_IDAux.Item(Clave)

        If IsNumeric(Opcion.Nombre) Then NuevoSplitBoton.Name = "s" & Opcion.Nombre Else NuevoSplitBoton.Name = Opcion.Nombre
        NuevoSplitBoton.Text = Opcion.Descripcion
        NuevoSplitBoton.Description = Opcion.Descripcion
        NuevoSplitBoton.ToolTip = fnc_ToolTip(Opcion.Descripcion & IIf(Opcion.ShortCut <> "", "  (" & Opcion.ShortCut & ") ", ""), Opcion.ToolTip)
        NuevoSplitBoton.Visible = Opcion.Visible
        If Opcion.SoloIcono Then NuevoSplitBoton.Text = ""

        If Opcion.Icono <> "" Then
            Try
                Dim Bit As Drawing.Bitmap = fnc_Icono(Opcion.Icono, 0, True, True).ToBitmap()
                NuevoSplitBoton.SmallImage = Bit.Clone
                Bit.Dispose()

                If Opcion.TamaIco = TamanoIcono.Grande Then
                    Bit = fnc_Icono(Opcion.Icono, 1, True, False).ToBitmap()
                    NuevoSplitBoton.LargeImage = Bit.Clone
                    Bit.Dispose()
                End If
            Catch ex As Exception
            End Try
        End If

        NuevoSplitBoton.Tag = Clave

        AddHandler NuevoSplitBoton.Click, AddressOf prc_BotonClick
        AddHandler NuevoSplitBoton.DropDown, AddressOf prc_DropDownSplit
        Opcion.Objeto = NuevoSplitBoton
        If Not F_ID.Contains(Clave) Then _
            F_ID.Add(Opcion, Clave)
        Return NuevoSplitBoton
    End Function
    ''' <summary>
    ''' Adds the split button to a ribbon group; the overload below nests it inside another split
    ''' button. Both return Nothing on any failure.
    ''' </summary>
    Private Function fnc_CreaSplitBoton(ByVal Grupo As C1.Win.C1Ribbon.RibbonGroup, ByVal Clave As String) As C1.Win.C1Ribbon.RibbonSplitButton
        Try
            Dim NuevoSplitBoton As C1.Win.C1Ribbon.RibbonSplitButton = fnc_NuevoSplitBoton(Clave)
            Grupo.Items.Add(NuevoSplitBoton)
            Return NuevoSplitBoton
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Private Function fnc_CreaSplitBoton(ByVal Grupo As C1.Win.C1Ribbon.RibbonSplitButton, ByVal Clave As String) As C1.Win.C1Ribbon.RibbonSplitButton
        Try
            Dim NuevoSplitBoton As C1.Win.C1Ribbon.RibbonSplitButton = fnc_NuevoSplitBoton(Clave)
            Grupo.Items.Add(NuevoSplitBoton)
            Return NuevoSplitBoton
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region

#Region " Botones "
    ''' <summary>
    ''' Toggle-button factory. Beyond the common pattern, it shows the shortcut text on the button,
    ''' starts in the Pressed state the caller passes, and routes clicks to prc_BotonClick.
    ''' </summary>
    Private Function fnc_NuevoToggleBoton(ByVal Clave As String, ByVal Pressed As Boolean) As C1.Win.C1Ribbon.RibbonToggleButton
        Dim ToggleBoton As New C1.Win.C1Ribbon.RibbonToggleButton
        Dim Opcion As OpcionesMenu = F_IDAux.Item(Clave)

        If IsNumeric(Opcion.Nombre) Then ToggleBoton.Name = "s" & Opcion.Nombre Else ToggleBoton.Name = Opcion.Nombre
        ' The shortcut appears both as the button's display string and inside the tooltip built
        ' below.
        If Opcion.ShortCut <> "" Then
            ToggleBoton.ShortcutKeyDisplayString = Opcion.ShortCut
        End If
        ToggleBoton.Text = Opcion.Descripcion
        ToggleBoton.Description = Opcion.Descripcion
        ToggleBoton.ToolTip = fnc_ToolTip(Opcion.Descripcion & IIf(Opcion.ShortCut <> "", "  (" & Opcion.ShortCut & ") ", ""), Opcion.ToolTip)
        ToggleBoton.Visible = Opcion.Visible
        If Opcion.SoloIcono Then ToggleBoton.Text = ""

        If Opcion.Icono <> "" Then
            Try
                Dim Bit As Drawing.Bitmap = fnc_Icono(Opcion.Icono, 0, True, True).ToBitmap()
                ToggleBoton.SmallImage = Bit.Clone
                Bit.Dispose()

                If Opcion.TamaIco = TamanoIcono.Grande Then
                    Bit = fnc_Icono(Opcion.Icono, 1, True, False).ToBitmap()
                    ToggleBoton.LargeImage = Bit.Clone
                    Bit.Dispose()
                End If
            Catch ex As Exception
            End Try
        End If
        ToggleBoton.Tag = Clave
        ToggleBoton.Pressed = Pressed 'Le asigno el valor que me envían
        AddHandler ToggleBoton.Click, AddressOf prc_BotonClick

        Opcion.Objeto = ToggleBoton
        If Not F_ID.Contains(Clave) Then _
            F_ID.Add(Opcion, Clave)
        Return ToggleBoton
    End Function
    ''' <summary>
    ''' The four fnc_CreaToggleBoton overloads differ only in the container the button is added to:
    ''' toggle group, ribbon group, menu or split button. Each returns Nothing on failure.
    ''' </summary>
    Private Function fnc_CreaToggleBoton(ByVal Grupo As C1.Win.C1Ribbon.RibbonToggleGroup, ByVal Clave As String, ByVal Pressed As Boolean) As C1.Win.C1Ribbon.RibbonToggleButton
        Try
            Dim NuevoToggleBoton As C1.Win.C1Ribbon.RibbonToggleButton = fnc_NuevoToggleBoton(Clave, Pressed)
            Grupo.Items.Add(NuevoToggleBoton)
            Return NuevoToggleBoton
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Private Function fnc_CreaToggleBoton(ByVal Grupo As C1.Win.C1Ribbon.RibbonGroup, ByVal Clave As String, ByVal Pressed As Boolean) As C1.Win.C1Ribbon.RibbonToggleButton
        Try
            Dim NuevoToggleBoton As C1.Win.C1Ribbon.RibbonToggleButton = fnc_NuevoToggleBoton(Clave, Pressed)
            Grupo.Items.Add(NuevoToggleBoton)
            Return NuevoToggleBoton
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Private Function fnc_CreaToggleBoton(ByVal PopupMenu As C1.Win.C1Ribbon.RibbonMenu, ByVal Clave As String, ByVal Pressed As Boolean) As C1.Win.C1Ribbon.RibbonToggleButton
        Try
            Dim NuevoToggleBoton As C1.Win.C1Ribbon.RibbonToggleButton = fnc_NuevoToggleBoton(Clave, Pressed)
            PopupMenu.Items.Add(NuevoToggleBoton)
            Return NuevoToggleBoton
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Private Function fnc_CreaToggleBoton(ByVal PopupMenu As C1.Win.C1Ribbon.RibbonSplitButton, ByVal Clave As String, ByVal Pressed As Boolean) As C1.Win.C1Ribbon.RibbonToggleButton
        Try
            Dim NuevoToggleBoton As C1.Win.C1Ribbon.RibbonToggleButton = fnc_NuevoToggleBoton(Clave, Pressed)
            PopupMenu.Items.Add(NuevoToggleBoton)
            Return NuevoToggleBoton
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Adds a button built by fnc_NuevoBoton to a split button's drop-down list and makes it
    ''' owner-drawn.
    ''' </summary>
    Private Function fnc_CreaBoton(ByVal Boton As C1.Win.C1Ribbon.RibbonSplitButton, ByVal Clave As String) As C1.Win.C1Ribbon.RibbonButton
        Try
            Dim NewButton As C1.Win.C1Ribbon.RibbonButton = fnc_NuevoBoton(Clave)
            Boton.Items.Add(NewButton)
            ' OwnerDraw is set only after the button is in the container; from then on, drawing
            ' and sizing come from the handlers below.
            NewButton.OwnerDraw = True
            AddHandler NewButton.DrawItem, AddressOf prc_DibujaBotonEnSplit
            ' The same handler serves both DrawItem and MeasureItem, so prc_DibujaBotonEnSplit
            ' must handle both event argument types.
            AddHandler NewButton.MeasureItem, AddressOf prc_DibujaBotonEnSplit
            Return NewButton
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same as the split-button overload but for a RibbonMenu: the button is added to the menu,
    ''' made owner-drawn and wired to prc_DibujaBotonEnSplit.
    ''' </summary>
    Private Function fnc_CreaBoton(ByVal Menu As C1.Win.C1Ribbon.RibbonMenu, ByVal Clave As String) As C1.Win.C1Ribbon.RibbonButton
        Try
            Dim NewButton As C1.Win.C1Ribbon.RibbonButton = fnc_NuevoBoton(Clave)
            Menu.Items.Add(NewButton)
            NewButton.OwnerDraw = True
            AddHandler NewButton.DrawItem, AddressOf prc_DibujaBotonEnSplit
            AddHandler NewButton.MeasureItem, AddressOf prc_DibujaBotonEnSplit
            Return NewButton
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region

End Class
