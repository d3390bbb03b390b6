Imports C1.Win.C1Ribbon

''' <summary>
''' One option of the menu files. CrearOpcionesMenu fills it from the XML, and cl_Ribbon keeps a
''' copy with the control it built in Objeto.
''' </summary>
Public Structure OpcionesMenu
    Public ID As Integer
    Public Nombre As String
    Public Descripcion As String
    Public ToolTip As String
    Public Tipo As TipoControl
    Public Icono As String
    Public TamaIco As Integer
    Public SoloIcono As Boolean
    Public Separador As Boolean
    Public ShortCut As String
    Public Visible As Boolean
    Public ClienteEspecial As String
    Public RepetirEnSplit As Boolean
    Public IDPadre As Integer
    Public Presionado As Boolean
    Public Color As ContextualTabColor
    Public Objeto As Object

    ''' <summary>
    ''' The menu XML gives Tipo as this number; a missing Tipo is 0, a plain button.
    ''' </summary>
    Public Enum TipoControl
        tBoton = 0
        tTab = 1
        tTabContext = 2
        tGroup = 3
        tConfiguracionGrupo = 4
        tCombo = 5
        tEditBox = 6
        tNumBox = 7
        tColorPicker = 8
        tConsulta = 9
        tPopUpBoton = 10
        tPopUpEnGrupo = 11
        tPopUpEnPopUp = 12
        tPopUpEnSplit = 13
        tSplitBoton = 14
        tSplitEnSplit = 15
        tBotonEnPopUp = 16
        tToggleGroup = 17
        tToggleButton = 18
        tToggleGroupEnPopUp = 19
        tToggleButtonEnPopUp = 20
        tMenu = 21
    End Enum
End Structure

Public Enum TamanoIcono
    Grande = 1
End Enum

Public Delegate Sub Ribbon_ClickEventHandler(ByVal Opcion As OpcionesMenu)
Public Delegate Sub Ribbon_ConsultaEventHandler(ByVal Opcion As OpcionesMenu, ByVal TextoBusqueda As String)
''' <summary>Contador options created so far, out of Total.</summary>
Public Delegate Sub Ribbon_ProgresoCreacionEventHandler(ByVal Contador As Integer, ByVal Total As Integer)
