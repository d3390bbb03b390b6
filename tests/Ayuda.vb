Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>What the tests need to play the host of the ribbon.</summary>
Friend Module Ayuda

    ''' <summary>The full ribbon built from the shipped menus over a new stand-in C1Ribbon.</summary>
    Friend Function fnc_Ribbon(Optional ByVal R As C1Ribbon = Nothing, Optional ByVal ClienteEspecial As String = "") As cl_Ribbon
        Return New cl_Ribbon(If(R, New C1Ribbon), "", "", False, ClienteEspecial, "0;116;200")
    End Function

    ''' <summary>The control that the ribbon built for an option.</summary>
    Friend Function fnc_Control(ByVal Menu As cl_Ribbon, ByVal ID As Integer) As Object
        Return Menu.OpcionMenu(ID).Objeto
    End Function

    ''' <summary>Raises an event of a control as its host would, through the event's delegate.</summary>
    Friend Sub prc_Disparar(ByVal Objeto As Object, ByVal Evento As String, ByVal e As EventArgs)
        Dim Tipo As Type = Objeto.GetType
        Dim Campo As FieldInfo = Nothing
        Do While Campo Is Nothing
            Campo = Tipo.GetField(Evento & "Event", BindingFlags.Instance Or BindingFlags.NonPublic)
            Tipo = Tipo.BaseType
        Loop
        Dim Manejador = CType(Campo.GetValue(Objeto), [Delegate])
        If Manejador IsNot Nothing Then Manejador.DynamicInvoke(Objeto, e)
    End Sub

    ''' <summary>Calls a WinForms control's protected On... method, as Windows would.</summary>
    Friend Sub prc_Windows(ByVal Control As Control, ByVal Metodo As String, ByVal e As EventArgs)
        Control.GetType.GetMethod(Metodo, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Control, {e})
    End Sub

    ''' <summary>Collects the options that Ribbon_Click raises.</summary>
    Friend Function fnc_Clicks(ByVal Menu As cl_Ribbon) As List(Of Integer)
        Dim Lista As New List(Of Integer)
        AddHandler Menu.Ribbon_Click, Sub(Opcion) Lista.Add(Opcion.ID)
        Return Lista
    End Function

End Module
