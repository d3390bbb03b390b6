Imports System.IO

Public Class ConstruccionTests

    Private Shared Function fnc_Nombres(ByVal Items As IEnumerable(Of RibbonItem)) As String()
        Return Items.Select(Function(i) If(TypeOf i Is RibbonSeparator, "|", i.Name)).ToArray
    End Function

    <Fact>
    Public Sub ConstruyeElRibbonCompletoDesdeMenuXml()
        ' Passing our own C1Ribbon lets the test inspect the tabs, groups and items that the
        ' builder adds to it.
        Dim R As New C1Ribbon
        Dim Menu = fnc_Ribbon(R)

        ' The expected order puts s30000 and s40000 ahead of s20000, so tabs are not sorted by ID
        ' and must come out in exactly this order.
        Assert.Equal({"s100", "s10000", "s30000", "s40000", "s20000", "s50000", "s60000"}, R.Tabs.Select(Function(t) t.Name))
        ' Right after construction only tab s100 is visible; the other tabs and contextual group
        ' s15000 stay hidden until they are switched on.
        Assert.True(R.Tabs("s100").Visible)
        Assert.False(R.Tabs("s10000").Visible)
        Assert.False(R.ContextualTabGroups("s15000").Visible)
        Assert.Equal(ContextualTabColor.Red, R.ContextualTabGroups("s15000").Color)

        Dim Archivo = R.Tabs("s100").Groups("s110")
        Assert.Equal("Archivo", Archivo.Text)
        Assert.True(Archivo.HasLauncherButton)
        ' Each "|" stands for a separator, so this checks both the item order and that the
        ' separator sits between s120 and s121.
        Assert.Equal({"s120", "|", "s121", "s122", "s130", "s140"}, fnc_Nombres(Archivo.Items))
        Dim Nuevo As RibbonButton = Archivo.Items("s120")
        Assert.Equal("Nuevo", Nuevo.Text)
        Assert.Contains("Crea un documento", Nuevo.ToolTip)
        ' Every button built from the menu carries both a 16-pixel small image and a 32-pixel
        ' large image.
        Assert.Equal(New Size(16, 16), Nuevo.SmallImage.Size)
        Assert.Equal(New Size(32, 32), Nuevo.LargeImage.Size)
        Assert.False(Archivo.Items("s122").Visible)
        Assert.Equal({"s131", "s132", "|", "s134", "s135"}, fnc_Nombres(CType(Archivo.Items("s130"), RibbonSplitButton).Items))

        Dim Datos = R.Tabs("s100").Groups("s150")
        ' Group s150 must hold exactly these control types in this order, one for each kind of
        ' input the menu can declare.
        Assert.Equal({GetType(RibbonComboBox), GetType(RibbonEditBox), GetType(RibbonNumericBox), GetType(RibbonColorPicker),
                      GetType(RibbonLabel), GetType(RibbonEditBox), GetType(RibbonToggleGroup)}, Datos.Items.Select(Function(i) i.GetType))
        Assert.True(CType(fnc_Control(Menu, 157), RibbonToggleButton).Pressed)
        ' The search box sits inside panBUS, and panBUS is placed directly on the ribbon rather
        ' than inside a group.
        Assert.Same(Menu.txtBUS.Parent, Menu.panBUS)
        Assert.Same(R, Menu.panBUS.Parent)

        Assert.True(fnc_Ribbon(ClienteEspecial:="CLIENTE1").Visible(122))
    End Sub

    <Fact>
    Public Sub ColocaCadaHijoEnElPadreQueNombraIDPadre()
        Dim Menu = fnc_Ribbon()
        ' The cast to Object makes Items late-bound, so one lambda can read the children of split
        ' buttons and other containers whatever their class.
        Dim Items = Function(ID As Integer) fnc_Nombres(CType(fnc_Control(Menu, ID), Object).Items)

        Assert.Equal({"s133"}, Items(132))
        ' Option 137 is itself a child of 135 and holds 138 and 139, so children are attached at
        ' any depth of nesting.
        Assert.Equal({"s136", "137"}, Items(135))
        Assert.Equal({"s138", "s139"}, Items(137))
        Assert.Equal({"s141", "s142", "144"}, Items(140))
        Assert.Equal({"s143"}, Items(142))
    End Sub

    <Fact>
    Public Sub ConstruyeLaVentanaDeFicheroDesdeMenuFicheros()
        Dim R As New C1Ribbon
        ' A non-empty third argument builds only the window ribbon from that menu section. It
        ' yields no main tabs, puts the window's group in the first tab of contextual group
        ' s15000, and creates no search panel.
        Dim Menu As New cl_Ribbon(R, "", "Articulos", False, "", "0;116;200")

        Assert.Empty(R.Tabs)
        Dim Ficha = R.ContextualTabGroups("s15000").Tabs(0).Groups("s15010")
        Assert.Equal({"Guardar", "Imprimir"}, Ficha.Items.Select(Function(i) i.Text))
        Assert.Equal(Keys.Control Or Keys.F6, CType(Ficha.Items("s15020"), RibbonButton).ShortcutKeys)
        Assert.Null(Menu.panBUS)
    End Sub

    <Fact>
    Public Sub EnModoDisenoLeeLaCarpetaDelAjuste()
        ' Writes a one-tab Menu.xml under Recursos\Menús in a fresh temp folder, so the
        ' design-mode constructor can be shown to read from there.
        Dim Carpeta = Path.Combine(Path.GetTempPath, Path.GetRandomFileName)
        Directory.CreateDirectory(Path.Combine(Carpeta, "Recursos", "Menús"))
        File.WriteAllText(Path.Combine(Carpeta, "Recursos", "Menús", "Menu.xml"),
                          "<Menu xmlns=""http://tempuri.org/Menu.xsd""><Suite><Tab ID='1'><Descripción>Diseño</Descripción></Tab></Suite></Menu>")
        FormsWELTEVAN.My.Settings.CarpetaDesarrollo = Carpeta
        Try
            Dim R As New C1Ribbon
            ' This overload, with True, takes its menu folder from Settings.CarpetaDesarrollo.
            ' Reload in the Finally block restores the stored setting so later tests read the
            ' shipped menus again.
            Dim Menu As New cl_Ribbon(R, True, "0;116;200")
            Assert.Equal({"Diseño"}, R.Tabs.Select(Function(t) t.Text))
        Finally
            FormsWELTEVAN.My.Settings.Reload()
            Directory.Delete(Carpeta, True)
        End Try
    End Sub

    <Fact>
    Public Sub EscribeCadaPasoEnElArchivoLog()
        ' Setting the shared ArchivoLOG turns on logging. Each line holds the step text, a space,
        ' and a stamp of four colon-separated numbers. Cutting at the last space, as in "Leyendo
        ' menú 1:2:3:4", leaves "Leyendo menú".
        cl_Ribbon.ArchivoLOG = Path.GetTempFileName
        Try
            fnc_Ribbon()
            Dim Lineas = File.ReadAllLines(cl_Ribbon.ArchivoLOG)
            Assert.Equal({"Iniciando Ribbon", "Leyendo menú", "Abriendo archivo de imágenes", "Creando opciones", "Fin crear opciones", "Fin creación ribbon"},
                         Lineas.Select(Function(l) l.Substring(0, l.LastIndexOf(" "))))
            Assert.All(Lineas, Sub(l) Assert.Matches(" \d+:\d+:\d+:\d+$", l))
        Finally
            File.Delete(cl_Ribbon.ArchivoLOG)
            ' The path is reset to "" so later tests, which share this static, do not write to a
            ' deleted file.
            cl_Ribbon.ArchivoLOG = ""
        End Try
    End Sub

    <Fact>
    Public Sub AplicaLosColoresDelRibbon()
        ' The colours are shared statics, read when the ribbon is built, so they must be set
        ' before fnc_Ribbon and restored in Finally.
        cl_Ribbon.ColorBaseRibbon = Color.FromArgb(10, 20, 30)
        cl_Ribbon.ColorLightRibbon = Color.FromArgb(40, 50, 60)
        Try
            Dim R As New C1Ribbon
            fnc_Ribbon(R)
            Dim Estilo As RibbonStyle = R.RibbonStyle
            ' ColorSet entry 1 takes the base colour and entry 18 is always white, while the
            ' shared brushes take the base and light colours.
            Assert.Equal(Color.FromArgb(10, 20, 30), Estilo.ColorSet(CType(1, StyleColor)))
            Assert.Equal(Color.White, Estilo.ColorSet(CType(18, StyleColor)))
            Assert.Equal(Color.FromArgb(10, 20, 30), cl_Ribbon.BrochaApp.Color)
            Assert.Equal(Color.FromArgb(40, 50, 60), cl_Ribbon.BrochaForm.Color)
        Finally
            cl_Ribbon.ColorBaseRibbon = Color.FromArgb(0, 116, 200)
            cl_Ribbon.ColorLightRibbon = Color.FromArgb(0, 140, 244)
        End Try
    End Sub

    <Fact>
    Public Sub InformaDelProgresoDeLaCreacion()
        Dim Pasos As New List(Of Integer())
        Dim Manejador As Ribbon_ProgresoCreacionEventHandler = Sub(Contador, Total) Pasos.Add({Contador, Total})
        ' The progress event is Shared, so the handler is removed in Finally to keep it from
        ' collecting steps raised by other tests.
        AddHandler cl_Ribbon.Ribbon_ProgresoCreacion, Manejador
        Try
            fnc_Ribbon()
        Finally
            RemoveHandler cl_Ribbon.Ribbon_ProgresoCreacion, Manejador
        End Try
        ' The counter must run 1, 2 … Total in steps of one with the same Total on every call,
        ' e.g. a Total of 4 gives 1, 2, 3, 4.
        Dim Ultimo = Pasos(0)(1)
        Assert.Equal(Enumerable.Range(1, Ultimo), Pasos.Select(Function(p) p(0)))
        Assert.All(Pasos, Sub(p) Assert.Equal(Ultimo, p(1)))
    End Sub

    <Fact>
    Public Sub DevuelveElRibbonQueNecesitaInvoke()
        Dim Menu = fnc_Ribbon()
        Dim R As New C1Ribbon
        ' Reading Handle creates the window on the test thread, so a call from the other thread
        ' must be marshalled back to it.
        Dim Handle = R.Handle
        Dim Devuelto As C1Ribbon = Nothing
        Dim Hilo As New Threading.Thread(Sub() Devuelto = Menu.fnc_AsignarRibbon(R))
        Hilo.Start()
        ' Pumping messages lets the marshalled call run on this thread; without it the worker
        ' would wait forever and the loop would never end.
        Do While Hilo.IsAlive
            Application.DoEvents()
        Loop
        Assert.Same(R, Devuelto)
    End Sub

End Class
