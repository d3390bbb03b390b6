'' <summary>
'' Clse de selección de un icono dentro de un fichero de iconos
'' </summary>
Public Class cl_Iconos
    Implements IDisposable

    ''' <summary>
    ''' This instance's icon file; the nested classes are handed it when they read their headers.
    ''' </summary>
    Protected icoStream As IO.MemoryStream

    Private icoCabecera As iconCabecera
    Private icons As New ArrayList

    '' CabaCera de los ficheros ICO
    Private Class iconCabecera
        Public Reservado As Short
        Public Tipo As Short
        Public nIconos As Short

        Public Sub New(ByVal icoStream As IO.MemoryStream)
            ' Reads the 6 byte ICO header (reserved, type, image count) from the start of the
            ' stream.
            Dim reader As New IO.BinaryReader(icoStream)     '' Inicia el objeto binario
            reader.BaseStream.Position = 0
            Reservado = reader.ReadInt16
            Tipo = reader.ReadInt16
            nIconos = reader.ReadInt16
        End Sub
    End Class

    '' Cada uno de los iconos del fichero, y que están definidos por cabeceras
    Private Class iconEntry
        Public Width As Byte '' 16x16 o 32x32
        Public Height As Byte
        Public nColores As Byte
        Public Reservado As Byte
        Public Planes As Short
        Public BitxPixel As Short
        Public nBytes As Integer
        Public ImageOffset As Integer

        Public Sub New(ByVal Index As Integer, ByVal icoStream As IO.MemoryStream)
            ' Reads one 16 byte directory entry at the current position, so entries must be built
            ' in file order straight after the header; Index is not used.
            Dim reader As New IO.BinaryReader(icoStream)
            Width = reader.ReadByte
            Height = reader.ReadByte
            nColores = reader.ReadByte
            Reservado = reader.ReadByte
            Planes = reader.ReadInt16
            BitxPixel = reader.ReadInt16
            nBytes = reader.ReadInt32
            ImageOffset = reader.ReadInt32
        End Sub
    End Class
#Region " Propiedades y Métodos"
    ''' <summary>
    ''' Tipos de iconos. Opcional, se puede cambiar
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum TipoIcono
        Size32
        Size16
    End Enum
    ''' <summary>
    ''' Recupera el array de tamaños contenidos en el fichero de iconos
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function fnc_TamasIco() As ArrayList
        Dim Iconos As iconEntry
        Dim Sizes As New ArrayList

        For Each Iconos In icons
            Dim s As New Size(Iconos.Width, Iconos.Height)
            Sizes.Add(s)
        Next
        Return Sizes
    End Function
    ''' <summary>
    ''' Crea el icono con el Index especificado...
    ''' </summary>
    ''' <param name="index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function fnc_CreaIcono(ByVal index As Integer) As Icon
        Dim writer As IO.BinaryWriter
        Dim Bytes() As Byte
        Dim entry As iconEntry = icons(index)
        Dim iconStream As IO.MemoryStream
        Dim OneImageIcon As Short = 1
        ' 22 = 6 byte header + one 16 byte entry, so the image data starts right after the single
        ' entry written below.
        Dim HeaderSize As Integer = 22

        ReDim Bytes(entry.nBytes)           '' Asigna el tamaño del icono original, DWORD
        iconStream = New IO.MemoryStream()  '' Crea un nuevo stream
        writer = New IO.BinaryWriter(iconStream)

        With writer
            .Write(icoCabecera.Reservado)
            .Write(icoCabecera.Tipo)
            .Write(OneImageIcon)
            .Write(entry.Width)
            .Write(entry.Height)
            .Write(entry.nColores)
            .Write(entry.Reservado)
            .Write(entry.Planes)
            .Write(entry.BitxPixel)
            .Write(entry.nBytes)
            .Write(HeaderSize)

            ' Moves the shared stream position to this image's data.
            icoStream.Seek(entry.ImageOffset, IO.SeekOrigin.Begin)
            icoStream.Read(Bytes, 0, entry.nBytes)
            .Write(Bytes)
            .Flush()
        End With

        ' Rewinds so the Icon constructor reads the new single-image file from its header.
        iconStream.Seek(0, IO.SeekOrigin.Begin)
        Dim retIcon As New Icon(iconStream, entry.Width, entry.Height)
        writer.Close()

        Return retIcon

    End Function
    ''' <summary>
    ''' Busca el icono de acuerdo al tamaño seleccionado, está preparado para
    ''' Resoluciones de 16 y 32x32
    ''' </summary>
    ''' <param name="Tipo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function fnc_BuscaIcono(ByVal Tipo As TipoIcono) As Icon
        Dim Index As Integer
        Dim ValorIndice As Integer
        Dim Tamanos As ArrayList = fnc_TamasIco()

        ValorIndice = 0     ''Valor inicial para las resoluciones
        Index = 0

        ' The last matching entry wins; if none matches, entry 0 is used, and with no entries at
        ' all icons(0) throws.
        For Each s As Size In Tamanos
            If Tipo = TipoIcono.Size32 Then
                If (s.Width = 32) And (s.Height = 32) Then
                    ValorIndice = Index
                End If
            Else
                If (s.Width = 16) And (s.Height = 16) Then
                    ValorIndice = Index
                End If
            End If
            Index += 1
        Next
        Return fnc_CreaIcono(ValorIndice)
    End Function
    ''' <summary>
    ''' Busca el icono dentro del fichero
    ''' </summary>
    ''' <param name="Tipo"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property EncuentraIcono(ByVal Tipo As TipoIcono) As Icon
        Get
            Return fnc_BuscaIcono(Tipo)
        End Get
    End Property
#End Region
#Region "Configuración (constructor, destructor y manejadores de memoria)"
    ' Constructor de la clase necesario para la conversión
    Public Sub New(ByVal ms As IO.MemoryStream)
        icoStream = ms
        icoStream.Position = 0
        icoCabecera = New iconCabecera(icoStream)
        ' Reads nIconos entries in sequence; a count of zero or less leaves the list empty.
        For f As Integer = 1 To icoCabecera.nIconos
            icons.Add(New iconEntry(f - 1, icoStream))
        Next
    End Sub
    'Destructor de clase para su correcto desecho
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Private Disposed As Boolean = False        ''' Rastrea si Dispose ha sido llamado
    Private handle As Runtime.InteropServices.SafeHandle = New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)

    Public Sub Dispose(ByVal Disposing As Boolean)
        ' Chequra si ha sido invocado con anterioridad
        If Me.Disposed Then Exit Sub
        ' Si desechando = true, libera todos los recursos manejados por la clase
        If Disposing Then
            handle.Dispose()
            icoStream.Close()
            icoStream.Dispose()
            icons.Clear()
        End If
        Me.Disposed = True
    End Sub

#End Region

End Class
