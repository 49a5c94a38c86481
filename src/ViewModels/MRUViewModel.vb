' Holds one most-recently-used file path and exposes it as a full path, a bare file name and its
' containing directory, all computed once in the constructor and read-only afterwards.
Namespace ViewModels

    Public Class MRUViewModel
        Implements IMRUViewModel

#Region " Fields "

        Private ReadOnly _FileName As String

        Private ReadOnly _DirectoryName As String

        Private ReadOnly _FullPath As String

#End Region

#Region " Constructors "

        Public Sub New(MRU As String)
            Try

                ' Assigned first, so FullPath is kept even if splitting below throws and the name
                ' parts stay Nothing.
                _FullPath = MRU
                ' For example, C:\Docs\a.txt gives a.txt here and C:\Docs below.
                _FileName = IO.Path.GetFileName(MRU)
                _DirectoryName = IO.Path.GetDirectoryName(MRU)
            Catch ex As Exception

            End Try


        End Sub

#End Region

#Region " Properties "

        Public ReadOnly Property FileName As String Implements IMRUViewModel.FileName
            Get
                Return _FileName

            End Get
        End Property

        Public ReadOnly Property DirectoryName As String Implements IMRUViewModel.DirectoryName
            Get
                Return _DirectoryName

            End Get
        End Property

        Public ReadOnly Property FullPath As String Implements IMRUViewModel.FullPath
            Get
                Return _FullPath
            End Get
        End Property

#End Region

    End Class

End Namespace
