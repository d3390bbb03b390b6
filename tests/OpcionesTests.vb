''' <summary>
''' These tests check how a built cl_Ribbon reacts to use: clicks, Enter in an edit box and shortcut
''' keys turning into Ribbon_Click and Ribbon_Consulta, switching module and contextual tabs,
''' reading and changing options through its indexed properties, dynamic buttons, and Dispose. Each
''' test builds a fresh ribbon with fnc_Ribbon and hooks its events before raising control events
''' with prc_Disparar. That helper calls the control's event delegate directly, so no form or
''' message loop is needed. Which clicks and keys count depends on the tabs shown, so
''' prc_TabsVisibles and prc_ActivaTabContext are called between raised events, and their order
''' decides the result.
''' </summary>
Public Class OpcionesTests

    <Fact>
    Public Sub ElClicLanzaSuOpcionSalvoEnSolapaOcultaOContextualNoSeleccionada()
        Dim Menu = fnc_Ribbon()
        Dim Clicks = fnc_Clicks(Menu)
        prc_Disparar(fnc_Control(Menu, 120), "Click", EventArgs.Empty)
        prc_Disparar(fnc_Control(Menu, 10020), "Click", EventArgs.Empty)
        Menu.prc_TabsVisibles(cl_Ribbon.TabsVisibles.Gestion)
        prc_Disparar(fnc_Control(Menu, 15020), "Click", EventArgs.Empty)
        prc_Disparar(fnc_Control(Menu, 10020), "Click", EventArgs.Empty)
        Menu.prc_ActivaTabContext(cl_Ribbon.ContextTabs.GestionArticulos)
        prc_Disparar(fnc_Control(Menu, 15020), "Click", EventArgs.Empty)

        Assert.Equal({120, 10020, 15020}, Clicks)
    End Sub

    <Fact>
    Public Sub AceptaBotonesLanzadoresYSplitsSolamente()
        Dim Menu = fnc_Ribbon()
        Dim Clicks = fnc_Clicks(Menu)
        ' The group 110 launcher, the split button 130 and the toggle 157 each raise their option.
        prc_Disparar(fnc_Control(Menu, 110), "DialogLauncherClick", EventArgs.Empty)
        prc_Disparar(fnc_Control(Menu, 130), "Click", EventArgs.Empty)
        prc_Disparar(fnc_Control(Menu, 157), "Click", EventArgs.Empty)
        ' Control 151, passed straight to prc_BotonClick, raises nothing, nor does a button added
        ' by hand that the menu did not build.
        Menu.prc_BotonClick(fnc_Control(Menu, 151), EventArgs.Empty)
        Dim Ajeno As New RibbonButton
        CType(fnc_Control(Menu, 150), RibbonGroup).Items.Add(Ajeno)
        Menu.prc_BotonClick(Ajeno, EventArgs.Empty)

        Assert.Equal({110, 130, 157}, Clicks)
    End Sub

    <Fact>
    Public Sub IntroEnLaConsultaLanzaRibbonConsulta()
        Dim Menu = fnc_Ribbon()
        Dim Consultas As New List(Of String)
        AddHandler Menu.Ribbon_Consulta, Sub(Opcion, Texto) Consultas.Add(Opcion.ID & ":" & Texto)
        Dim Caja As RibbonEditBox = fnc_Control(Menu, 155)
        Caja.Text = "ACME"
        ' A plain key does nothing; only Enter, char 13, raises Ribbon_Consulta with the option
        ' and the box's current text.
        prc_Disparar(Caja, "KeyPress", New KeyPressEventArgs("a"c))
        prc_Disparar(Caja, "KeyPress", New KeyPressEventArgs(ChrW(13)))

        Assert.Equal({"155:ACME"}, Consultas)
    End Sub

    <Fact>
    Public Sub LaTeclaDeAccesoLanzaSuOpcion()
        Dim Menu = fnc_Ribbon()
        Dim Clicks = fnc_Clicks(Menu)
        Menu.prc_TabsVisibles(cl_Ribbon.TabsVisibles.Gestion)
        Dim Otra As New KeyEventArgs(Keys.Control Or Keys.F7)
        Menu.Ribbon_KeyDown(Otra)
        Dim Tecla As New KeyEventArgs(Menu.fnc_ShortCutKeys("Ctrl+F5"))
        Menu.Ribbon_KeyDown(Tecla)

        ' An unbound combination is left unhandled for the form, while a bound one is marked
        ' handled and raises its option.
        Assert.False(Otra.Handled)
        Assert.True(Tecla.Handled)
        Assert.Equal({10020}, Clicks)
    End Sub

    <Fact>
    Public Sub InterpretaLasTeclasDeAcceso()
        Dim Menu = fnc_Ribbon()
        Assert.Equal(Keys.Control Or Keys.F5, Menu.fnc_ShortCutKeys("Ctrl+F5"))
        ' "Ctrl" and "Control" both give the Control key, and "Supr" and "Ins" give Delete and
        ' Insert.
        Assert.Equal(Keys.Control Or Keys.Delete, Menu.fnc_ShortCutKeys("Control+Supr"))
        Assert.Equal(Keys.Shift Or Keys.F2, Menu.fnc_ShortCutKeys("Alt+Mayus+F2"))
        Assert.Equal(Keys.Alt Or Keys.Insert Or Keys.F1, Menu.fnc_ShortCutKeys("Alt+Ins+F1"))
        Assert.Equal(Keys.Control Or Keys.S, Menu.fnc_ShortCutKeys("Ctrl+S"))
        Assert.Equal(Keys.F3, Menu.fnc_ShortCutKeys("F3"))
        ' "Supr" alone gives no key, while "F3" alone is accepted, and an empty text gives
        ' Keys.None.
        Assert.Equal(Keys.None, Menu.fnc_ShortCutKeys("Supr"))
        Assert.Equal(Keys.None, Menu.fnc_ShortCutKeys(""))
    End Sub

    <Fact>
    Public Sub CambiarDeModuloMuestraSusSolapasConSusGruposYTeclas()
        Dim Menu = fnc_Ribbon()
        Menu.prc_TabsVisibles(cl_Ribbon.TabsVisibles.Gestion)

        ' Switching to Gestion selects tab 10000, shows its groups and keeps tab 100 visible,
        ' while hiding the Contabilidad tab and the contextual group.
        Assert.Equal(cl_Ribbon.TabsVisibles.Gestion, Menu.GrupoActual)
        Dim Gestion As RibbonTab = fnc_Control(Menu, 10000)
        Assert.True(Gestion.Visible And Gestion.Selected)
        Assert.True(Menu.Visible(10010) And Menu.Visible(10020) And Menu.Visible(100))
        Assert.False(Menu.Visible(30000) Or Menu.Visible(15000))
        Assert.Equal(Keys.Control Or Keys.F5, CType(fnc_Control(Menu, 10020), RibbonButton).ShortcutKeys)
        ' The search combo is pointed at the same dictionary object for the module, not a copy.
        Assert.Same(FormsWELTEVAN.CrearOpcionesMenu.V_OpcionesFactuSOL, Menu.cmbBUS.Valores)

        ' Switching to Contabilidad hides Gestion, selects tab 30000, removes Gestion's shortcut
        ' and swaps the search list to V_OpcionesContaSOL.
        Menu.prc_TabsVisibles(cl_Ribbon.TabsVisibles.Contabilidad)
        Assert.False(Gestion.Visible)
        Assert.True(CType(fnc_Control(Menu, 30000), RibbonTab).Selected)
        Assert.Equal(Keys.None, CType(fnc_Control(Menu, 10020), RibbonButton).ShortcutKeys)
        Assert.Same(FormsWELTEVAN.CrearOpcionesMenu.V_OpcionesContaSOL, Menu.cmbBUS.Valores)
    End Sub

    <Fact>
    Public Sub LaSolapaContextualSeMuestraYSeQuitaSinTocarElResto()
        Dim Menu = fnc_Ribbon()
        Menu.prc_TabsVisibles(cl_Ribbon.TabsVisibles.Gestion)
        Dim Contextual As RibbonContextualTabGroup = fnc_Control(Menu, 15000)
        ' sNONE leaves the contextual group hidden.
        Menu.prc_ActivaTabContext(cl_Ribbon.ContextTabs.sNONE)
        Assert.False(Contextual.Visible)

        ' Showing the contextual group selects its first tab and sets its shortcut, while the
        ' module's tab and groups stay visible; removing it hides only the group.
        Menu.prc_ActivaTabContext(cl_Ribbon.ContextTabs.GestionArticulos)
        Assert.True(Contextual.Visible And Contextual.Tabs(0).Selected)
        Assert.Equal(Keys.Control Or Keys.F6, CType(fnc_Control(Menu, 15020), RibbonButton).ShortcutKeys)
        Assert.True(Menu.Visible(10000) And Menu.Visible(10010) And Menu.Visible(10020) And Menu.Visible(100))

        Menu.prc_QuitaTabContext(cl_Ribbon.ContextTabs.GestionArticulos)
        Assert.False(Contextual.Visible)
        Assert.True(Menu.Visible(10000) And Menu.Visible(10010) And Menu.Visible(10020) And Menu.Visible(100))
    End Sub

    <Fact>
    Public Sub LeeYCambiaUnaOpcion()
        Dim Menu = fnc_Ribbon()
        Dim Abrir As RibbonButton = fnc_Control(Menu, 121)
        ' The indexed members accept an ID as a number or as a string.
        Assert.Equal("Abrir", Menu.OpcionMenu("121").Descripcion)

        Menu.Activo(121) = False
        Menu.Texto(121) = "Abrir..."
        Menu.Visible("121") = False
        Menu.VisibleSeparador(121) = False
        Menu.Presionado("157") = False
        Menu.Control(121).Description = "Abre un documento"
        Menu.Control(121).ToolTip = "Desde el disco"

        Assert.False(Abrir.Enabled Or Menu.Activo(121))
        Assert.Equal("Abrir...", Menu.Texto("121"))
        Assert.False(Abrir.Visible Or Menu.Visible("121"))
        Assert.False(CType(fnc_Control(Menu, 110), RibbonGroup).Items(1).Visible)
        Assert.False(Menu.Presionado("157"))
        ' Presionado is False for option 120, a plain button.
        Assert.False(Menu.Presionado("120"))
        Assert.Equal("Abrir...", Menu.Control(121).Text)
        ' A Description set through Control ends up as the tooltip's bold title.
        Assert.Contains("<b><parm>Abre un documento</parm></b>", Abrir.ToolTip)
        Assert.Contains("Desde el disco", Menu.Control(121).ToolTip)
    End Sub

    <Fact>
    Public Sub UnaOpcionDesconocidaNoSeLeeNiSeCambia()
        Dim Menu = fnc_Ribbon()
        ' Unknown or empty IDs are ignored by the setters. The getters give False or "", and
        ' OpcionMenu returns an option whose Objeto is Nothing rather than throwing.
        Menu.Activo(99999) = False
        Menu.Texto("") = "x"
        Menu.Visible(0) = True

        Assert.False(Menu.Activo(99999) Or Menu.Activo(0) Or Menu.Visible("nada") Or Menu.Presionado(""))
        Assert.Equal("", Menu.Texto(99999) & Menu.Texto("nada"))
        Assert.Null(Menu.OpcionMenu(99999).Objeto)
    End Sub

    <Fact>
    Public Sub AgregaPulsaYEliminaBotonesDinamicos()
        Dim Menu = fnc_Ribbon()
        Dim Clicks = fnc_Clicks(Menu)
        Dim Grupo As RibbonToggleGroup = fnc_Control(Menu, 144)
        ' The new button gets option ID 901, name "Reciente1" and text "Informe.pdf" inside toggle
        ' group 144, and True makes it pressed. Its click raises 901 like a built option.
        Dim Boton = Menu.fnc_NuevoBotonDinamicoToggleGroupEnPopUp(901, 144, "Reciente1", "Informe.pdf", True)
        Menu.fnc_NuevoBotonDinamicoToggleGroupEnPopUp(902, 144, "Reciente2", "Carta.doc")
        prc_Disparar(Boton, "Click", EventArgs.Empty)

        Assert.Equal({901}, Clicks)
        Assert.Equal({"Informe.pdf", "Carta.doc"}, Grupo.Items.Select(Function(i) i.Text))
        Assert.True(Menu.Presionado("Reciente1"))

        ' Removing by name drops that button only, and removing without a name empties the group.
        ' Afterwards ID 902 is no longer known to the menu.
        Assert.True(Menu.fnc_EliminarBotonesDinamicoToggleGroup(144, "Reciente1"))
        Assert.Equal({"Carta.doc"}, Grupo.Items.Select(Function(i) i.Text))
        Assert.True(Menu.fnc_EliminarBotonesDinamicoToggleGroup(144))
        Assert.Empty(Grupo.Items)
        Assert.False(Menu.Visible(902))
        ' Option 120 is not a toggle group, so the call returns False.
        Assert.False(Menu.fnc_EliminarBotonesDinamicoToggleGroup(120))
    End Sub

    <Fact>
    Public Sub DisposeSueltaManejadoresYControles()
        Dim R As New C1Ribbon
        Dim Menu = fnc_Ribbon(R)
        Dim Clicks = fnc_Clicks(Menu)
        Dim Nuevo As RibbonButton = fnc_Control(Menu, 120)
        ' Dispose unhooks the controls, so their clicks raise nothing, and it disposes and empties
        ' the C1Ribbon passed in. Option lookups then give False, and a second Dispose must not
        ' throw.
        Menu.Dispose()
        prc_Disparar(Nuevo, "Click", EventArgs.Empty)

        Assert.Empty(Clicks)
        Assert.True(R.IsDisposed)
        Assert.Empty(R.Tabs)
        Assert.False(Menu.Activo(120))
        Menu.Dispose()
    End Sub

End Class
