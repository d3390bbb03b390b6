' Stand-in for ComponentOne's C1.C1Zip, which cannot be had here: only the members that
' FormsWELTEVAN calls. The work is handed on to System.IO.Compression's ZipArchive.
Imports System.IO
Imports System.IO.Compression

Namespace C1.C1Zip

    Public Class C1ZipFile
        Private mArchivo As ZipArchive

        Public Sub Open(ByVal Ruta As String)
            mArchivo = New ZipArchive(File.OpenRead(Ruta), ZipArchiveMode.Read)
        End Sub

        Public ReadOnly Property Entries As C1ZipEntryCollection
            Get
                Return New C1ZipEntryCollection(mArchivo)
            End Get
        End Property

        Public Sub Close()
            mArchivo.Dispose()
        End Sub
    End Class

    Public Class C1ZipEntryCollection
        Private ReadOnly mArchivo As ZipArchive

        Friend Sub New(ByVal Archivo As ZipArchive)
            mArchivo = Archivo
        End Sub

        Public Function Contains(ByVal Nombre As String) As Boolean
            Return mArchivo.GetEntry(Nombre) IsNot Nothing
        End Function

        Default Public ReadOnly Property Item(ByVal Nombre As String) As C1ZipEntry
            Get
                Return New C1ZipEntry(mArchivo.GetEntry(Nombre))
            End Get
        End Property
    End Class

    Public Class C1ZipEntry
        Private ReadOnly mEntrada As ZipArchiveEntry

        Friend Sub New(ByVal Entrada As ZipArchiveEntry)
            mEntrada = Entrada
        End Sub

        Public Function OpenReader() As Stream
            Return mEntrada.Open()
        End Function
    End Class

End Namespace
