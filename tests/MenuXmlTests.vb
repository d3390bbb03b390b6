Imports FormsWELTEVAN.CrearOpcionesMenu

Public Class MenuXmlTests

    ''' <summary>
    ''' The XML is wrapped in a bare Menu root without a namespace, enough for the parsing functions
    ''' under test.
    ''' </summary>
    Private Shared Function fnc_Xml(ByVal Texto As String) As XDocument
        Return XDocument.Parse("<Menu>" & Texto & "</Menu>")
    End Function

    <Fact>
    Public Sub PermisosPorProducto()
        ' The XML declares 8 options in all: two tabs, two groups, options 3, 4 and 5 from Suite,
        ' and option 10002 from Gestion. Only the plain options 3 and 4 reach the search lists;
        ' tabs, groups and the Tipo 11 option do not.
        Dim Lista = fnc_OpcionesSuite(fnc_Xml(
            "<Suite><Tab ID='1'><Descripción>Inicio</Descripción>" &
            "  <Opcion ID='2'><Descripción>Archivo</Descripción><Tipo>3</Tipo></Opcion>" &
            "  <Opcion ID='3'><Descripción>Nuevo</Descripción></Opcion>" &
            "  <Opcion ID='4'><Descripción>Abrir</Descripción><ToolTip>Abre uno</ToolTip></Opcion>" &
            "  <Opcion ID='5'><Descripción>Más</Descripción><Tipo>11</Tipo></Opcion></Tab></Suite>" &
            "<Gestion><Tab ID='10000'><Descripción>Gestión</Descripción>" &
            "  <Opcion ID='10001'><Descripción>Maestros</Descripción><Tipo>3</Tipo></Opcion>" &
            "  <Opcion ID='10002'><Descripción>Artículos</Descripción></Opcion></Tab></Gestion>"))

        Assert.Equal(8, Lista.Count)
        Assert.Equal({3, 4}, V_OpcionesSuite.Keys.ToArray)
        ' Each entry is the description, CRLF, then the tooltip if there is one, otherwise "Solapa
        ' <tab> < Grupo <group>", e.g. 3 gives "Nuevo", CRLF, "Solapa Inicio < Grupo Archivo".
        Assert.Equal("Nuevo" & vbCrLf & "Solapa Inicio < Grupo Archivo", V_OpcionesSuite(3))
        Assert.Equal("Abrir" & vbCrLf & "Abre uno", V_OpcionesContaSOL(4))
        ' Suite options reach every product's list, while Gestion options reach only
        ' V_OpcionesFactuSOL.
        Assert.Equal({3, 4, 10002}, V_OpcionesFactuSOL.Keys.ToArray)
        Assert.Equal("Artículos" & vbCrLf & "Solapa Gestión < Grupo Maestros", V_OpcionesFactuSOL(10002))
        Assert.Equal({3, 4}, V_OpcionesTpvSOL.Keys.ToArray)
    End Sub

    <Fact>
    Public Sub AgregaOpcionTomaValoresPorDefectoYOcultaOtroCliente()
        Dim Xml = fnc_Xml("<NombreOpcion Nombre='Ficha'>" &
            "<Tab ID='7'><Nombre>Ignorado</Nombre><Color>2</Color>" &
            "  <Opcion ID='8'/>" &
            "  <Opcion ID='9'><Nombre>Propio</Nombre><RepetirEnSplit>False</RepetirEnSplit><ClienteEspecial>A</ClienteEspecial></Opcion>" &
            "  <Opcion ID='10'><ClienteEspecial>B</ClienteEspecial></Opcion></Tab></NombreOpcion>")
        ' V_ClienteEspecial is shared state read during the call, so it is set just before and
        ' cleared right after.
        V_ClienteEspecial = "A"
        Dim Lista = fnc_OpcionesInternas(Xml, "Ficha")
        V_ClienteEspecial = ""

        ' Options are keyed by their Nombre when given, otherwise by their ID as text. The tab's
        ' own Nombre "Ignorado" is not used, so it is keyed "7". A tab here becomes a contextual
        ' tab, and Color 2 gives green.
        Dim Tab As OpcionesMenu = Lista("7")
        Assert.Equal(OpcionesMenu.TipoControl.tTabContext, Tab.Tipo)
        Assert.Equal(ContextualTabColor.Green, Tab.Color)
        ' An option with no child elements gets the defaults shown: a button, visible, not
        ' repeated in split, with an empty description.
        Dim Defecto As OpcionesMenu = Lista("8")
        Assert.Equal(OpcionesMenu.TipoControl.tBoton, Defecto.Tipo)
        Assert.True(Defecto.Visible)
        Assert.False(Defecto.RepetirEnSplit)
        Assert.Equal("", Defecto.Descripcion)
        Dim Propio As OpcionesMenu = Lista("Propio")
        Assert.True(Propio.RepetirEnSplit)
        Assert.True(Propio.Visible)
        ' Option 10 belongs to client B, so it is hidden while the client is A.
        Assert.False(CType(Lista("10"), OpcionesMenu).Visible)
        ' A section name that matches no NombreOpcion gives an empty list, not an error.
        Assert.Empty(fnc_OpcionesInternas(Xml, "Otra"))
        ' Option 3 takes the key "2", which option 2 already holds by ID, so the duplicate key
        ' throws ArgumentException.
        Assert.Throws(Of ArgumentException)(Sub() fnc_OpcionesInternas(fnc_Xml(
            "<NombreOpcion N='F'><Tab ID='1'><Opcion ID='2'/><Opcion ID='3'><Nombre>2</Nombre></Opcion></Tab></NombreOpcion>"), "F"))
    End Sub

End Class
