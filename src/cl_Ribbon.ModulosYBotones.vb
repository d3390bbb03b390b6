' Builds the ribbon's buttons and separators and switches which module's tabs the ribbon shows.
' prc_TabsVisibles shows the tabs of one module and selects the first of them. It then assigns
' keyboard shortcuts only to buttons whose ID falls in that module's block of ten thousand IDs,
' fills the search combo with that module's options, and may reveal special-client menus. Button
' creation goes through fnc_NuevoBoton, which reads each entry from F_IDAux and links it to its
' control through Objeto. It loads images with fnc_Icono from the archive opened by prc_AbrirZIP,
' caching them in cIconos.
Option Explicit On
Imports System.Deployment.Application
Imports C1.Win.C1Ribbon
Imports C1.C1Zip
Imports System.IO
Imports sWELTEVAN_NetTxt2012
Imports System.Runtime.InteropServices

Partial Public Class cl_Ribbon
    Implements IDisposable

    ''' <summary>
    ''' Each module owns a block of ten thousand IDs, for example TPV owns 20000 to 29999. The
    ''' method first strips every button's shortcut, then toggles the tabs, then puts shortcuts back
    ''' only on buttons inside the chosen block.
    ''' </summary>
    Public Sub prc_TabsVisibles(TabsVisibles As TabsVisibles)
        ' Only tabs and contextual tabs are shown or hidden; their groups and buttons follow them.
        Dim L = From c In ListaID Where c.ID >= 10000 And (c.Tipo = OpcionesMenu.TipoControl.tTab Or c.Tipo = OpcionesMenu.TipoControl.tTabContext)
        ' Cleared after the first match, so only the first in-range tab in ListaID order is
        ' selected.
        Dim W_PorDefecto As Boolean = True

        ' These bounds are set only inside the tab loop. If ListaID has no tabs at 10000 or above,
        ' they stay 0 and only ID 0 can get shortcuts.
        Dim W_Desde As Integer = 0
        Dim W_Hasta As Integer = 0
        ' Clearing every button first means the same shortcut text can be used in two modules
        ' without both buttons reacting; only the active block gets keys back below.
        Dim L2 = From c In ListaID Where c.Tipo = OpcionesMenu.TipoControl.tBoton
        For Each I In L2
            If TypeOf I.Objeto Is RibbonButton Then
                CType(I.Objeto, RibbonButton).ShortcutKeys = Keys.None
            ElseIf TypeOf I.Objeto Is RibbonToggleButton Then
                CType(I.Objeto, RibbonToggleButton).ShortcutKeys = Keys.None
            ElseIf TypeOf I.Objeto Is RibbonSplitButton Then
                CType(I.Objeto, RibbonSplitButton).ShortcutKeys = Keys.None
            End If

        Next
        V_GrupoActual = TabsVisibles
        '-----------------------------------------------
        For Each I In L
            If I.ID >= 10000 Then
                Select Case TabsVisibles
                    Case TabsVisibles.Gestion
                        ' Example for Gestion: tabs 10000 and 10100 become visible, and whichever
                        ' comes first in ListaID is selected. Tab 20000 is hidden, and so is any
                        ' contextual tab, even one inside 10000 to 19999.
                        If I.ID >= 10000 And I.ID <= 19999 And I.Tipo = OpcionesMenu.TipoControl.tTab Then
                            I.Objeto.visible = True
                            If W_PorDefecto = True Then
                                I.Objeto.selected = True
                                W_PorDefecto = False
                            End If
                        Else : I.Objeto.visible = False
                        End If
                        W_Desde = 10000
                        W_Hasta = 19999
                    Case TabsVisibles.TPV
                        If I.ID >= 20000 And I.ID <= 29999 And I.Tipo = OpcionesMenu.TipoControl.tTab Then
                            I.Objeto.visible = True
                            If W_PorDefecto = True Then
                                I.Objeto.selected = True
                                W_PorDefecto = False
                            End If
                        Else : I.Objeto.visible = False
                        End If
                        W_Desde = 20000
                        W_Hasta = 29999
                    Case TabsVisibles.Contabilidad
                        If I.ID >= 30000 And I.ID <= 39999 And I.Tipo = OpcionesMenu.TipoControl.tTab Then
                            I.Objeto.visible = True
                            If W_PorDefecto = True Then
                                I.Objeto.selected = True
                                W_PorDefecto = False
                            End If
                        Else : I.Objeto.visible = False
                        End If
                        W_Desde = 30000
                        W_Hasta = 39999
                    Case TabsVisibles.Laboral
                        If I.ID >= 40000 And I.ID <= 49999 And I.Tipo = OpcionesMenu.TipoControl.tTab Then
                            I.Objeto.visible = True
                            If W_PorDefecto = True Then
                                I.Objeto.selected = True
                                W_PorDefecto = False
                            End If
                        Else : I.Objeto.visible = False
                        End If
                        W_Desde = 40000
                        W_Hasta = 49999
                    Case TabsVisibles.GestorSOL
                        If I.ID >= 50000 And I.ID <= 59999 And I.Tipo = OpcionesMenu.TipoControl.tTab Then
                            I.Objeto.visible = True
                            If W_PorDefecto = True Then
                                I.Objeto.selected = True
                                W_PorDefecto = False
                            End If
                        Else : I.Objeto.visible = False
                        End If
                        W_Desde = 50000
                        W_Hasta = 59999
                    Case TabsVisibles.EstimaSOL
                        If I.ID >= 60000 And I.ID <= 69999 And I.Tipo = OpcionesMenu.TipoControl.tTab Then
                            I.Objeto.visible = True
                            If W_PorDefecto = True Then
                                I.Objeto.selected = True
                                W_PorDefecto = False
                            End If
                        Else : I.Objeto.visible = False
                        End If
                        W_Desde = 60000
                        W_Hasta = 69999
                    ' Any other value hides every tab from 10000 up and leaves W_Desde and W_Hasta
                    ' at 0. Then only ID 0 gets shortcuts, unless m_OpcionRibbon is set.
                    Case Else
                        If I.ID >= 10000 Then
                            I.Objeto.visible = False
                        End If
                End Select
            Else
                I.Objeto.visible = True
            End If
        Next

        ' A non-empty m_OpcionRibbon widens the range to 0 through 99999, so every button with a
        ' shortcut gets its keys whatever the module.
        If m_OpcionRibbon <> "" Then
            W_Desde = 0
            W_Hasta = 99999
        End If

        ' Example: after TabsVisibles.TPV, a button with ID 20500 and ShortCut "Ctrl+P" gets
        ' Control Or P, while a button at 10500 keeps Keys.None.
        Dim R = From c In ListaID Where c.ID >= W_Desde And c.ID <= W_Hasta And c.Tipo = OpcionesMenu.TipoControl.tBoton And c.ShortCut <> ""
        For Each I In R
            If TypeOf I.Objeto Is RibbonButton Then
                CType(I.Objeto, RibbonButton).ShortcutKeys = fnc_ShortCutKeys(I.ShortCut)
            ElseIf TypeOf I.Objeto Is RibbonToggleButton Then
                CType(I.Objeto, RibbonToggleButton).ShortcutKeys = fnc_ShortCutKeys(I.ShortCut)
            ElseIf TypeOf I.Objeto Is RibbonSplitButton Then
                CType(I.Objeto, RibbonSplitButton).ShortcutKeys = fnc_ShortCutKeys(I.ShortCut)
            End If
        Next

        ' The search combo gets the option list of the chosen module. For Suite or any other
        ' value, the list is replaced only when V_OpcionesSuite has entries; otherwise the
        ' previous list stays.
        If cmbBUS IsNot Nothing Then
            Select Case TabsVisibles
                Case TabsVisibles.Gestion : cmbBUS.Valores = V_OpcionesFactuSOL : GoTo finP
                Case TabsVisibles.GestorSOL : cmbBUS.Valores = V_OpcionesGestorSOL : GoTo finP
                Case TabsVisibles.Contabilidad : cmbBUS.Valores = V_OpcionesContaSOL : GoTo finP
                Case TabsVisibles.EstimaSOL : cmbBUS.Valores = V_OpcionesEstimaSOL : GoTo finP
                Case TabsVisibles.Laboral : cmbBUS.Valores = V_OpcionesNominaSOL : GoTo finP
                Case TabsVisibles.TPV : cmbBUS.Valores = V_OpcionesTpvSOL : GoTo finP
                Case Else
                    If V_OpcionesSuite.Count > 0 Then cmbBUS.Valores = V_OpcionesSuite
            End Select
        End If

finP:
        ' Special-client menus are revisited only for these seven named values, after the tab loop
        ' has hidden or shown everything else.
        If TabsVisibles = TabsVisibles.Suite Or TabsVisibles = TabsVisibles.Gestion Or
            TabsVisibles = TabsVisibles.Contabilidad Or TabsVisibles = TabsVisibles.Laboral Or
            TabsVisibles = TabsVisibles.TPV Or TabsVisibles = TabsVisibles.GestorSOL Or
            TabsVisibles = TabsVisibles.EstimaSOL Then
            prc_MenuClienteEspecial()
        End If

    End Sub

    Private Sub prc_MenuClienteEspecial()
        ' With no special client, menu visibility is left as prc_TabsVisibles set it.
        If V_ClienteEspecial = "" Then Exit Sub
        Dim R = From c In ListaID Where c.Tipo = OpcionesMenu.TipoControl.tMenu
        For Each I In R
            I.Objeto.visible = True
        Next
    End Sub

    ''' <summary>
    ''' The three overloads each append one separator to a group, a menu or a split button, and do
    ''' nothing when given Nothing.
    ''' </summary>
    Private Sub prc_CreaSeparador(Grupo As RibbonGroup)
        If Grupo Is Nothing Then Exit Sub
        Dim B As New RibbonSeparator
        Grupo.Items.Add(B)
    End Sub

    Private Sub prc_CreaSeparador(Menu As RibbonMenu)
        If Menu Is Nothing Then Exit Sub
        Dim B As New RibbonSeparator
        Menu.Items.Add(B)
    End Sub

    Private Sub prc_CreaSeparador(Boton As RibbonSplitButton)
        If Boton Is Nothing Then Exit Sub
        Dim B As New RibbonSeparator
        Boton.Items.Add(B)
    End Sub


    ''' <summary>
    ''' Returns an icon from the open archive, cached in cIconos. Tama 0 or EnPopUp asks for the
    ''' 16-pixel image; any other Tama asks for the 32-pixel one. Elapsed ticks are added to
    ''' TimIconosSuma on every exit path.
    ''' </summary>
    Private Function fnc_Icono(Icono As String, Tama As Integer,
                               Optional Activado As Boolean = True,
                               Optional EnPopUp As Boolean = False) As Drawing.Icon
        Try : TimIconos.Reset() : TimIconos.Start()
            ' Example: "clientes" becomes "clientes.ico", and "menu\clientes.ico" becomes
            ' "menu/clientes.ico" so that it matches the archive's entry names.
            If Icono.IndexOf(".") < 0 Then Icono += ".ico"
            If Icono.IndexOf("\") > 0 Then Icono = Icono.Replace("\", "/")
            ' The cache key marks small icons with a "16" suffix, so "clientes.ico" at 16 and at
            ' 32 pixels are cached separately as "clientes.ico16" and "clientes.ico".
            If cIconos.Contains(Icono & IIf(EnPopUp Or Tama = 0, "16", "")) = True Then
                TimIconosSuma += TimIconos.ElapsedTicks
                Return cIconos.Item(Icono & IIf(EnPopUp Or Tama = 0, "16", ""))
            End If
            ' A name missing from the archive yields a blank 16 by 16 icon. It is not cached, so
            ' each such call builds a new one.
            If ArchivoZip.Entries.Contains(Icono) = False Then
                Using Imagen = New Drawing.Bitmap(16, 16)
                    Dim Ico As IntPtr
                    Ico = Imagen.GetHicon
                    Dim objeto_ico As Drawing.Icon
                    objeto_ico = Drawing.Icon.FromHandle(Ico)
                    TimIconosSuma += TimIconos.ElapsedTicks
                    Return objeto_ico
                End Using
            End If
            Dim Entrada = ArchivoZip.Entries(Icono)
            Dim N As IO.MemoryStream = New IO.MemoryStream
            Dim w_Carac As Integer
            Dim buffer(65536) As Byte

            Dim archivo = Entrada.OpenReader
            ' Copies the entry in chunks until Read returns 0; the last pass writes zero bytes.
            Do
                w_Carac = archivo.Read(buffer, 0, buffer.Length)
                N.Write(buffer, 0, w_Carac)
            Loop While w_Carac > 0
            N.Flush()
            archivo.Close() : archivo = Nothing
            ' The stream is rewound so that cl_Iconos reads the icon from its first byte.
            N.Position = 0

            Dim IcoZip As cl_Iconos = New cl_Iconos(N)
            Dim W_Ico As Icon
            If Tama = 0 Or EnPopUp Then
                W_Ico = IcoZip.EncuentraIcono(cl_Iconos.TipoIcono.Size16)
            Else
                W_Ico = IcoZip.EncuentraIcono(cl_Iconos.TipoIcono.Size32)
            End If
            N.Close() : N = Nothing : IcoZip.Dispose()
            ' The key was checked above, so adding it here cannot raise a duplicate-key error.
            cIconos.Add(W_Ico, Icono & IIf(EnPopUp Or Tama = 0, "16", ""))
            TimIconosSuma += TimIconos.ElapsedTicks
            Return W_Ico
        Catch ex As Exception
            TimIconosSuma += TimIconos.ElapsedTicks
            Return Nothing
        End Try
    End Function

    Private Sub prc_CerrarZIP()
        ArchivoZip.Close()
    End Sub
    ''' <summary>
    ''' Opens only when no archive object exists yet, so a second call with another name keeps the
    ''' first archive.
    ''' </summary>
    Private Sub prc_AbrirZIP(Nombre As String)
        If ArchivoZip Is Nothing Then
            ArchivoZip = New C1ZipFile
            ArchivoZip.Open(Nombre)
        End If
    End Sub
    ''' <summary>
    ''' Turns text such as "Ctrl+F5" into a Keys value. Tokens split on "+" fill three slots: the
    ''' modifier (Pos2), the function key (Pos3) and the other key (Pos1).
    ''' </summary>
    Public Function fnc_ShortCutKeys(ShortCut As String) As Keys
        'Supr ,Ins
        'F1 al F12

        If ShortCut = "" Then Return Keys.None
        Dim Valores() As String = ShortCut.Split("+")
        fnc_ShortCutKeys = Keys.None
        Dim Pos1 As Keys = Keys.None
        Dim Pos2 As Keys = Keys.None
        Dim Pos3 As Keys = Keys.None
        ' A later token overwrites the same slot, so "Ctrl+Alt+S" keeps only Alt as the modifier.
        For I = 0 To Valores.Length - 1
            Select Case Valores(I)
                Case "Ctrl", "Control" : Pos2 = Keys.Control
                Case "Alt" : Pos2 = Keys.Alt
                Case "Mayus", "Mayusculas", "Mayuscula" : Pos2 = Keys.Shift
                Case "F1" : Pos3 = Keys.F1
                Case "F2" : Pos3 = Keys.F2
                Case "F3" : Pos3 = Keys.F3
                Case "F4" : Pos3 = Keys.F4
                Case "F5" : Pos3 = Keys.F5
                Case "F6" : Pos3 = Keys.F6
                Case "F7" : Pos3 = Keys.F7
                Case "F8" : Pos3 = Keys.F8
                Case "F9" : Pos3 = Keys.F9
                Case "F10" : Pos3 = Keys.F10
                Case "F11" : Pos3 = Keys.F11
                Case "F12" : Pos3 = Keys.F12
                Case "Insert", "Ins", "Insertar" : Pos1 = Keys.Insert
                Case "Supr", "Sup" : Pos1 = Keys.Delete
                Case "Enter", "Intro" : Pos1 = Keys.Enter
                ' Any other token becomes the character code of its first character, for example
                ' "S" gives 83, which is Keys.S. An empty token, as in "Ctrl+", makes Asc raise an
                ' error, and the key becomes Keys.None.
                Case Else
                    On Error Resume Next
                    Pos1 = Asc(Valores(I))
                    If Err.Number <> 0 Then Pos1 = Keys.None
            End Select
        Next

        ' Example: "Ctrl+Supr" gives Control Or Delete and "F5" gives F5. A plain key without a
        ' modifier, such as "Supr", or a modifier alone matches no branch and returns the
        ' Keys.None set above.
        If Pos2 <> Keys.None And Pos3 <> Keys.None And Pos1 <> Keys.None Then
            Return Pos1 Or Pos2 Or Pos3
        ElseIf Pos2 <> Keys.None And Pos3 <> Keys.None Then
            Return Pos2 Or Pos3
        ElseIf Pos2 <> Keys.None And Pos1 <> Keys.None Then
            Return Pos2 Or Pos1
        ElseIf Pos3 <> Keys.None Then
            Return Pos3
        End If

    End Function


    ''' <summary>
    ''' Builds a button from the F_IDAux entry for Clave. An unknown key makes Item throw, which the
    ''' fnc_Crea wrappers turn into Nothing.
    ''' </summary>
    Private Function fnc_NuevoBoton(Clave As String) As RibbonButton
        TimBotones.Reset() : TimBotones.Start()

        Dim Boton As New RibbonButton
        Dim Menu As OpcionesMenu = F_IDAux.Item(Clave)
        ' Purely numeric names get a prefix, so "1234" becomes "s1234".
        If IsNumeric(Menu.Nombre) Then
            Boton.Name = "s" & Menu.Nombre
        Else
            Boton.Name = Menu.Nombre
        End If
        ' This only displays the shortcut text; the working ShortcutKeys are assigned by
        ' prc_TabsVisibles.
        If Menu.ShortCut <> "" Then Boton.ShortcutKeyDisplayString = Menu.ShortCut
        Boton.Text = Menu.Descripcion
        Boton.Description = Menu.Descripcion
        ' Example: Descripcion "Clientes" with ShortCut "Ctrl+C" gives the tooltip title "Clientes
        ' (Ctrl+C) ".
        Boton.ToolTip = fnc_ToolTip(Menu.Descripcion & IIf(Menu.ShortCut <> "", "  (" & Menu.ShortCut & ") ", ""), Menu.ToolTip)
        Boton.Visible = Menu.Visible
        ' Done after Description is set, so icon-only buttons still keep their description.
        If Menu.SoloIcono = True Then Boton.Text = ""
        ' The small image always comes from the 16-pixel icon; a large image is loaded only for
        ' TamanoIcono.Grande. If either load fails, the button keeps whatever images were set
        ' before the failure.
        If Menu.Icono <> "" Then
            Try
                Dim W_Imagen = fnc_Icono(Menu.Icono, 0, True, True).ToBitmap
                ' The button gets a clone, so disposing the temporary bitmap from ToBitmap leaves
                ' the button's image intact.
                Boton.SmallImage = W_Imagen.Clone : W_Imagen.Dispose()
                If Menu.TamaIco = TamanoIcono.Grande Then
                    W_Imagen = fnc_Icono(Menu.Icono, 1, True).ToBitmap
                    Boton.LargeImage = W_Imagen.Clone : W_Imagen.Dispose()
                End If
            Catch ex As Exception
            End Try
        End If
        ' The key stays on the control and every button shares prc_BotonClick, so the key is what
        ' tells one button from another.
        Boton.Tag = Clave
        AddHandler Boton.Click, AddressOf prc_BotonClick
        Menu.Objeto = Boton
        ' Collection.Add throws on a duplicate key, so a rebuilt button keeps the existing F_ID
        ' entry; Objeto was still updated on the same menu object.
        If Not F_ID.Contains(Clave) Then F_ID.Add(Menu, Clave)
        TimBotonesSuma += TimBotones.ElapsedTicks
        Return Boton
    End Function


    ''' <summary>
    ''' Any error, such as an unknown key or a Nothing group, returns Nothing. When only the group
    ''' is missing, the button was already created and registered in F_ID before Add failed.
    ''' </summary>
    Private Function fnc_CreaBoton(Grupo As RibbonGroup, Clave As String) As RibbonButton
        Try
            Dim Boton As RibbonButton = fnc_NuevoBoton(Clave)
            Grupo.Items.Add(Boton)
            Return Boton
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for combo boxes: create from the key, add to the group, and return Nothing on
    ''' any error.
    ''' </summary>
    Private Function fnc_CreaCombo(Grupo As RibbonGroup, Clave As String) As RibbonComboBox
        Try
            Dim Combo As RibbonComboBox = fnc_NuevoCombo(Clave)
            Grupo.Items.Add(Combo)
            Return Combo
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for edit boxes, returning Nothing when creation or adding fails.
    ''' </summary>
    Private Function fnc_CreaEditBox(Grupo As RibbonGroup, Clave As String) As RibbonEditBox
        Try
            Dim EditBox As RibbonEditBox = fnc_NuevoEditBox(Clave)
            Grupo.Items.Add(EditBox)
            Return EditBox
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for numeric boxes, returning Nothing when creation or adding fails.
    ''' </summary>
    Private Function fnc_CreaNumBox(Grupo As RibbonGroup, Clave As String) As RibbonNumericBox
        Try
            Dim NumBox As RibbonNumericBox = fnc_NuevoNumBox(Clave)
            Grupo.Items.Add(NumBox)
            Return NumBox
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
