Imports System.IO
Imports System.Reflection

Public Class ControlesTests

    <Fact>
    Public Sub BuscaEligeYLimpiaConEscape()
        Using F As New Form
            Dim R As New C1Ribbon With {.Dock = DockStyle.Top, .Height = 100}
            F.Controls.Add(R)
            F.Show()
            Dim Menu = fnc_Ribbon(R)
            Dim Clicks = fnc_Clicks(Menu)
            ' Escribir types a text, then raises KeyDown and KeyUp through the protected methods.
            ' It pumps messages until cmbBUS's list exists and is visible, giving up after five
            ' seconds, so it can return a hidden list or Nothing instead of hanging.
            Dim Escribir = Function(Texto As String) As ListBox
                               Menu.txtBUS.Text = Texto
                               prc_Windows(Menu.txtBUS, "OnKeyDown", New KeyEventArgs(Keys.O))
                               prc_Windows(Menu.txtBUS, "OnKeyUp", New KeyEventArgs(Keys.O))
                               Dim Limite = Now.AddSeconds(5)
                               Do While (Menu.cmbBUS.mItemsCombo Is Nothing OrElse Not Menu.cmbBUS.mItemsCombo.Visible) AndAlso Now < Limite
                                   Application.DoEvents()
                               Loop
                               Return Menu.cmbBUS.mItemsCombo
                           End Function

            Dim Lista = Escribir("NUEVO")
            ' "NUEVO" finds "Nuevo" regardless of case, and each result reads as description, " -
            ' ", then the option's search text.
            Assert.Equal({"Nuevo - Crea un documento"}, Lista.Items.Cast(Of String))
            Assert.Same(F, Lista.Parent)
            ' Escape both empties the box and hides the list.
            prc_Windows(Menu.txtBUS, "OnKeyDown", New KeyEventArgs(Keys.Escape))
            Assert.Equal("", Menu.txtBUS.Text)
            Assert.False(Lista.Visible)

            ' The click goes to the ListBox kept from the first search, so the test relies on the
            ' same list being reused. Picking the first "otros" result raises option 132 and hides
            ' the list.
            Escribir("otros").SelectedIndex = 0
            prc_Windows(Lista, "OnClick", EventArgs.Empty)
            Assert.Equal({132}, Clicks)
            Assert.False(Lista.Visible)

            Menu.prc_FondotxtBUS("10;20;30")
            ' A value with only two parts is ignored, so the colour set by the previous call
            ' stays.
            Menu.prc_FondotxtBUS("10;20")
            Assert.Equal(Color.FromArgb(10, 20, 30), Menu.panBUS.BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub MideYDibujaLosDesplegables()
        Dim Menu = fnc_Ribbon()
        Dim G = cl_Ribbon.GraficoFuentes
        Dim Ancho = Function(Texto As String) G.MeasureString(Texto, cl_Ribbon.FuenteRibbon).Width
        Dim Pdf As RibbonButton = fnc_Control(Menu, 131)
        ' DropDown on split 130 comes first, so its items are measured as a set before MeasureItem
        ' is raised.
        prc_Disparar(fnc_Control(Menu, 130), "DropDown", EventArgs.Empty)
        Dim Medida As New C1.Win.C1Ribbon.MeasureItemEventArgs
        prc_Disparar(Pdf, "MeasureItem", Medida)
        Assert.Equal(26, Medida.ItemHeight)
        Assert.InRange(Medida.ItemWidth - 34, Ancho("A PDF") + 14 + Ancho("Ctrl+P") + 10 - 1, 350)
        Assert.InRange(Medida.ItemWidth - 34, Ancho("A texto") + 14 - 1, 350)
        prc_Disparar(fnc_Control(Menu, 140), "DropDown", EventArgs.Empty)
        prc_Disparar(fnc_Control(Menu, 141), "MeasureItem", Medida)
        ' Calculadora has no shortcut, yet the 10-pixel gap is still counted.
        Assert.InRange(Medida.ItemWidth - 34, Ancho("Calculadora") + 14 + Ancho("") + 10 - 1, 350)

        ' MasOscuro draws Pdf into a 200×26 bitmap and returns the lowest red value found in
        ' columns Desde to Hasta−1. Dark pixels mark drawn text.
        Dim MasOscuro = Function(Desde As Integer, Hasta As Integer) As Integer
                            Using Bmp As New Bitmap(200, 26), Grafico = Graphics.FromImage(Bmp)
                                prc_Disparar(Pdf, "DrawItem", New C1.Win.C1Ribbon.DrawItemEventArgs(Grafico, New Rectangle(0, 0, 200, 26)))
                                Return Enumerable.Range(Desde, Hasta - Desde).Min(Function(x) Enumerable.Range(0, 26).Min(Function(y) CInt(Bmp.GetPixel(x, y).R)))
                            End Using
                        End Function
        ' Text must appear in columns 27–59 and the shortcut in 150–195, with plain menu
        ' background between them. Once disabled, the text is drawn light, no darker than 140.
        Assert.InRange(MasOscuro(27, 60), 0, 100)
        Assert.InRange(MasOscuro(150, 196), 0, 100)
        Assert.Equal(SystemColors.Menu.R, MasOscuro(90, 140))
        Pdf.Enabled = False
        Assert.InRange(MasOscuro(27, 60), 140, 255)
    End Sub

    <Fact>
    Public Sub CortaLasDescripcionesYMontaElToolTip()
        Dim Menu = fnc_Ribbon()
        Dim Texto = String.Join(" ", Enumerable.Repeat("palabra", 30))
        Dim Cortada = Menu.fnc_LineaDescripcion(Texto, True)
        Assert.EndsWith("...", Cortada)
        Assert.InRange(cl_Ribbon.GraficoFuentes.MeasureString(Cortada.TrimEnd("."c), cl_Ribbon.FuenteRibbon).Width + 14, 0, 350)
        Dim Resto = Texto
        ' With False the argument is changed in place: the first line is returned and Resto keeps
        ' the remainder, so joining them with a space rebuilds the text.
        Dim Primera = Menu.fnc_LineaDescripcion(Resto, False)
        Assert.Equal(Texto, Primera & " " & Resto)
        Assert.Equal("corto", Menu.fnc_LineaDescripcion("corto", True))

        Assert.Contains("<b><parm>Nuevo</parm></b>", Menu.fnc_ToolTip("Nuevo", "Crea uno"))
        Assert.Contains("Crea uno", Menu.fnc_ToolTip("Nuevo", "Crea uno"))
        ' An empty description gives no tooltip at all, even though there is a title.
        Assert.Equal("", Menu.fnc_ToolTip("Nuevo", ""))
    End Sub

    ''' <summary>
    ''' fnc_Ico builds an .ico in memory with one square 32-bit image per colour, at 16, 32, …
    ''' pixels. The file has a 6-byte header and a 16-byte directory entry per image, then each
    ''' image's 40-byte header, pixels and mask. For two colours the first image starts at 6+16·2=38
    ''' and takes 40+16·16·4+16·4=1128 bytes, so the second starts at 1166.
    ''' </summary>
    Private Shared Function fnc_Ico(ParamArray Colores() As Color) As MemoryStream
        Dim Ms As New MemoryStream
        Dim W As New BinaryWriter(Ms)
        Dim Lado = Function(i As Integer) 16 * (i + 1)
        Dim Bytes = Function(i As Integer) 40 + Lado(i) * Lado(i) * 4 + Lado(i) * 4
        W.Write(0S) : W.Write(1S) : W.Write(CShort(Colores.Length))
        Dim Posicion = 6 + 16 * Colores.Length
        For i = 0 To Colores.Length - 1
            W.Write(CByte(Lado(i))) : W.Write(CByte(Lado(i))) : W.Write(0S) : W.Write(1S) : W.Write(32S)
            W.Write(Bytes(i)) : W.Write(Posicion)
            Posicion += Bytes(i)
        Next
        For i = 0 To Colores.Length - 1
            W.Write(40) : W.Write(Lado(i)) : W.Write(Lado(i) * 2) : W.Write(1S) : W.Write(32S)
            W.Write(New Byte(23) {})
            For p = 1 To Lado(i) * Lado(i)
                ' Pixels go in blue, green, red, alpha order with full alpha.
                W.Write({Colores(i).B, Colores(i).G, Colores(i).R, CByte(255)})
            Next
            W.Write(New Byte(Lado(i) * 4 - 1) {})
        Next
        Return Ms
    End Function

    <Fact>
    Public Sub EligeElIconoDe16oDe32()
        Using Iconos As New cl_Iconos(fnc_Ico(Color.Red, Color.Blue))
            ' Another instance is created and disposed in between, and the first must still give
            ' its icons afterwards.
            Using Otro As New cl_Iconos(fnc_Ico(Color.Green))
            End Using
            Dim Pequeno = Iconos(cl_Iconos.TipoIcono.Size16)
            Dim Grande = Iconos(cl_Iconos.TipoIcono.Size32)
            Assert.Equal(New Size(16, 16), Pequeno.Size)
            Assert.Equal(Color.Red.ToArgb, Pequeno.ToBitmap.GetPixel(8, 8).ToArgb)
            Assert.Equal(New Size(32, 32), Grande.Size)
            Assert.Equal(Color.Blue.ToArgb, Grande.ToBitmap.GetPixel(16, 16).ToArgb)
        End Using
        Using SoloPequeno As New cl_Iconos(fnc_Ico(Color.Red))
            ' When only the 16-pixel image exists, asking for Size32 returns that 16-pixel one.
            Assert.Equal(New Size(16, 16), SoloPequeno(cl_Iconos.TipoIcono.Size32).Size)
        End Using
    End Sub

    <Fact>
    Public Sub GuardaCadaIconoLeidoBajoSuClave()
        fnc_Ribbon()
        ' The private shared cache is read by reflection. The large icon is stored under the file
        ' name and the small one under the name plus "16".
        Dim Cache As Collection = GetType(cl_Ribbon).GetField("cIconos", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Assert.Equal(New Size(16, 16), CType(Cache("Nuevo.ico16"), Icon).Size)
        Assert.Equal(New Size(32, 32), CType(Cache("Nuevo.ico"), Icon).Size)
    End Sub

    <Fact>
    Public Sub LaPestanaLateralSeIluminaYCierra()
        Using Pestana As New cl_CierreLateral
            Dim Cierres = 0
            AddHandler Pestana.prc_CierreForm, Sub(s, e) Cierres += 1
            Pestana.Show()
            Application.DoEvents()
            Assert.Equal(New Size(8, 50), Pestana.Size)
            ' Pintar paints picFLE into a fresh 8×50 bitmap through its protected OnPaint, so the
            ' colours can be checked without a screen.
            Dim Pintar = Function() As Bitmap
                             Dim Bmp As New Bitmap(8, 50)
                             Using G = Graphics.FromImage(Bmp)
                                 prc_Windows(Pestana.picFLE, "OnPaint", New PaintEventArgs(G, New Rectangle(0, 0, 8, 50)))
                             End Using
                             Return Bmp
                         End Function

            Assert.Equal(Color.FromArgb(119, 119, 119).ToArgb, Pintar().GetPixel(3, 23).ToArgb)
            ' Entering with the mouse turns the mark black and draws a light grey frame; clicking
            ' raises prc_CierreForm once.
            prc_Windows(Pestana.picFLE, "OnMouseEnter", EventArgs.Empty)
            Dim Encima = Pintar()
            Assert.Equal(Color.Black.ToArgb, Encima.GetPixel(3, 23).ToArgb)
            Assert.Equal(Color.FromArgb(197, 197, 197).ToArgb, Encima.GetPixel(6, 5).ToArgb)
            prc_Windows(Pestana.picFLE, "OnClick", EventArgs.Empty)
            Assert.Equal(1, Cierres)
        End Using
    End Sub

    <Fact>
    Public Sub HospedaUnControlPropio()
        Dim Caja As New TextBox
        Dim Hospedado As New Clase_RibbonControlPersonalizado(Caja)
        Dim R As New C1Ribbon
        ' Adding the wrapper to the ribbon makes the wrapped TextBox a child of the ribbon itself.
        R.ConfigToolBar.Items.Add(Hospedado)
        Assert.Same(Caja, Hospedado.cControlAux)
        Assert.Same(R, Caja.Parent)
    End Sub

End Class
