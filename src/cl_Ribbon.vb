' Builds a C1Ribbon from a flat, ordered list of menu entries and keeps the shared fonts, brushes,
' log path and phase timings used while doing so. The constructors set the design and client flags
' on CrearOpcionesMenu, then prc_InicializaRibbon creates the GDI resources, binds the ribbon,
' reads the entries, opens the icon archive and walks the list once. Each entry goes into
' whichever tab, group, menu or split button is current at that point, so the order of the list,
' not only the parent IDs, decides where a control ends up. After the loop it adds the search box,
' applies the look, builds ListaID from F_ID, shows the Suite tabs and marks loading as finished.
Imports C1.Win.C1Ribbon
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles
Imports sWELTEVAN


Partial Public Class cl_Ribbon : Implements IDisposable

    ''' <summary>
    ''' Path of the plain-text log, shared by every instance. Every call to TextoLOG in this file is
    ''' guarded by a non-empty check on this path.
    ''' </summary>
    Public Shared ArchivoLOG As String = ""

    ''' <summary>
    ''' One stopwatch per construction phase: 0 binds the ribbon, 1 reads the entries and opens the
    ''' icon archive, 2 runs the creation loop, 3 adds the search box and the look, 4 builds ListaID
    ''' and the visible tabs.
    ''' </summary>
    Private TimPruebas() As Stopwatch = {New Stopwatch, New Stopwatch, New Stopwatch, New Stopwatch, New Stopwatch}
    ''' <summary>
    ''' Stopwatch ticks of each phase, indexed like TimPruebas. Each slot is assigned, not added to,
    ''' so it holds the last construction only. Divide by Stopwatch.Frequency for seconds.
    ''' </summary>
    Public TimPruebasSuma(4) As Long

    Private TimIconos As New Stopwatch
    Public TimIconosSuma As Long

    Private TimBotones As New Stopwatch
    Public TimBotonesSuma As Long
    ''' <summary>
    ''' Appends the text followed by the current time as unpadded hour:minute:second:millisecond,
    ''' for example "Leyendo menú 9:5:3:42". The file is opened in append mode and closed again on
    ''' every call, so each line costs one file open. An empty or invalid ArchivoLOG makes the
    ''' StreamWriter constructor throw.
    ''' </summary>
    Public Shared Sub TextoLOG(Texto As String)
        Texto = Texto & " " & Now.Hour & ":" & Now.Minute & ":" & Now.Second & ":" & Now.Millisecond
        Using Log As StreamWriter = New StreamWriter(ArchivoLOG, True)
            Log.WriteLine(Texto)
        End Using
    End Sub
    ''' <summary>
    ''' Raised as each option is created. It is Shared because creation runs inside the
    ''' constructor, before a host could handle an instance event.
    ''' </summary>
    Shared Event Ribbon_ProgresoCreacion As Ribbon_ProgresoCreacionEventHandler

    Private Shared cIconos As New Collection
    Private CargaFinalizada As Boolean = False
    ''' <summary>
    ''' Number of entries handled so far. It is raised with F_IDAux.Count, so for 40 entries
    ''' handlers see 1/40 up to 40/40.
    ''' </summary>
    Private Contador As Integer = 0

    Public WithEvents cmbBUS As cmbCOM = Nothing
    Public WithEvents txtBUS As TextBox = Nothing
    Public WithEvents panBUS As Panel = Nothing
    Private mPerderFoco As Boolean = True
    Private V_ComboCerrado As Boolean = False

    ''' <summary>
    ''' Left disabled by prc_InicializaRibbon, which only sets its interval to 300 ms.
    ''' </summary>
    Private WithEvents Temporizador As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Icon archive shared by all instances. prc_AbrirZIP is called on it before any control is
    ''' created.
    ''' </summary>
    Friend Shared ArchivoZip As C1.C1Zip.C1ZipFile

    ''' <summary>
    ''' Graphics over the shared off-screen bitmap Ibmp. Both are created once, by the first
    ''' instance, and are then reused.
    ''' </summary>
    Friend Shared GraficoFuentes As Graphics
    Private MostrarShortCut As Boolean = True
    Private TextoPosX As Integer = 27
    Private TextoAnchoExtra As Integer = 14
    Private TextoAnchoMax As Integer = 350

    Friend Shared Ibmp As Bitmap
    Friend Shared FuenteRibbon As Font
    Friend Shared FuenteRibbonNegrita As Font
    Friend Shared FuenteBrochaPopup As SolidBrush
    Friend Shared FuenteBrochaPopupDisabled As SolidBrush
    Friend Shared BrochaApp As SolidBrush
    Friend Shared BrochaForm As SolidBrush
    Friend Shared BrochaMenuCheckBox As SolidBrush
    Friend Shared BrochaHot As SolidBrush
    Friend Shared BrochaPressed As SolidBrush
    Friend Shared BrochaToggled As SolidBrush
    Friend Shared BrochaDropDownHotItem As SolidBrush
    Friend Shared BrochaDropDownPressedItem As SolidBrush

    Private AnchoSplit As Integer
    Private UltimoTabVisible As String
    Private V_GrupoActual As TabsVisibles
    Private MiRibbon As C1Ribbon
    ''' <summary>
    ''' Tooltip template whose only variable parts are the [NAME] and [TOOLTIP] placeholders.
    ''' </summary>
    Private ToolTipBase As String = "<table><tr>" & _
                                                    "    <td><parm></parm></td>" & _
                                                    "    <td><b><parm>[NAME]</parm></b></td>" & _
                                                    "  </tr></table>" & _
                                                    "  <parm></parm>" & _
                                                    "  <div style='margin:1 12'><parm>" & _
                                                    "    [TOOLTIP]" & _
                                                    "  </parm></div>" & _
                                                    "  <parm></parm>" & _
                                                    "<table><tr>" & _
                                                    "    <td><parm></parm></td>" & _
                                                    "    <td><b><parm></parm></b></td>" & _
                                                    "  </tr></table>"
    ''' <summary>
    ''' Entries as returned by CrearOpcionesMenu.fnc_OpcionesMenu. The creation loop walks them in
    ''' this order.
    ''' </summary>
    Private F_IDAux As Collection
    Private F_ID As New Collection
    ''' <summary>
    ''' Rebuilt from F_ID only after every entry has been created.
    ''' </summary>
    Private ListaID As New List(Of OpcionesMenu)
    Private m_OpcionRibbon As String


    ''' <summary>
    ''' Shared defaults. The base colour equals the default ColorText "0;116;200" of
    ''' prc_InicializaRibbon.
    ''' </summary>
    Private Shared _ColorBaseRibbon As Color = Color.FromArgb(0, 116, 200)
    Private Shared _ColorLightRibbon As Color = Color.FromArgb(0, 140, 244)
    Private Shared _ColorHotRibbon As Color = Color.FromArgb(0, 103, 179)

    Private Disposed As Boolean = False
    Private handle As SafeHandle = New SafeFileHandle(IntPtr.Zero, True)

    ''' <summary>
    ''' Shared, so a change here affects every instance, not just one ribbon.
    ''' </summary>
    Public Shared Property ColorBaseRibbon As Color
        Get
            Return _ColorBaseRibbon
        End Get
        Set(value As Color)
            _ColorBaseRibbon = value
        End Set
    End Property

    Public Shared Property ColorLightRibbon As Color
        Get
            Return _ColorLightRibbon
        End Get
        Set(value As Color)
            _ColorLightRibbon = value
        End Set
    End Property

    Public Shared Property ColorHotRibbon As Color
        Get
            Return _ColorHotRibbon
        End Get
        Set(value As Color)
            _ColorHotRibbon = value
        End Set
    End Property


    Public ReadOnly Property GrupoActual() As TabsVisibles
        Get
            Return V_GrupoActual
        End Get
    End Property


    ''' <summary>
    ''' The two flags are stored on CrearOpcionesMenu before prc_InicializaRibbon runs, since that
    ''' is where the menu entries are read from.
    ''' </summary>
    Public Sub New(ByVal RibbonAsociado As C1Ribbon, ByVal Programa As String, ByVal OpcionRibbon As String, ByVal ModoDiseño As Boolean, ByVal ClienteEspecial As String, ByVal ColorText As String)
        CrearOpcionesMenu.V_ModoDiseño = ModoDiseño
        CrearOpcionesMenu.V_ClienteEspecial = ClienteEspecial
        prc_InicializaRibbon(RibbonAsociado, Programa, OpcionRibbon, ColorText)
    End Sub
    ''' <summary>
    ''' Passes empty Programa and OpcionRibbon, so the search box is added. V_ClienteEspecial is not
    ''' touched and keeps whatever an earlier construction set.
    ''' </summary>
    Public Sub New(ByVal RibbonAsociado As C1Ribbon, ByVal ModoDiseño As Boolean, ByVal ColorText As String)
        CrearOpcionesMenu.V_ModoDiseño = ModoDiseño
        prc_InicializaRibbon(RibbonAsociado, "", "", ColorText)
    End Sub
    ''' <summary>
    ''' Off the UI thread, prc_AssignarRibbon is run synchronously through Invoke, so MiRibbon is
    ''' already set when it is read back. On the UI thread the argument is returned unchanged and
    ''' MiRibbon is not touched; the caller assigns it.
    ''' </summary>
    Public Function fnc_AsignarRibbon(ByVal RibbonAsociado As C1Ribbon) As C1Ribbon
        Dim VarRet As C1Ribbon

        If RibbonAsociado.InvokeRequired Then
            RibbonAsociado.Invoke(New AsignarRibbonDelegado(AddressOf prc_AsignarRibbon), RibbonAsociado)
            VarRet = MiRibbon
        Else
            VarRet = RibbonAsociado
        End If

        Return VarRet
    End Function
    Private Sub prc_AsignarRibbon(ByVal RibbonAsociado As C1Ribbon)
        MiRibbon = RibbonAsociado
    End Sub

    ''' <summary>
    ''' Each font and brush is created only while still Nothing. They are shared, so the first
    ''' instance creates them and later instances reuse them.
    ''' </summary>
    Private Sub prc_InicializaGDI()

        If FuenteRibbon Is Nothing Then FuenteRibbon = New Font("Segoe UI", 9)
        If FuenteRibbonNegrita Is Nothing Then FuenteRibbonNegrita = New Font("Segoe UI", 9, FontStyle.Bold)
        If FuenteBrochaPopup Is Nothing Then FuenteBrochaPopup = New SolidBrush(Color.FromArgb(68, 68, 68))
        If FuenteBrochaPopupDisabled Is Nothing Then FuenteBrochaPopupDisabled = New SolidBrush(Color.FromArgb(152, 152, 152))
        If BrochaMenuCheckBox Is Nothing Then BrochaMenuCheckBox = New SolidBrush(Color.FromArgb(238, 238, 238))

        'Del Botón - Del fondo - Del Borde
        If BrochaHot Is Nothing Then BrochaHot = New SolidBrush(Color.FromArgb(197, 197, 197))
        'Del Botón - Del fondo - Del Borde
        If BrochaPressed Is Nothing Then BrochaPressed = New SolidBrush(Color.FromArgb(162, 162, 162))
        'Del Botón - Del fondo - Del Borde
        If BrochaToggled Is Nothing Then BrochaToggled = New SolidBrush(Color.FromArgb(209, 209, 209))

        If BrochaDropDownHotItem Is Nothing Then BrochaDropDownHotItem = New SolidBrush(Color.FromArgb(197, 197, 197))
        If BrochaDropDownPressedItem Is Nothing Then BrochaDropDownPressedItem = New SolidBrush(Color.FromArgb(162, 162, 162))

    End Sub

    ''' <summary>
    ''' ColorText is "R;G;B" in decimal. The default gives the same blue as ColorBaseRibbon.
    ''' </summary>
    Private Sub prc_InicializaRibbon(ByVal RibbonAsociado As C1Ribbon, Optional ByVal Programa As String = "", Optional ByVal OpcionRibbon As String = "", Optional ByVal ColorText As String = "0;116;200")

        If ArchivoLOG <> "" Then
            TextoLOG("Iniciando Ribbon")
        End If

        prc_InicializaGDI()

        Dim OpcionPadre As String = ""
        Dim OpcionPadreRibbon As OpcionesMenu

        ' The current containers start as fresh controls that are not attached to the ribbon. An
        ' entry that arrives before its real container is added to one of these detached objects
        ' and does not fail.
        Dim MiGrupo As New RibbonGroup
        Dim MiMenu As New RibbonMenu
        Dim SubMenu As New RibbonMenu
        Dim MiToggleGrupo As RibbonToggleGroup = Nothing
        Dim SubToggleGrupo As RibbonToggleGroup = Nothing

        Dim SplitBoton As New RibbonSplitButton
        Dim SplitBotonEnSplit As New RibbonSplitButton
        Dim MiTab As New RibbonTab
        Dim MiTabContext As New RibbonContextualTabGroup

        m_OpcionRibbon = OpcionRibbon

        ' The timer stays off while the ribbon is built; only its interval is fixed here.
        Temporizador.Enabled = False
        Temporizador.Interval = 300
        TimPruebas(0).Reset()
        TimPruebas(0).Start()
        ' MiRibbon must be set before the loop and the later steps, which add to it.
        MiRibbon = fnc_AsignarRibbon(RibbonAsociado)
        TimPruebasSuma(0) = TimPruebas(0).ElapsedTicks
        TimPruebas(0).Stop()

        If Ibmp Is Nothing Then Ibmp = New Bitmap(500, 500)
        If GraficoFuentes Is Nothing Then GraficoFuentes = Graphics.FromImage(Ibmp)

        ' Starts as tSplitBoton, so a tBotonEnPopUp that comes before any split or popup is routed
        ' to SplitBoton.
        Dim FuncionActual As OpcionesMenu.TipoControl = OpcionesMenu.TipoControl.tSplitBoton

        TimPruebas(1).Reset()
        TimPruebas(1).Start()
        If ArchivoLOG <> "" Then
            TextoLOG("Leyendo menú")
        End If

        ' Phase 1 times both this read and the opening of the archive.
        F_IDAux = CrearOpcionesMenu.fnc_OpcionesMenu(Programa, OpcionRibbon)

        If ArchivoLOG <> "" Then
            TextoLOG("Abriendo archivo de imágenes")
        End If

        prc_AbrirZIP(Paths.AppPath & "\Iconos\IconosRibbon.zip")
        TimPruebasSuma(1) = TimPruebas(1).ElapsedTicks
        TimPruebas(1).Stop()

        TimPruebas(2).Reset()
        TimPruebas(2).Start()

        If ArchivoLOG <> "" Then
            TextoLOG("Creando opciones")
        End If

        ' Single pass in list order. A parent must come before its children, because children find
        ' it in F_ID and otherwise reuse the containers left current.
        For Each ActualRibbon As OpcionesMenu In F_IDAux
            Contador = Contador + 1
            RaiseEvent Ribbon_ProgresoCreacion(Contador, F_IDAux.Count)
            If ActualRibbon.IDPadre <> 0 Then
                ' F_ID holds the entries already built, with their control in Objeto, keyed by the
                ' ID as a string. If the parent ID is not a key, nothing is selected and the child
                ' goes into whatever containers the previous entries left current.
                If F_ID.Contains(ActualRibbon.IDPadre.ToString) Then
                    OpcionPadreRibbon = F_ID(ActualRibbon.IDPadre.ToString)

                    ' Numeric names are prefixed with "s", so parent "120" becomes "s120". The
                    ' prefixed key is only used by the tPopUpEnGrupo case, which looks up the
                    ' current group's items by name.
                    If IsNumeric(OpcionPadreRibbon.Nombre) Then
                        OpcionPadre = "s" & OpcionPadreRibbon.Nombre
                    Else
                        OpcionPadre = OpcionPadreRibbon.Nombre
                    End If


                    ' The parent's type restores the matching current container from its stored
                    ' Objeto, and FuncionActual with it. This lets a child follow a parent that is
                    ' not the last container created. Parents of any other type change nothing.
                    Select Case OpcionPadreRibbon.Tipo
                        Case OpcionesMenu.TipoControl.tPopUpEnGrupo
                            MiMenu = MiGrupo.Items(OpcionPadre)
                            FuncionActual = OpcionesMenu.TipoControl.tPopUpEnGrupo
                        Case OpcionesMenu.TipoControl.tSplitBoton
                            SplitBoton = CType(OpcionPadreRibbon.Objeto, RibbonSplitButton)
                            FuncionActual = OpcionesMenu.TipoControl.tSplitBoton
                        Case OpcionesMenu.TipoControl.tPopUpEnSplit
                            MiMenu = CType(OpcionPadreRibbon.Objeto, RibbonMenu)
                            FuncionActual = OpcionesMenu.TipoControl.tPopUpEnSplit
                        Case OpcionesMenu.TipoControl.tPopUpEnPopUp
                            SubMenu = CType(OpcionPadreRibbon.Objeto, RibbonMenu)
                            FuncionActual = OpcionesMenu.TipoControl.tPopUpEnPopUp
                    End Select
                End If
            End If
            ' A toggle group stays current only across an unbroken run of toggle buttons. Any
            ' other type ends the run, including a new tToggleGroup, which then sets it again.
            If ActualRibbon.Tipo <> OpcionesMenu.TipoControl.tToggleButton Then MiToggleGrupo = Nothing
            If ActualRibbon.Tipo <> OpcionesMenu.TipoControl.tToggleButtonEnPopUp Then SubToggleGrupo = Nothing
            Select Case ActualRibbon.Tipo
                Case OpcionesMenu.TipoControl.tTab
                    MiTab = fnc_CreaTab(ActualRibbon.Nombre, Nothing)
                Case OpcionesMenu.TipoControl.tTabContext
                    MiTabContext = fnc_CreaTabContextual(ActualRibbon.Nombre)
                    ' A contextual tab is created inside a new contextual group of the same name.
                    MiTab = fnc_CreaTab(ActualRibbon.Nombre, MiTabContext)
                Case OpcionesMenu.TipoControl.tGroup
                    MiGrupo = fnc_CreaGrupo(MiTab, ActualRibbon.Nombre)
                Case OpcionesMenu.TipoControl.tConfiguracionGrupo
                    prc_CreaGrupoBotonCFG(MiGrupo, ActualRibbon.Nombre)
                Case OpcionesMenu.TipoControl.tBoton
                    If ActualRibbon.Separador Then
                        prc_CreaSeparador(MiGrupo)
                    End If
                    fnc_CreaBoton(MiGrupo, ActualRibbon.Nombre)
                Case OpcionesMenu.TipoControl.tCombo
                    If ActualRibbon.Separador Then
                        prc_CreaSeparador(MiGrupo)
                    End If
                    fnc_CreaCombo(MiGrupo, ActualRibbon.Nombre)
                Case OpcionesMenu.TipoControl.tEditBox
                    If ActualRibbon.Separador Then
                        prc_CreaSeparador(MiGrupo)
                    End If
                    fnc_CreaEditBox(MiGrupo, ActualRibbon.Nombre)
                Case OpcionesMenu.TipoControl.tNumBox
                    If ActualRibbon.Separador Then
                        prc_CreaSeparador(MiGrupo)
                    End If
                    fnc_CreaNumBox(MiGrupo, ActualRibbon.Nombre)
                Case OpcionesMenu.TipoControl.tColorPicker
                    If ActualRibbon.Separador Then
                        prc_CreaSeparador(MiGrupo)
                    End If
                    fnc_CreaColorPicker(MiGrupo, ActualRibbon.Nombre)
                Case OpcionesMenu.TipoControl.tConsulta
                    If ActualRibbon.Separador Then
                        prc_CreaSeparador(MiGrupo)
                    End If
                    fnc_CreaTipoConsulta(MiGrupo, ActualRibbon.Nombre)
                Case OpcionesMenu.TipoControl.tPopUpEnGrupo
                    If ActualRibbon.Separador Then
                        prc_CreaSeparador(MiGrupo)
                    End If
                    MiMenu = fnc_CreaPopUpBoton(MiGrupo, ActualRibbon.Nombre)
                    FuncionActual = OpcionesMenu.TipoControl.tPopUpEnGrupo
                Case OpcionesMenu.TipoControl.tSplitBoton
                    If ActualRibbon.Separador Then
                        prc_CreaSeparador(MiGrupo)
                    End If
                    SplitBoton = fnc_CreaSplitBoton(MiGrupo, ActualRibbon.Nombre)
                    ' With RepetirEnSplit the split button also gets a plain button of the same
                    ' name in its drop-down.
                    If ActualRibbon.RepetirEnSplit Then
                        fnc_CreaBoton(SplitBoton, ActualRibbon.Nombre)
                    End If
                    FuncionActual = OpcionesMenu.TipoControl.tSplitBoton
                Case OpcionesMenu.TipoControl.tPopUpEnSplit
                    If ActualRibbon.Separador Then
                        prc_CreaSeparador(SplitBoton)
                    End If
                    MiMenu = fnc_CreaPopUpBoton(SplitBoton, ActualRibbon.Nombre)
                    FuncionActual = OpcionesMenu.TipoControl.tPopUpEnSplit
                Case OpcionesMenu.TipoControl.tPopUpEnPopUp
                    If ActualRibbon.Separador Then
                        prc_CreaSeparador(MiMenu)
                    End If
                    SubMenu = fnc_CreaPopUpBoton(MiMenu, ActualRibbon.Nombre)
                    FuncionActual = OpcionesMenu.TipoControl.tPopUpEnPopUp
                Case OpcionesMenu.TipoControl.tSplitEnSplit
                    If ActualRibbon.Separador Then
                        prc_CreaSeparador(SplitBoton)
                    End If
                    SplitBotonEnSplit = fnc_CreaSplitBoton(SplitBoton, ActualRibbon.Nombre)
                    FuncionActual = OpcionesMenu.TipoControl.tSplitEnSplit
                Case OpcionesMenu.TipoControl.tBotonEnPopUp
                    ' FuncionActual tells where a popup button goes. After a nested split, a child
                    ' with a parent goes into that nested split; an entry without a parent goes
                    ' back to the outer split.
                    If FuncionActual = OpcionesMenu.TipoControl.tSplitEnSplit And ActualRibbon.IDPadre <> 0 Then
                        If ActualRibbon.Separador Then
                            prc_CreaSeparador(SplitBotonEnSplit)
                        End If
                        fnc_CreaBoton(SplitBotonEnSplit, ActualRibbon.Nombre)
                    ElseIf FuncionActual = OpcionesMenu.TipoControl.tSplitBoton Or (FuncionActual = OpcionesMenu.TipoControl.tSplitEnSplit And ActualRibbon.IDPadre = 0) Then
                        ' Resetting to tSplitBoton makes the following entries go to the outer
                        ' split as well, until another container type takes over.
                        FuncionActual = OpcionesMenu.TipoControl.tSplitBoton
                        If ActualRibbon.Separador Then
                            prc_CreaSeparador(SplitBoton)
                        End If
                        fnc_CreaBoton(SplitBoton, ActualRibbon.Nombre)
                    ElseIf FuncionActual = OpcionesMenu.TipoControl.tPopUpEnPopUp Then
                        If ActualRibbon.Separador Then
                            prc_CreaSeparador(SubMenu)
                        End If
                        fnc_CreaBoton(SubMenu, ActualRibbon.Nombre)
                    Else
                        If ActualRibbon.Separador Then
                            prc_CreaSeparador(MiMenu)
                        End If
                        fnc_CreaBoton(MiMenu, ActualRibbon.Nombre)
                    End If

                Case OpcionesMenu.TipoControl.tToggleGroup
                    MiToggleGrupo = fnc_CreaToggleGroup(MiGrupo, ActualRibbon.Nombre)

                Case OpcionesMenu.TipoControl.tToggleButton
                    ' With no toggle group open, the toggle button goes straight into the current
                    ' group.
                    If MiToggleGrupo IsNot Nothing Then
                        fnc_CreaToggleBoton(MiToggleGrupo, ActualRibbon.Nombre, ActualRibbon.Presionado)
                    Else
                        fnc_CreaToggleBoton(MiGrupo, ActualRibbon.Nombre, ActualRibbon.Presionado)
                    End If

                Case OpcionesMenu.TipoControl.tToggleGroupEnPopUp
                    ' Only the tSplitBoton state uses the split button. Every other state,
                    ' tPopUpEnPopUp included, uses MiMenu, not SubMenu.
                    If FuncionActual = OpcionesMenu.TipoControl.tSplitBoton Then
                        If SplitBoton IsNot Nothing Then
                            SubToggleGrupo = fnc_CreaToggleGroup(SplitBoton, ActualRibbon.Nombre)
                        End If
                    ElseIf MiMenu IsNot Nothing Then
                        SubToggleGrupo = fnc_CreaToggleGroup(MiMenu, ActualRibbon.Nombre)
                    End If

                Case OpcionesMenu.TipoControl.tToggleButtonEnPopUp
                    ' An open popup toggle group takes priority. Otherwise the routing follows the
                    ' popup button rules above.
                    If SubToggleGrupo IsNot Nothing Then
                        fnc_CreaToggleBoton(SubToggleGrupo, ActualRibbon.Nombre, ActualRibbon.Presionado)
                    ElseIf FuncionActual = OpcionesMenu.TipoControl.tSplitBoton Or (FuncionActual = OpcionesMenu.TipoControl.tSplitEnSplit And ActualRibbon.IDPadre = 0) Then
                        FuncionActual = OpcionesMenu.TipoControl.tSplitBoton
                        If ActualRibbon.Separador Then
                            prc_CreaSeparador(SplitBoton)
                        End If
                        fnc_CreaToggleBoton(SplitBoton, ActualRibbon.Nombre, ActualRibbon.Presionado)
                    ElseIf FuncionActual = OpcionesMenu.TipoControl.tPopUpEnPopUp Then
                        If ActualRibbon.Separador Then
                            prc_CreaSeparador(SubMenu)
                        End If
                        fnc_CreaToggleBoton(SubMenu, ActualRibbon.Nombre, ActualRibbon.Presionado)
                    Else
                        fnc_CreaToggleBoton(MiMenu, ActualRibbon.Nombre, ActualRibbon.Presionado)
                    End If

            End Select
        Next

        If ArchivoLOG <> "" Then
            TextoLOG("Fin crear opciones")
        End If
        TimPruebasSuma(2) = TimPruebas(2).ElapsedTicks
        TimPruebas(2).Stop()

        TimPruebas(3).Reset()
        TimPruebas(3).Start()
        ' Any exception below is swallowed and the remaining steps are skipped. In that case phase
        ' 3 or 4 is not recorded, ListaID keeps its earlier value and CargaFinalizada stays False.
        Try

            ' The search box is added only when the whole ribbon is built, that is, when no single
            ' option was requested.
            If OpcionRibbon = "" Then
                Dim Texto() As String = ColorText.Split(";")
                Dim ColorFuente As Color

                ' For example "0;116;200" gives Color.FromArgb(0, 116, 200). Fewer than three
                ' parts, non-numeric text or a value above 255 throws, and the Catch below
                ' swallows it.
                ColorFuente = Color.FromArgb(CInt(Texto(0)), CInt(Texto(1)), CInt(Texto(2)))
                Dim Busqueda As New Clase_RibbonTextBusqueda(Me, ColorFuente)
                MiRibbon.ConfigToolBar.Items.Add(Busqueda)
            End If

            prc_AspectoVisualRibbon()

            TimPruebasSuma(3) = TimPruebas(3).ElapsedTicks
            TimPruebas(3).Stop()
            TimPruebas(4).Reset()
            TimPruebas(4).Start()
            ' Runs after the loop so the list covers every entry placed in F_ID.
            ListaID = CrearOpcionesMenu.fnc_OpcionesMenuALista(F_ID)

            prc_TabsVisibles(TabsVisibles.Suite)
            ' Set only after every step above has run without an exception.
            CargaFinalizada = True

            TimPruebasSuma(4) = TimPruebas(4).ElapsedTicks
            TimPruebas(4).Stop()

        Catch ex As Exception

        End Try

        If ArchivoLOG <> "" Then
            TextoLOG("Fin creación ribbon")
        End If

    End Sub

End Class
