' Reads ribbon menu definitions from XML into Collections of OpcionesMenu objects, and fills
' per-product dictionaries of option descriptions. fnc_OpcionesMenu is the entry point. With an
' empty option name it parses the full menu and walks every suite section through
' fnc_OpcionesSuite; otherwise it parses the file menu and extracts one named block through
' fnc_OpcionesInternas. Both walkers pass each XML element to prc_AgregaOpcion, which reads its
' child elements with defaults, applies the special-client visibility rule and adds the result to
' the shared Collection through the fnc_ factory functions. V_ClienteEspecial must be set before
' loading, and each call to fnc_OpcionesSuite replaces all seven dictionaries.
Imports C1.Win.C1Ribbon
Imports System.Xml.Linq

''' <summary>
''' Module members are application-wide, so the dictionaries and V_ClienteEspecial are shared by
''' every caller and keep their contents between loads.
''' </summary>
Module CrearOpcionesMenu

    ''' <summary>
    ''' Compared with each option's ClienteEspecial child in prc_AgregaOpcion. An option whose
    ''' non-empty ClienteEspecial differs from this value is loaded with Visible set to False, so
    ''' this must hold its final value before any menu is read.
    ''' </summary>
    Friend V_ClienteEspecial As String = ""
    Friend V_ModoDiseño As Boolean = False

#Region "Procedimientos"

    ''' <summary>
    ''' Maps option ID to Descripcion, a CRLF, then either the ToolTip or a "Solapa ... &lt; Grupo
    ''' ..." location line. Only fnc_OpcionesSuite fills it, from the options under the Suite
    ''' element, and it copies those same entries into each of the six product dictionaries below.
    ''' </summary>
    Friend V_OpcionesSuite As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Holds the shared Suite entries plus the options of the Gestion section.
    ''' </summary>
    Friend V_OpcionesFactuSOL As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Holds the shared Suite entries plus the options of the GestorSOL section.
    ''' </summary>
    Friend V_OpcionesGestorSOL As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Holds the shared Suite entries plus the options of the Contabilidad section.
    ''' </summary>
    Friend V_OpcionesContaSOL As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Holds the shared Suite entries plus the options of the EstimaSOL section.
    ''' </summary>
    Friend V_OpcionesEstimaSOL As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Holds the shared Suite entries plus the options of the Laboral section.
    ''' </summary>
    Friend V_OpcionesNominaSOL As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Holds the shared Suite entries plus the options of the TPV section.
    ''' </summary>
    Friend V_OpcionesTpvSOL As New Dictionary(Of Integer, String)

#End Region

#Region "Funciones con parametros"

    ''' <summary>
    ''' Devuelve un objeto Opciones de menu con los parametros informados
    ''' </summary>
    ''' <param name="Nombre">Nombre del Control</param>
    ''' <param name="Descripcion">Descipcion del control. Se utuliza en la solapa Opciones de la ventana PERMISOS</param>
    ''' <param name="ToolTip">Mensaje informativo que aparece al situar el raton sobre el control.</param>
    ''' <param name="Tipo">Tipo de control. Ej: Boton, ToggleBoton, PopUpBoton, etc</param>
    ''' <param name="Icono">Ruta del Icono</param>
    ''' <param name="TamaIco">Tamaño del Icono</param>
    ''' <param name="Separador">True ponemos una linea separadora ANTES de este control</param>
    ''' <param name="ShortCut">Forna abreviada en Windows. Ej: Ctrl + A</param>
    ''' <param name="Visible">Si es True el Control es visible en la aplicacion. No lo eliminamos porque tb. influye en la ventana Permisos</param>
    ''' <param name="SoloIcono">Si es True solo mostramos el Icono. No el texto o Nombre</param>
    ''' <param name="RepetirEnSplit">BUG con los RibbonSplit. Seguramente se corrija con una Actualizacion de Componentes One</param>
    ''' <param name="IDPadre">ID del Control que es Padre de este control</param>
    ''' <returns>Objeto Opciones de Menu</returns>
    Public Function fnc_Boton(ByVal ID As Integer, ByVal Nombre As String,
                              ByVal Descripcion As String, ByVal ToolTip As String, ByVal Tipo As OpcionesMenu.TipoControl,
                              Optional ByVal Icono As String = "", Optional ByVal TamaIco As Integer = 0, Optional ByVal Separador As Boolean = False, Optional ByVal ShortCut As String = "",
                              Optional ByVal Visible As Boolean = True, Optional ClienteEspecial As String = "", Optional SoloIcono As Boolean = False,
                              Optional ByVal RepetirEnSplit As Boolean = False, Optional ByVal IDPadre As Integer = 0) As OpcionesMenu

        ' Copies every argument into a new OpcionesMenu. Presionado is not set here, so it keeps
        ' the type's default. prc_AgregaOpcion uses this factory for every non-tab type except
        ' tTab, tGroup, tConfiguracionGrupo and the two toggle types.
        Return New OpcionesMenu() With {.ID = ID, .Nombre = Nombre,
                                        .Descripcion = Descripcion, .ToolTip = ToolTip, .Tipo = Tipo, .Icono = Icono, .TamaIco = TamaIco, .SoloIcono = SoloIcono,
                                        .Separador = Separador, .ShortCut = ShortCut, .Visible = Visible, .ClienteEspecial = ClienteEspecial,
                                        .RepetirEnSplit = RepetirEnSplit, .IDPadre = IDPadre}
    End Function


    ''' <summary>
    ''' Same as fnc_Boton plus the Presionado flag. prc_AgregaOpcion calls it for tToggleButton and
    ''' tToggleButtonEnPopUp so that the initial pressed state read from XML is kept. Tipo comes
    ''' from the caller and is not fixed here.
    ''' </summary>
    Public Function fnc_ToggleBoton(ByVal ID As Integer, ByVal Nombre As String,
                           ByVal Descripcion As String, ByVal ToolTip As String, ByVal Tipo As OpcionesMenu.TipoControl,
                           Optional ByVal Icono As String = "", Optional ByVal TamaIco As Integer = 0, Optional ByVal Separador As Boolean = False, Optional ByVal ShortCut As String = "",
                           Optional ByVal Visible As Boolean = True, Optional ClienteEspecial As String = "", Optional SoloIcono As Boolean = False,
                           Optional ByVal RepetirEnSplit As Boolean = False, Optional ByVal IDPadre As Integer = 0,
                           Optional ByVal Presionado As Boolean = False) As OpcionesMenu
        Return New OpcionesMenu() With {.ID = ID, .Nombre = Nombre,
                                        .Descripcion = Descripcion, .ToolTip = ToolTip, .Tipo = Tipo, .Icono = Icono, .TamaIco = TamaIco, .SoloIcono = SoloIcono,
                                        .Separador = Separador, .ShortCut = ShortCut, .Visible = Visible, .ClienteEspecial = ClienteEspecial,
                                        .RepetirEnSplit = RepetirEnSplit, .IDPadre = IDPadre, .Presionado = Presionado}
    End Function


    ''' <summary>
    ''' Devuelve un objeto OpcionesMenu tipo Grupo
    ''' </summary>
    ''' <param name="Nombre">Nombre del Control</param>
    ''' <param name="Descripcion">Descipcion del control. Se utuliza en la solapa Opciones de la ventana PERMISOS</param>
    ''' <param name="Visible">Si es True el Control es visible en la aplicacion. No lo eliminamos porque tb. influye en la ventana Permisos</param>
    ''' <returns>Objeto Opciones de Menu</returns>
    Public Function fnc_Grupo(ByVal ID As Integer, ByVal Nombre As String,
                              ByVal Descripcion As String, ByVal Visible As Boolean, ByVal ClienteEspecial As String) As OpcionesMenu

        ' Tipo is forced to tGroup and ToolTip to empty, whatever the XML held. Icon, separator,
        ' shortcut, parent ID and the other fields are left at the type's defaults.
        Return New OpcionesMenu() With {.ID = ID, .Nombre = Nombre, .Descripcion = Descripcion, .ToolTip = "", .Tipo = OpcionesMenu.TipoControl.tGroup,
                                        .Visible = Visible, .ClienteEspecial = ClienteEspecial}
    End Function

    ''' <summary>
    ''' Devuelve un objeto OpcionesMenu tipo GrupoConfiguracion  (Grupo de opciones cuyos permisos se toman de otros menus)
    ''' </summary>
    ''' <param name="Nombre">Nombre del Control</param>
    ''' <param name="Descripcion">Descipcion del control. Se utuliza en la solapa Opciones de la ventana PERMISOS</param>
    ''' <param name="ToolTip">Mensaje informativo que aparece al situar el raton sobre el control.</param>
    ''' <returns>Objeto Opciones de Menu</returns>
    Public Function fnc_GrupoBotCFG(ByVal ID As Integer, ByVal Nombre As String,
                              ByVal Descripcion As String, ByVal ToolTip As String) As OpcionesMenu

        ' Sets only ID, names, tooltip and the tConfiguracionGrupo type. Visible and
        ' ClienteEspecial are not passed, so a configuration group keeps the type's defaults for
        ' them even when prc_AgregaOpcion computed other values.
        Return New OpcionesMenu() With {.ID = ID, .Nombre = Nombre, .Descripcion = Descripcion, .ToolTip = ToolTip, .Tipo = OpcionesMenu.TipoControl.tConfiguracionGrupo}
    End Function

    ''' <summary>
    ''' Devuelve un objeto OpcionesMenu tipo Tab
    ''' </summary>
    ''' <param name="Nombre">Nombre del Control</param>
    ''' <param name="Descripcion">Descipcion del control. Se utuliza en la solapa Opciones de la ventana PERMISOS</param>
    ''' <param name="Visible">Si es True el Control es visible en la aplicacion. No lo eliminamos porque tb. influye en la ventana Permisos</param>
    ''' <returns>Objeto Opciones de Menu</returns>
    Public Function fnc_Tab(ByVal ID As Integer, ByVal Nombre As String,
                          ByVal Descripcion As String, ByVal Visible As Boolean, ByVal ClienteEspecial As String) As OpcionesMenu

        ' Plain tab with Tipo tTab, an empty ToolTip and no Color. prc_AgregaOpcion picks this
        ' overload when the tab element has no Color child.
        Return New OpcionesMenu() With {.ID = ID, .Nombre = Nombre, .Descripcion = Descripcion, .ToolTip = "", .Tipo = OpcionesMenu.TipoControl.tTab,
                                        .Visible = Visible, .ClienteEspecial = ClienteEspecial}
    End Function

    ''' <summary>
    ''' Devuelve un objeto OpcionesMenu tipo TabContextual
    ''' </summary>
    ''' <param name="Nombre">Nombre del Control</param>
    ''' <param name="Descripcion">Descipcion del control. Se utuliza en la solapa Opciones de la ventana PERMISOS</param>
    ''' <param name="Visible">Si es True el Control es visible en la aplicacion. No lo eliminamos porque tb. influye en la ventana Permisos</param>
    ''' <returns>Objeto Opciones de Menu</returns>
    Public Function fnc_Tab(ByVal ID As Integer, ByVal Nombre As String, ByVal Descripcion As String, ByVal ColorTabContextual As C1.Win.C1Ribbon.ContextualTabColor,
                            ByVal Visible As Boolean, ByVal ClienteEspecial As String) As OpcionesMenu

        ' Contextual tab overload, selected by its extra ColorTabContextual argument. It stores
        ' the color and sets Tipo to tTabContext. prc_AgregaOpcion calls it for tab elements that
        ' carry a Color child and passes the parsed value.
        Return New OpcionesMenu() With {.ID = ID, .Nombre = Nombre, .Descripcion = Descripcion, .ToolTip = "", .Tipo = OpcionesMenu.TipoControl.tTabContext,
                                        .Color = ColorTabContextual, .Visible = Visible, .ClienteEspecial = ClienteEspecial}
    End Function

#End Region

#Region "Funciones XML"

    ''' <summary>
    ''' Devuelve una collecion de Objetos MenuOpciones que pertenecen a una opcion de menu
    ''' </summary>
    ''' <param name="XMLMenu">Codigo XML del las opciones.</param>
    ''' <param name="OpcionMenu">Opcion de menu que queremos tratar</param>
    ''' <returns>Collecion de Objetos Menu Opciones</returns>
    Public Function fnc_OpcionesInternas(ByVal XMLMenu As XDocument, ByVal OpcionMenu As String) As Collection

        ' Holder for each parsed element. It is reset to Nothing before each prc_AgregaOpcion
        ' call, which fills it through its ByRef parameter.
        Dim Opcion As OpcionesMenu = Nothing
        ' Result, keyed by each entry's Nombre. Collection keys must be unique, so two elements
        ' that resolve to the same Nombre make Add throw.
        Dim Lista As New Collection

        ' Name of the elements that each hold one block of options. A block is selected by the
        ' value of its first attribute, whatever that attribute is called.
        Dim ElementoRaizXML As XName = "NombreOpcion"
        Dim ElementosXML As XName = "Tab"
        Dim SubElementosXML As XName = "Opcion"

        ' Descendants searches the whole document, so a matching NombreOpcion can sit at any
        ' depth.
        For Each GrupoOpciones As XElement In XMLMenu.Descendants(ElementoRaizXML)

            ' Only the first attribute in document order is compared with OpcionMenu.
            If GrupoOpciones.FirstAttribute.Value = OpcionMenu Then

                ' Each Tab child becomes a tab entry and is followed at once by its own Opcion
                ' children. The Collection is therefore ordered tab, its options, next tab, its
                ' options.
                For Each xeOpciones As XElement In GrupoOpciones.Elements(ElementosXML)

                    Opcion = Nothing
                    ' With EsTab True, the tab's Tipo child is ignored and the tab is named by its
                    ' ID attribute text.
                    prc_AgregaOpcion(Opcion, xeOpciones, Lista, True)

                    For Each xeSubopciones As XElement In xeOpciones.Elements(SubElementosXML)

                        Opcion = Nothing
                        ' Options use their own Tipo and Nombre. Only direct Opcion children of
                        ' the Tab are visited; an Opcion nested inside another Opcion is not read.
                        prc_AgregaOpcion(Opcion, xeSubopciones, Lista, False)

                    Next
                Next
                ' Stops at the first matching block, so later blocks with the same attribute value
                ' are ignored. If no block matches, the returned Collection is empty.
                Exit For
            End If
        Next

        Return Lista

    End Function

    ''' <summary>
    ''' Devuelve una colecion de Objetos Menu Opciones para la ventana Permisos
    ''' </summary>
    ''' <param name="XMLMenu">Textocon codigo XML deL Menu.</param>
    ''' <returns>Collecion de Objetos Menu Opciones</returns>
    Public Function fnc_OpcionesSuite(ByVal XMLMenu As XDocument) As Collection

        ' Reused for every element. After each prc_AgregaOpcion call it holds the parsed values,
        ' which the loops read for Descripcion, Tipo and ID.
        Dim Opcion As OpcionesMenu = Nothing
        Dim Lista As New Collection
        ' Location text used when an option has no ToolTip. Padre is "Solapa " plus the current
        ' tab's Descripcion and is replaced at the start of each tab.
        Dim Padre As String = ""
        ' Holds "Grupo " plus the Descripcion of the most recent tGroup option. It is never reset
        ' between tabs or sections. An option that appears before the first group of a tab
        ' therefore carries the group name last seen, which may belong to an earlier tab or
        ' section; before any group it is empty.
        Dim Abuelo As String = ""

        ' Tabs under the Suite element are common to every product, so their options go into all
        ' seven dictionaries. The product sections below add only to their own dictionary.
        Dim ElemRaizSuite As XName = "Suite"

        ' ELEMENTOS RAIZ DE CADA SUITE     XELEM
        Dim ElemTab As XName = "Tab"
        Dim ElemOpcion As XName = "Opcion"
        Dim ElemContext As XName = "TabContext"

        ' Product section names. Each is walked like Suite but fills a single dictionary: Gestion
        ' fills V_OpcionesFactuSOL, Contabilidad fills V_OpcionesContaSOL, Laboral fills
        ' V_OpcionesNominaSOL, TPV fills V_OpcionesTpvSOL, GestorSOL fills V_OpcionesGestorSOL and
        ' EstimaSOL fills V_OpcionesEstimaSOL.
        Dim SuiteGestion As XName = "Gestion"
        Dim SuiteConta As XName = "Contabilidad"
        Dim SuiteNomina As XName = "Laboral"
        Dim SuiteTPV As XName = "TPV"
        Dim SuiteGestorSOL As XName = "GestorSOL"
        Dim SuiteEstimaSOL As XName = "EstimaSOL"

        ' New instances are created rather than cleared, so code that holds a reference to an
        ' earlier dictionary keeps the old contents. Because each call starts empty, calling this
        ' twice does not cause duplicate-key errors across calls.
        V_OpcionesSuite = New Dictionary(Of Integer, String)

        V_OpcionesFactuSOL = New Dictionary(Of Integer, String)
        V_OpcionesGestorSOL = New Dictionary(Of Integer, String)
        V_OpcionesContaSOL = New Dictionary(Of Integer, String)
        V_OpcionesEstimaSOL = New Dictionary(Of Integer, String)
        V_OpcionesNominaSOL = New Dictionary(Of Integer, String)
        V_OpcionesTpvSOL = New Dictionary(Of Integer, String)

        '////////////////////////////   SUITE  ////////////////////////////////
        If XMLMenu.Descendants(ElemRaizSuite) IsNot Nothing Then

            'Solapas de Agregar
            For Each elemTabNodo As XElement In XMLMenu.Descendants(ElemRaizSuite).Elements(ElemTab)

                Opcion = Nothing
                ' The tab itself goes into Lista with EsTab True but into no dictionary; only the
                ' plain options inside it get dictionary entries.
                prc_AgregaOpcion(Opcion, elemTabNodo, Lista, True)
                ' Must run after prc_AgregaOpcion so that Opcion holds this tab's values. Example:
                ' a tab whose Descripción is "Archivo" gives Padre "Solapa Archivo".
                Padre = "Solapa " & Opcion.Descripcion

                ' Groups and their buttons are sibling Opcion elements of the tab, so group
                ' membership follows document order: Abuelo tracks the last group seen before each
                ' button.
                For Each elemOpcionNodo As XElement In elemTabNodo.Elements(ElemOpcion)

                    Opcion = Nothing
                    prc_AgregaOpcion(Opcion, elemOpcionNodo, Lista, False)
                    ' Groups only update the location text; the condition below keeps them out of
                    ' the dictionaries.
                    If Opcion.Tipo = OpcionesMenu.TipoControl.tGroup Then Abuelo = "Grupo " & Opcion.Descripcion

                    ' Skips groups, configuration groups, tabs, contextual tabs and the four popup
                    ' types. Only the remaining types, such as plain and toggle buttons, get a
                    ' dictionary entry.
                    If Opcion.Tipo <> OpcionesMenu.TipoControl.tGroup And _
                       Opcion.Tipo <> OpcionesMenu.TipoControl.tConfiguracionGrupo And _
                       Opcion.Tipo <> OpcionesMenu.TipoControl.tTab And _
                       Opcion.Tipo <> OpcionesMenu.TipoControl.tTabContext And _
                       Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpBoton And _
                       Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnGrupo And _
                       Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnPopUp And _
                       Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnSplit Then

                        ' The value is Descripcion, a line break, then the ToolTip if it is
                        ' non-empty, otherwise the location. Example: option "Clientes" with an
                        ' empty ToolTip, in tab "Archivo" after group "Datos", gives "Clientes" &
                        ' CRLF & "Solapa Archivo < Grupo Datos". Dictionary.Add throws on a
                        ' repeated ID, so IDs must be unique within Suite and must not reappear in
                        ' any product section.
                        V_OpcionesSuite.Add(Opcion.ID, Opcion.Descripcion & vbCrLf & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, Padre & " < " & Abuelo))
                        ' The same text goes into every product dictionary, so each product starts
                        ' with all Suite options.
                        V_OpcionesFactuSOL.Add(Opcion.ID, Opcion.Descripcion & vbCrLf & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, Padre & " < " & Abuelo))
                        V_OpcionesGestorSOL.Add(Opcion.ID, Opcion.Descripcion & vbCrLf & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, Padre & " < " & Abuelo))
                        V_OpcionesContaSOL.Add(Opcion.ID, Opcion.Descripcion & vbCrLf & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, Padre & " < " & Abuelo))
                        V_OpcionesEstimaSOL.Add(Opcion.ID, Opcion.Descripcion & vbCrLf & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, Padre & " < " & Abuelo))
                        V_OpcionesNominaSOL.Add(Opcion.ID, Opcion.Descripcion & vbCrLf & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, Padre & " < " & Abuelo))
                        V_OpcionesTpvSOL.Add(Opcion.ID, Opcion.Descripcion & vbCrLf & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, Padre & " < " & Abuelo))

                    End If
                Next
            Next


            'Solapas Contextuales
            For Each elemContextNodo As XElement In XMLMenu.Descendants(ElemRaizSuite).Elements(ElemContext)

                ' The TabContext element is added as a tab and its Opcion children as options, to
                ' Lista only. None of them reach the dictionaries, and Padre and Abuelo are left
                ' unchanged.
                Opcion = Nothing
                ' As a tab, it is named by its ID text and becomes contextual only if it has a
                ' Color child.
                prc_AgregaOpcion(Opcion, elemContextNodo, Lista, True)
                For Each elemTabNodo As XElement In elemContextNodo.Elements(ElemOpcion)

                    Opcion = Nothing
                    prc_AgregaOpcion(Opcion, elemTabNodo, Lista, False)
                Next
            Next

        End If

        '////////////////////////////   SUITE GESTION  ////////////////////////////////
        If XMLMenu.Descendants(SuiteGestion) IsNot Nothing Then

            'Solapas de Agregar
            For Each elemTabNodo As XElement In XMLMenu.Descendants(SuiteGestion).Elements(ElemTab)

                ' Same walk as Suite, but entries go only into V_OpcionesFactuSOL, which already
                ' holds the Suite entries.
                Opcion = Nothing
                prc_AgregaOpcion(Opcion, elemTabNodo, Lista, True)
                Padre = "Solapa " & Opcion.Descripcion
                For Each elemOpcionNodo As XElement In elemTabNodo.Elements(ElemOpcion)

                    Opcion = Nothing
                    prc_AgregaOpcion(Opcion, elemOpcionNodo, Lista, False)
                    If Opcion.Tipo = OpcionesMenu.TipoControl.tGroup Then Abuelo = "Grupo " & Opcion.Descripcion

                    If Opcion.Tipo <> OpcionesMenu.TipoControl.tGroup And _
                      Opcion.Tipo <> OpcionesMenu.TipoControl.tConfiguracionGrupo And _
                      Opcion.Tipo <> OpcionesMenu.TipoControl.tTab And _
                      Opcion.Tipo <> OpcionesMenu.TipoControl.tTabContext And _
                      Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpBoton And _
                      Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnGrupo And _
                      Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnPopUp And _
                      Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnSplit Then

                        ' Same text format as the Suite entries. Abuelo may still hold the last
                        ' group of the previous section until this section's first group replaces
                        ' it.
                        V_OpcionesFactuSOL.Add(Opcion.ID, Opcion.Descripcion & vbCrLf & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, Padre & " < " & Abuelo))

                    End If

                Next
            Next

            'Solapas Contextuales
            For Each elemContextNodo As XElement In XMLMenu.Descendants(SuiteGestion).Elements(ElemContext)

                Opcion = Nothing
                prc_AgregaOpcion(Opcion, elemContextNodo, Lista, True)
                For Each elemTabNodo As XElement In elemContextNodo.Elements(ElemOpcion)

                    Opcion = Nothing
                    prc_AgregaOpcion(Opcion, elemTabNodo, Lista, False)
                Next
            Next

        End If

        '////////////////////////////   SUITE CONTA   ////////////////////////////////
        If XMLMenu.Descendants(SuiteConta) IsNot Nothing Then

            'Solapas de Agregar
            For Each elemTabNodo As XElement In XMLMenu.Descendants(SuiteConta).Elements(ElemTab)

                ' Contabilidad section: entries go only into V_OpcionesContaSOL. An ID already
                ' used under Suite makes Add throw.
                Opcion = Nothing
                prc_AgregaOpcion(Opcion, elemTabNodo, Lista, True)
                Padre = "Solapa " & Opcion.Descripcion
                For Each elemOpcionNodo As XElement In elemTabNodo.Elements(ElemOpcion)
                    Opcion = Nothing
                    prc_AgregaOpcion(Opcion, elemOpcionNodo, Lista, False)
                    If Opcion.Tipo = OpcionesMenu.TipoControl.tGroup Then Abuelo = "Grupo " & Opcion.Descripcion

                    If Opcion.Tipo <> OpcionesMenu.TipoControl.tGroup And _
                     Opcion.Tipo <> OpcionesMenu.TipoControl.tConfiguracionGrupo And _
                     Opcion.Tipo <> OpcionesMenu.TipoControl.tTab And _
                     Opcion.Tipo <> OpcionesMenu.TipoControl.tTabContext And _
                     Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpBoton And _
                     Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnGrupo And _
                     Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnPopUp And _
                     Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnSplit Then

                        V_OpcionesContaSOL.Add(Opcion.ID, Opcion.Descripcion & vbCrLf & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, Padre & " < " & Abuelo))

                    End If

                Next
            Next

            'Solapas Contextuales
            For Each elemContextNodo As XElement In XMLMenu.Descendants(SuiteConta).Elements(ElemContext)

                Opcion = Nothing
                prc_AgregaOpcion(Opcion, elemContextNodo, Lista, True)
                For Each elemTabNodo As XElement In elemContextNodo.Elements(ElemOpcion)

                    Opcion = Nothing
                    prc_AgregaOpcion(Opcion, elemTabNodo, Lista, False)
                Next
            Next

        End If

        '////////////////////////////   SUITE LABORAL  ////////////////////////////////
        If XMLMenu.Descendants(SuiteNomina) IsNot Nothing Then

            'Solapas de Agregar
            For Each elemTabNodo As XElement In XMLMenu.Descendants(SuiteNomina).Elements(ElemTab)

                ' Laboral section: entries go only into V_OpcionesNominaSOL, with the same
                ' uniqueness rule against Suite IDs.
                Opcion = Nothing
                prc_AgregaOpcion(Opcion, elemTabNodo, Lista, True)
                Padre = "Solapa " & Opcion.Descripcion
                For Each elemOpcionNodo As XElement In elemTabNodo.Elements(ElemOpcion)

                    Opcion = Nothing
                    prc_AgregaOpcion(Opcion, elemOpcionNodo, Lista, False)
                    If Opcion.Tipo = OpcionesMenu.TipoControl.tGroup Then Abuelo = "Grupo " & Opcion.Descripcion

                    If Opcion.Tipo <> OpcionesMenu.TipoControl.tGroup And _
                    Opcion.Tipo <> OpcionesMenu.TipoControl.tConfiguracionGrupo And _
                    Opcion.Tipo <> OpcionesMenu.TipoControl.tTab And _
                    Opcion.Tipo <> OpcionesMenu.TipoControl.tTabContext And _
                    Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpBoton And _
                    Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnGrupo And _
                    Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnPopUp And _
                    Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnSplit Then

                        V_OpcionesNominaSOL.Add(Opcion.ID, Opcion.Descripcion & vbCrLf & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, Padre & " < " & Abuelo))

                    End If

                Next
            Next

            'Solapas Contextuales
            For Each elemContextNodo As XElement In XMLMenu.Descendants(SuiteNomina).Elements(ElemContext)

                Opcion = Nothing

                prc_AgregaOpcion(Opcion, elemContextNodo, Lista, True)
                For Each elemTabNodo As XElement In elemContextNodo.Elements(ElemOpcion)

                    Opcion = Nothing
                    prc_AgregaOpcion(Opcion, elemTabNodo, Lista, False)
                Next
            Next

        End If

        '////////////////////////////   SUITE TPV  ////////////////////////////////
        If XMLMenu.Descendants(SuiteTPV) IsNot Nothing Then

            'Solapas de Agregar
            For Each elemTabNodo As XElement In XMLMenu.Descendants(SuiteTPV).Elements(ElemTab)

                ' TPV section: entries go only into V_OpcionesTpvSOL, with the same uniqueness
                ' rule against Suite IDs.
                Opcion = Nothing
                prc_AgregaOpcion(Opcion, elemTabNodo, Lista, True)
                Padre = "Solapa " & Opcion.Descripcion
                For Each elemOpcionNodo As XElement In elemTabNodo.Elements(ElemOpcion)

                    Opcion = Nothing
                    prc_AgregaOpcion(Opcion, elemOpcionNodo, Lista, False)
                    If Opcion.Tipo = OpcionesMenu.TipoControl.tGroup Then Abuelo = "Grupo " & Opcion.Descripcion

                    If Opcion.Tipo <> OpcionesMenu.TipoControl.tGroup And _
                    Opcion.Tipo <> OpcionesMenu.TipoControl.tConfiguracionGrupo And _
                    Opcion.Tipo <> OpcionesMenu.TipoControl.tTab And _
                    Opcion.Tipo <> OpcionesMenu.TipoControl.tTabContext And _
                    Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpBoton And _
                    Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnGrupo And _
                    Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnPopUp And _
                    Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnSplit Then

                        V_OpcionesTpvSOL.Add(Opcion.ID, Opcion.Descripcion & vbCrLf & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, Padre & " < " & Abuelo))

                    End If
                Next
            Next

            'Solapas Contextuales
            For Each elemContextNodo As XElement In XMLMenu.Descendants(SuiteTPV).Elements(ElemContext)

                Opcion = Nothing
                prc_AgregaOpcion(Opcion, elemContextNodo, Lista, True)
                For Each elemTabNodo As XElement In elemContextNodo.Elements(ElemOpcion)

                    Opcion = Nothing
                    prc_AgregaOpcion(Opcion, elemTabNodo, Lista, False)
                Next
            Next

        End If


        '////////////////////////////   SUITE GESTOR SOL  ////////////////////////////////
        If XMLMenu.Descendants(SuiteGestorSOL) IsNot Nothing Then

            'Solapas de Agregar
            For Each elemTabNodo As XElement In XMLMenu.Descendants(SuiteGestorSOL).Elements(ElemTab)

                ' GestorSOL section: entries go only into V_OpcionesGestorSOL, with the same
                ' uniqueness rule against Suite IDs.
                Opcion = Nothing
                prc_AgregaOpcion(Opcion, elemTabNodo, Lista, True)
                Padre = "Solapa " & Opcion.Descripcion
                For Each elemOpcionNodo As XElement In elemTabNodo.Elements(ElemOpcion)

                    Opcion = Nothing
                    prc_AgregaOpcion(Opcion, elemOpcionNodo, Lista, False)
                    If Opcion.Tipo = OpcionesMenu.TipoControl.tGroup Then Abuelo = "Grupo " & Opcion.Descripcion

                    If Opcion.Tipo <> OpcionesMenu.TipoControl.tGroup And
                       Opcion.Tipo <> OpcionesMenu.TipoControl.tConfiguracionGrupo And
                       Opcion.Tipo <> OpcionesMenu.TipoControl.tTab And
                       Opcion.Tipo <> OpcionesMenu.TipoControl.tTabContext And
                       Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpBoton And
                       Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnGrupo And
                       Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnPopUp And
                       Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnSplit Then

                        V_OpcionesGestorSOL.Add(Opcion.ID, Opcion.Descripcion & vbCrLf & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, Padre & " < " & Abuelo))

                    End If

                Next
            Next

            'Solapas Contextuales
            For Each elemContextNodo As XElement In XMLMenu.Descendants(SuiteGestorSOL).Elements(ElemContext)

                Opcion = Nothing
                prc_AgregaOpcion(Opcion, elemContextNodo, Lista, True)
                For Each elemTabNodo As XElement In elemContextNodo.Elements(ElemOpcion)

                    Opcion = Nothing
                    prc_AgregaOpcion(Opcion, elemTabNodo, Lista, False)
                Next
            Next

        End If

        '////////////////////////////   SUITE ESTIMASOL  ////////////////////////////////
        If XMLMenu.Descendants(SuiteEstimaSOL) IsNot Nothing Then

            'Solapas de Agregar
            For Each elemTabNodo As XElement In XMLMenu.Descendants(SuiteEstimaSOL).Elements(ElemTab)

                ' EstimaSOL section: entries go only into V_OpcionesEstimaSOL, with the same
                ' uniqueness rule against Suite IDs.
                Opcion = Nothing
                prc_AgregaOpcion(Opcion, elemTabNodo, Lista, True)
                Padre = "Solapa " & Opcion.Descripcion

                For Each elemOpcionNodo As XElement In elemTabNodo.Elements(ElemOpcion)

                    Opcion = Nothing
                    prc_AgregaOpcion(Opcion, elemOpcionNodo, Lista, False)
                    If Opcion.Tipo = OpcionesMenu.TipoControl.tGroup Then Abuelo = "Grupo " & Opcion.Descripcion

                    If Opcion.Tipo <> OpcionesMenu.TipoControl.tGroup And
                        Opcion.Tipo <> OpcionesMenu.TipoControl.tConfiguracionGrupo And
                        Opcion.Tipo <> OpcionesMenu.TipoControl.tTab And
                        Opcion.Tipo <> OpcionesMenu.TipoControl.tTabContext And
                        Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpBoton And
                        Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnGrupo And
                        Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnPopUp And
                        Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnSplit Then

                        V_OpcionesEstimaSOL.Add(Opcion.ID, Opcion.Descripcion & vbCrLf & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, Padre & " < " & Abuelo))

                    End If
                Next
            Next

            'Solapas Contextuales
            For Each elemContextNodo As XElement In XMLMenu.Descendants(SuiteEstimaSOL).Elements(ElemContext)

                Opcion = Nothing
                prc_AgregaOpcion(Opcion, elemContextNodo, Lista, True)
                For Each elemTabNodo As XElement In elemContextNodo.Elements(ElemOpcion)

                    Opcion = Nothing
                    prc_AgregaOpcion(Opcion, elemTabNodo, Lista, False)
                Next
            Next

        End If

        ' Lista holds the Suite tabs with their options, then the Suite contextual tabs, then each
        ' product section in the fixed order Gestion, Contabilidad, Laboral, TPV, GestorSOL,
        ' EstimaSOL, whatever their position in the file. Nombre keys must be unique across all of
        ' them.
        Return Lista

    End Function

    ''' <summary>
    ''' Devuelve una collecion de Objetos Menu Opciones
    ''' </summary>
    ''' <param name="Programa">Nombre del programa del menú que se quiere preparar.</param>
    ''' <param name="OpcionMenu">Opcion de menu que queremos crear .EJ: Facturas, Saldos, etc.</param>
    ''' <returns>Collecion de Objetos Menu Opciones's</returns>
    Public Function fnc_OpcionesMenu(ByVal Programa As String, ByVal OpcionMenu As String) As Collection

        Dim XMLMenuOpci As XDocument

        Dim TextoXML As String

        If OpcionMenu = "" Then   'Creamos las Solapas que aparecen en la ventana de PERMISOS

            ' The file is read as text so the namespace declaration can be removed before parsing.
            ' ReadAllText throws if the file is missing, and the exception reaches the caller.
            TextoXML = System.IO.File.ReadAllText(Paths.AppPath & "\Menu.xml")
            ' Removing the default namespace declaration leaves the elements in no namespace. The
            ' plain names used by the walkers, such as "Tab" and "Opcion", then match them; with
            ' the declaration present, Elements and Descendants would find nothing. Only this
            ' exact text, with double quotes, is removed.
            TextoXML = TextoXML.Replace("xmlns=""http://tempuri.org/Menu.xsd""", "")

        Else

            ' A non-empty option name selects a block from MenuFicheros.xml instead of the full
            ' menu, with the same namespace removal.
            TextoXML = System.IO.File.ReadAllText(Paths.AppPath & "\MenuFicheros.xml")
            TextoXML = TextoXML.Replace("xmlns=""http://tempuri.org/Menu.xsd""", "")

        End If

        ' Parse throws on malformed XML, and no error handling wraps it here.
        XMLMenuOpci = XDocument.Parse(TextoXML)

        ' The same test picks the walker: fnc_OpcionesInternas for one named block, or
        ' fnc_OpcionesSuite for the whole menu, which also rebuilds the dictionaries.
        If OpcionMenu <> "" Then
            Return fnc_OpcionesInternas(XMLMenuOpci, OpcionMenu)
        Else
            Return fnc_OpcionesSuite(XMLMenuOpci)
        End If

    End Function

#End Region

#Region "Procedimientos XML"

    ''' <summary>
    ''' Parses one XML element into Opcion and appends the matching OpcionesMenu to Opciones under
    ''' the key Opcion.Nombre. Each field comes from a child element of that name, and an absent
    ''' child gives a default. The VB Value property on the Elements sequence returns the first
    ''' matching child's text, or Nothing when there is none, which is what each Is Nothing test
    ''' checks. An empty child gives "" rather than Nothing. EsTab forces tab handling whatever the
    ''' Tipo child says.
    ''' </summary>
    Private Sub prc_AgregaOpcion(ByRef Opcion As OpcionesMenu, ByVal Elemento As XElement, ByRef Opciones As Collection, Optional ByVal EsTab As Boolean = False)

        Dim AtributoXML As XName = "ID"
        Dim ElementoNombre As XName = "Nombre"
        ' Spelled with an accented "ó", so a child written "Descripcion" is not found and the
        ' description defaults to empty.
        Dim ElementoDes As XName = "Descripción"
        Dim ElementoTip As XName = "ToolTip"
        Dim ElementoTipo As XName = "Tipo"
        Dim ElementoCol As XName = "Color"
        Dim ElementoIcono As XName = "Icono"
        Dim ElementoTamaIco As XName = "TamaIco"
        Dim ElementoSoloIcono As XName = "SoloIcono"
        Dim ElementoSep As XName = "Separador"
        Dim ElemShortCut As XName = "ShortCut"
        Dim ElementoVisible As XName = "Visible"
        Dim ElementoRepetirEnSplit As XName = "RepetirEnSplit"
        Dim ElementoIDPadre As XName = "IDPadre"
        Dim ElementoPresionado As XName = "Presionado"
        Dim ElementoClienteEspecial As XName = "ClienteEspecial"

        ' CStr on the attribute yields its text, or Nothing when the element has no ID attribute.
        ' That text is converted implicitly to the type of Opcion.ID.
        Opcion.ID = CStr(Elemento.Attribute(AtributoXML))

        ' Tabs, and any element without a Nombre child, are named by their ID text. This name
        ' becomes the Collection key, so a tab's key equals its ID.
        If Elemento.Elements(ElementoNombre).Value Is Nothing Or EsTab Then
            Opcion.Nombre = CStr(Elemento.Attribute(AtributoXML))
        Else
            Opcion.Nombre = Elemento.Elements(ElementoNombre).Value
        End If

        If Elemento.Elements(ElementoDes).Value Is Nothing Then
            Opcion.Descripcion = ""
        Else
            Opcion.Descripcion = Elemento.Elements(ElementoDes).Value
        End If

        If Elemento.Elements(ElementoTip).Value Is Nothing Then
            Opcion.ToolTip = ""
        Else
            Opcion.ToolTip = Elemento.Elements(ElementoTip).Value
        End If


        ' Tipo defaults to tBoton. Otherwise the text is converted implicitly to the enumeration,
        ' so it must be the numeric value of a TipoControl member; other text throws.
        If Elemento.Elements(ElementoTipo).Value Is Nothing Then
            Opcion.Tipo = OpcionesMenu.TipoControl.tBoton
        Else
            Opcion.Tipo = Elemento.Elements(ElementoTipo).Value
        End If

        ' Without a Color child the value falls back to 4. The tab branch below does not rely on
        ' this default; it tests for the child again.
        If Elemento.Elements(ElementoCol).Value Is Nothing Then
            Opcion.Color = 4
        Else
            Opcion.Color = Elemento.Elements(ElementoCol).Value
        End If

        If Elemento.Elements(ElementoIcono).Value Is Nothing Then
            Opcion.Icono = ""
        Else
            Opcion.Icono = Elemento.Elements(ElementoIcono).Value
        End If

        If Elemento.Elements(ElementoTamaIco).Value Is Nothing Then
            Opcion.TamaIco = 0
        Else
            Opcion.TamaIco = Elemento.Elements(ElementoTamaIco).Value
        End If

        ' Boolean children are converted from their text, so "True", "False" and numeric text are
        ' accepted and other text throws an InvalidCastException. The same applies to Separador,
        ' Visible and Presionado.
        If Elemento.Elements(ElementoSoloIcono).Value Is Nothing Then
            Opcion.SoloIcono = False
        Else
            Opcion.SoloIcono = Elemento.Elements(ElementoSoloIcono).Value
        End If

        If Elemento.Elements(ElementoSep).Value Is Nothing Then
            Opcion.Separador = False
        Else
            Opcion.Separador = Elemento.Elements(ElementoSep).Value
        End If

        If Elemento.Elements(ElemShortCut).Value Is Nothing Then
            Opcion.ShortCut = ""
        Else
            Opcion.ShortCut = Elemento.Elements(ElemShortCut).Value
        End If

        ' Visible defaults to True. The special-client check further down, which runs after this,
        ' can still force it to False.
        If Elemento.Elements(ElementoVisible).Value Is Nothing Then
            Opcion.Visible = True
        Else
            Opcion.Visible = Elemento.Elements(ElementoVisible).Value
        End If

        ' Only presence counts: the child's text is never read, so
        ' <RepetirEnSplit>False</RepetirEnSplit> still sets True.
        If Elemento.Elements(ElementoRepetirEnSplit).Value Is Nothing Then
            Opcion.RepetirEnSplit = False
        Else
            Opcion.RepetirEnSplit = True
        End If

        ' IDPadre defaults to 0 when absent. Otherwise its text is converted implicitly, so it
        ' must be numeric.
        If Elemento.Elements(ElementoIDPadre).Value Is Nothing Then
            Opcion.IDPadre = 0
        Else
            Opcion.IDPadre = Elemento.Elements(ElementoIDPadre).Value
        End If

        If Elemento.Elements(ElementoPresionado).Value Is Nothing Then
            Opcion.Presionado = False
        Else
            Opcion.Presionado = Elemento.Elements(ElementoPresionado).Value
        End If

        ' Special-client rule: an option tagged for a client other than V_ClienteEspecial stays in
        ' the Collection but is hidden. Example: ClienteEspecial "A" with V_ClienteEspecial "B" or
        ' empty gives Visible False, while "A" with "A" keeps the Visible value read above. An
        ' empty tag leaves Visible as read.
        If Elemento.Elements(ElementoClienteEspecial).Value Is Nothing Then
            Opcion.ClienteEspecial = ""
        Else
            Opcion.ClienteEspecial = Elemento.Elements(ElementoClienteEspecial).Value
            If Opcion.ClienteEspecial <> "" Then
                If Opcion.ClienteEspecial <> V_ClienteEspecial Then Opcion.Visible = False
            End If
        End If

        'LLENAMOS LAS TABS
        If EsTab Then
            ' Tests the XML again instead of Opcion.Color, because Opcion.Color is 4 even when no
            ' Color child exists. Only a tab with an explicit Color becomes contextual.
            If Elemento.Elements(ElementoCol).Value Is Nothing Then
                Opciones.Add(fnc_Tab(Opcion.ID, Opcion.Nombre, Opcion.Descripcion, Opcion.Visible, Opcion.ClienteEspecial), Opcion.Nombre)
            Else
                Opciones.Add(fnc_Tab(Opcion.ID, Opcion.Nombre, Opcion.Descripcion, Opcion.Color, Opcion.Visible, Opcion.ClienteEspecial), Opcion.Nombre)

            End If

        Else

            'LLENAMOS LAS DEMAS OPCIONES DE MENU
            Select Case Opcion.Tipo

                ' Non-tab elements keep their Tipo from XML, so an option whose Tipo is tTab still
                ' produces a plain tab here.
                Case OpcionesMenu.TipoControl.tTab
                    Opciones.Add(fnc_Tab(Opcion.ID, Opcion.Nombre, Opcion.Descripcion, Opcion.Visible, Opcion.ClienteEspecial), Opcion.Nombre)

                Case OpcionesMenu.TipoControl.tGroup
                    ' The group factory keeps only ID, names, Visible and ClienteEspecial; icons
                    ' and the other values read above are dropped.
                    Opciones.Add(fnc_Grupo(Opcion.ID, Opcion.Nombre, Opcion.Descripcion, Opcion.Visible, Opcion.ClienteEspecial), Opcion.Nombre)

                Case OpcionesMenu.TipoControl.tConfiguracionGrupo
                    ' The configuration-group factory drops the computed Visible and
                    ' ClienteEspecial values.
                    Opciones.Add(fnc_GrupoBotCFG(Opcion.ID, Opcion.Nombre, Opcion.Descripcion, Opcion.ToolTip), Opcion.Nombre)

                Case OpcionesMenu.TipoControl.tToggleButton, OpcionesMenu.TipoControl.tToggleButtonEnPopUp
                    ' The toggle types use fnc_ToggleBoton because only that factory carries
                    ' Presionado.
                    Opciones.Add(fnc_ToggleBoton(Opcion.ID, Opcion.Nombre, Opcion.Descripcion, Opcion.ToolTip, Opcion.Tipo, Opcion.Icono, Opcion.TamaIco, Opcion.Separador, Opcion.ShortCut, Opcion.Visible, Opcion.ClienteEspecial, Opcion.SoloIcono, Opcion.RepetirEnSplit, Opcion.IDPadre, Opcion.Presionado), Opcion.Nombre)

                Case Else
                    ' Every other type, the four popup types included, is stored through fnc_Boton
                    ' with all fields read above except Presionado.
                    Opciones.Add(fnc_Boton(Opcion.ID, Opcion.Nombre, Opcion.Descripcion, Opcion.ToolTip, Opcion.Tipo, Opcion.Icono, Opcion.TamaIco, Opcion.Separador, Opcion.ShortCut, Opcion.Visible, Opcion.ClienteEspecial, Opcion.SoloIcono, Opcion.RepetirEnSplit, Opcion.IDPadre), Opcion.Nombre)

            End Select

        End If

    End Sub

    ''' <summary>
    ''' Devuelve una collecion de Objetos Menu Opciones
    ''' </summary>
    Public Function fnc_OpcionesMenuALista(F_ID As Collection) As List(Of OpcionesMenu)

        ' Copies a Collection returned by the loaders into a typed List, clearing ToolTip on each
        ' item.
        Dim Salida As New List(Of OpcionesMenu)

        ' Each item must be an OpcionesMenu or the loop throws an InvalidCastException. An empty
        ' Collection gives an empty list.
        For Each Elem As OpcionesMenu In F_ID
            Elem.ToolTip = ""
            ' List order follows the Collection's insertion order, which is the order the walkers
            ' met the XML elements.
            Salida.Add(Elem)
        Next

        Return Salida

    End Function

#End Region

End Module
