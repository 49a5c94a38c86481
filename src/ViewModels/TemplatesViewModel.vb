' Exposes a command that starts a new project from a template name by passing the command
' parameter to the core view model's TryNewProject. The command can always execute.
' TemplateViewModel has no members beyond an empty constructor.
Option Strict On
Option Explicit On
Imports Prism.Commands
Imports StrikeRisk.Modules.Core.ViewModels
Imports StrikeRisk.Modules.Core.Interfaces

Namespace ViewModels

    Public Class TemplatesViewModel
        Implements ITemplatesViewModel

#Region "Properties"

        Private ReadOnly _CoreViewModel As ICoreViewModel

#End Region

#Region "Constructor"

        Public Sub New(CoreViewModel As ICoreViewModel)

            'Sets the local variable
            _CoreViewModel = CoreViewModel

        End Sub

#End Region

#Region "Overridden Properties"

        Public ReadOnly Property NewProjectCommand As System.Windows.Input.ICommand Implements ITemplatesViewModel.NewProjectCommand
            Get
                Return _NewProjectCommand
            End Get
        End Property
        ''' <summary>
        ''' Built in a field initializer, which runs before the constructor body. _CoreViewModel is
        ''' read only when the command executes.
        ''' </summary>
        Private ReadOnly _NewProjectCommand As DelegateCommand(Of String) = New DelegateCommand(Of String)(AddressOf NewProjectCommandDelegate, AddressOf CanNewProjectCommandDelegate)

#End Region

#Region "Methods"

        Private Sub NewProjectCommandDelegate(Template As String)
            ' The template string is passed on unchanged, including Nothing when the command has
            ' no parameter.
            _CoreViewModel.TryNewProject(Template)
        End Sub

        Private Function CanNewProjectCommandDelegate() As Boolean
            Return True
        End Function

#End Region

    End Class

    Public Class TemplateViewModel
        Implements ITemplateViewModel

#Region "Properties"

#End Region

#Region "Constructor"

        Public Sub New()

        End Sub

#End Region

#Region "Overridden Properties"

#End Region

#Region "Methods"

#End Region

    End Class

End Namespace
