Module Paths
    ''' <summary>
    ''' Returns the menu resources folder. In design mode, or when running from a folder containing
    ''' "\_Compilado" or "Proyectos\En curso\", the development folder in
    ''' My.Settings.CarpetaDesarrollo is used instead.
    ''' </summary>
    Function AppPath() As String
        Dim LugarAplicacion As String

        If Not CrearOpcionesMenu.V_ModoDiseño Then
            LugarAplicacion = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            Dim iLugar As Integer

            iLugar = LugarAplicacion.IndexOf("\_Compilado")
            If iLugar > 0 Then
                LugarAplicacion = My.Settings.CarpetaDesarrollo
            Else
                iLugar = LugarAplicacion.IndexOf("Proyectos\En curso\")
                If iLugar > 0 Then
                    LugarAplicacion = My.Settings.CarpetaDesarrollo
                Else
                    'En excplotación
                    iLugar = LugarAplicacion.IndexOf("\bin\")
                    ' A match at position 0 is ignored. Example: "C:\App\bin\Debug" gives
                    ' "C:\App\Recursos\Menús".
                    If iLugar > 0 Then
                        LugarAplicacion = LugarAplicacion.Substring(0, iLugar)
                        Return LugarAplicacion & "\Recursos\Menús"
                    End If
                End If
            End If
        Else
            LugarAplicacion = My.Settings.CarpetaDesarrollo
        End If

        Return LugarAplicacion & "\Recursos\Menús"

    End Function
End Module
