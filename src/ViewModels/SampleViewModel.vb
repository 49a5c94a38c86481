' Splits a sample file path into its file name and folder for display, keeping the full path for
' opening. Example: "Samples\House.SRPX" gives FileName "House.SRPX" and DirectoryName "Samples".
Imports System.IO

Namespace ViewModels

    Public Class SampleViewModel
        Implements ISampleViewModel

        Private ReadOnly _FileName As String
        Private ReadOnly _DirectoryName As String
        Private ReadOnly _FullPath As String

        Sub New(sampleFile As String)

            Try
                ' The full path is stored first, so it holds the input even if a later Path call
                ' throws and leaves the other fields as Nothing.
                _FullPath = sampleFile
                _FileName = Path.GetFileName(sampleFile)
                _DirectoryName = Path.GetDirectoryName(sampleFile)
            Catch ex As Exception

            End Try

        End Sub

        Public ReadOnly Property FileName As String Implements ISampleViewModel.FileName
            Get
                Return _FileName
            End Get
        End Property

        Public ReadOnly Property DirectoryName As String Implements ISampleViewModel.DirectoryName
            Get
                Return _DirectoryName
            End Get
        End Property

        Public ReadOnly Property FullPath As String Implements ISampleViewModel.FullPath
            Get
                Return _FullPath
            End Get
        End Property

    End Class

End Namespace
