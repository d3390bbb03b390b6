' Stand-in for ComponentOne's C1.Win.C1Ribbon, which cannot be had here. It keeps only the
' members that FormsWELTEVAN calls, early- or late-bound: collections keep their items, items
' know their group and tab, properties keep what is set, a selected tab becomes its ribbon's
' one selected tab, and a control hosted through ConfigToolBar is placed on the ribbon. It draws
' nothing else and raises no event by itself; the host raises Click, KeyPress, DrawItem and the
' like.
Imports System.Collections.ObjectModel

Namespace C1.Win.C1Ribbon

    Public Enum ContextualTabColor
        Blue = 1
        Green = 2
        Orange = 3
        Purple = 4
        Red = 5
        Yellow = 6
    End Enum

    ''' <summary>Key of a brush in the ribbon style; FormsWELTEVAN passes plain numbers.</summary>
    Public Enum StyleBrush
        Ninguno = 0
    End Enum

    ''' <summary>Key of a colour in the ribbon style; FormsWELTEVAN passes plain numbers.</summary>
    Public Enum StyleColor
        Ninguno = 0
    End Enum

    Public Class C1Ribbon
        Inherits Control

        Public ReadOnly Tabs As New RibbonCollection(Of RibbonTab)(Me)
        Public ReadOnly ContextualTabGroups As New RibbonCollection(Of RibbonContextualTabGroup)(Me)
        Public ReadOnly ConfigToolBar As New RibbonGroup With {.Parent = Me}
        Public ReadOnly RibbonStyle As New RibbonStyle
        Friend TabSeleccionada As RibbonTab
    End Class

    Public Class RibbonStyle
        Private ReadOnly mColores As New Dictionary(Of StyleColor, Color)
        Public ReadOnly BrushSet As New RibbonBrushSet

        Public Property ColorSet(ByVal Clave As StyleColor) As Color
            Get
                Return mColores(Clave)
            End Get
            Set(ByVal value As Color)
                mColores(Clave) = value
            End Set
        End Property
    End Class

    Public Class RibbonBrushSet
        Private ReadOnly mBrochas As New Dictionary(Of StyleBrush, Brush)

        Public Sub SetBrush(ByVal Clave As StyleBrush, ByVal Brocha As Brush)
            mBrochas(Clave) = Brocha
        End Sub
    End Class

    ''' <summary>
    ''' Items by index and by name. Each item added learns its container, and a hosted control
    ''' that reaches a ribbon is placed on it.
    ''' </summary>
    Public Class RibbonCollection(Of T As RibbonItem)
        Inherits Collection(Of T)
        Private ReadOnly mContenedor As Object

        Friend Sub New(ByVal Contenedor As Object)
            mContenedor = Contenedor
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal Nombre As String) As T
            Get
                Return Me.FirstOrDefault(Function(x) x.Name = Nombre)
            End Get
        End Property

        Protected Overrides Sub InsertItem(ByVal Index As Integer, ByVal Elemento As T)
            MyBase.InsertItem(Index, Elemento)
            Elemento.Parent = mContenedor
            Dim Host = TryCast(CObj(Elemento), RibbonControlHost)
            Dim Ribbon = If(Host Is Nothing, Nothing, Host.Ribbon)
            If Ribbon IsNot Nothing Then
                Dim Hospedado As Control = Host.Hospedado
                ' The hosted control is anchored at the ribbon's top right corner and added
                ' straight to the ribbon's own controls, 4 pixels from the top and right edges.
                ' C1Ribbon lays out a RibbonControlHost inside the group that contains it, not in
                ' a fixed corner of the ribbon.
                Hospedado.Anchor = AnchorStyles.Top Or AnchorStyles.Right
                Hospedado.Location = New Point(Ribbon.Width - Hospedado.Width - 4, 4)
                Ribbon.Controls.Add(Hospedado)
            End If
        End Sub

        Public Sub ClearAndDisposeTabs()
            For Each Elemento In Me
                Elemento.Dispose()
            Next
            Clear()
        End Sub
    End Class

    Public Class RibbonItem
        Public Property Name As String
        Public Property Text As String
        Public Property Tag As Object
        Public Property Visible As Boolean = True
        Public Property Enabled As Boolean = True
        Friend Parent As Object

        ''' <summary>The nearest container of type C, walking up from this item.</summary>
        Private Function fnc_Contenedor(Of C As Class)() As C
            Dim P As Object = Parent
            Do While P IsNot Nothing AndAlso Not TypeOf P Is C
                P = If(TypeOf P Is RibbonItem, CType(P, RibbonItem).Parent, Nothing)
            Loop
            Return CType(P, C)
        End Function

        Public ReadOnly Property Group As RibbonGroup
            Get
                Return fnc_Contenedor(Of RibbonGroup)()
            End Get
        End Property

        Public ReadOnly Property Tab As RibbonTab
            Get
                Return fnc_Contenedor(Of RibbonTab)()
            End Get
        End Property

        Friend ReadOnly Property Ribbon As C1Ribbon
            Get
                Return fnc_Contenedor(Of C1Ribbon)()
            End Get
        End Property

        Public Overridable Sub Dispose()
            Parent = Nothing
        End Sub
    End Class

    Public Class RibbonContextualTabGroup
        Inherits RibbonItem
        Public ReadOnly Tabs As New RibbonCollection(Of RibbonTab)(Me)
        Public Property Color As ContextualTabColor
        Public Property Font As Font
        Public Property Selected As Boolean
    End Class

    Public Class RibbonTab
        Inherits RibbonItem
        Public ReadOnly Groups As New RibbonCollection(Of RibbonGroup)(Me)
        Public Property Font As Font
        Public Event [Select] As EventHandler

        ''' <summary>Setting True makes this the ribbon's one selected tab and raises Select.</summary>
        Public Property Selected As Boolean
            Get
                Return Ribbon IsNot Nothing AndAlso Ribbon.TabSeleccionada Is Me
            End Get
            Set(ByVal value As Boolean)
                If Ribbon Is Nothing Then Exit Property
                If value Then
                    Ribbon.TabSeleccionada = Me
                    RaiseEvent [Select](Me, EventArgs.Empty)
                ElseIf Selected Then
                    Ribbon.TabSeleccionada = Nothing
                End If
            End Set
        End Property
    End Class

    Public Class RibbonGroup
        Inherits RibbonItem
        Public ReadOnly Items As New RibbonCollection(Of RibbonItem)(Me)
        Public Property HasLauncherButton As Boolean
        Public Property LauncherToolTip As String
        Public Event DialogLauncherClick As EventHandler
    End Class

    Public Class RibbonButton
        Inherits RibbonItem
        Public Property Description As String
        Public Property ToolTip As String
        Public Property SmallImage As Image
        Public Property LargeImage As Image
        Public Property ShortcutKeys As Keys
        Public Property ShortcutKeyDisplayString As String = ""
        Public Property OwnerDraw As Boolean
        Public Event Click As EventHandler
        Public Event DrawItem As EventHandler(Of DrawItemEventArgs)
        Public Event MeasureItem As EventHandler(Of MeasureItemEventArgs)
    End Class

    Public Class RibbonToggleButton
        Inherits RibbonButton
        Public Property Pressed As Boolean
    End Class

    Public Class RibbonSplitButton
        Inherits RibbonItem
        Public ReadOnly Items As New RibbonCollection(Of RibbonItem)(Me)
        Public Property Description As String
        Public Property ToolTip As String
        Public Property SmallImage As Image
        Public Property LargeImage As Image
        Public Property ShortcutKeys As Keys
        Public Event Click As EventHandler
        Public Event DropDown As EventHandler
    End Class

    Public Class RibbonMenu
        Inherits RibbonItem
        Public ReadOnly Items As New RibbonCollection(Of RibbonItem)(Me)
        Public Property Description As String
        Public Property ToolTip As String
        Public Property SmallImage As Image
        Public Property LargeImage As Image
        Public Event DropDown As EventHandler
    End Class

    Public Class RibbonToggleGroup
        Inherits RibbonItem
        Public ReadOnly Items As New RibbonCollection(Of RibbonItem)(Me)
        Public Property AllowAllButtonsUp As Boolean
    End Class

    Public Class RibbonSeparator
        Inherits RibbonItem
    End Class

    Public Class RibbonLabel
        Inherits RibbonItem
    End Class

    Public Class RibbonComboBox
        Inherits RibbonItem
        Public Property Description As String
        Public Property ToolTip As String
        Public Property SmallImage As Image
        Public Property LargeImage As Image
    End Class

    Public Class RibbonEditBox
        Inherits RibbonItem
        Public Property Description As String
        Public Property ToolTip As String
        Public Property SmallImage As Image
        Public Property LargeImage As Image
        Public Property TextAreaWidth As Integer
        Public Event KeyPress As KeyPressEventHandler
    End Class

    Public Class RibbonNumericBox
        Inherits RibbonItem
        Public Property Label As String
        Public Property ToolTip As String
        Public Property SmallImage As Image
        Public Property LargeImage As Image
    End Class

    Public Class RibbonColorPicker
        Inherits RibbonItem
        Public Property ToolTip As String
        Public Property SmallImage As Image
        Public Property LargeImage As Image
    End Class

    Public Class RibbonControlHost
        Inherits RibbonItem
        Friend ReadOnly Hospedado As Control

        Public Sub New(ByVal Control As Control)
            Hospedado = Control
        End Sub

        Public Overrides Sub Dispose()
            MyBase.Dispose()
            Hospedado.Dispose()
        End Sub
    End Class

    Public Class DrawItemEventArgs
        Inherits EventArgs
        Public ReadOnly Property Graphics As Graphics
        Public ReadOnly Property Bounds As Rectangle

        Public Sub New(ByVal Graphics As Graphics, ByVal Bounds As Rectangle)
            Me.Graphics = Graphics
            Me.Bounds = Bounds
        End Sub

        Public Sub DrawBackground()
            Graphics.FillRectangle(SystemBrushes.Menu, Bounds)
        End Sub
    End Class

    Public Class MeasureItemEventArgs
        Inherits EventArgs
        Public Property ItemWidth As Integer
        Public Property ItemHeight As Integer
    End Class

End Namespace
