' Exposes the general fields of one SRCase to the view: its name, title, note and the four
' ConsiderR flags. Every value is read from and written to the case directly. Each edit is
' recorded with the undo service in one of two ways. Some setters call SetPropertyValue. Others
' compare the values themselves and call OnChanging with the property name, old value and new
' value before assigning. In both cases a change notification follows only when the value differs.
' IsSelected is view state held here; it starts as True and is never recorded for undo.
Imports StrikeRisk.BusinessObjects.Models
Imports StrikeRisk.Infrastructure
Imports StrikeRisk.Infrastructure.BaseClasses
Imports StrikeRisk.Resources
Imports StrikeRisk.Infrastructure.Services
Imports MonitoredUndo
Imports System.ComponentModel.DataAnnotations

Namespace ViewModels

    Public Class GeneralViewModel
        Inherits ViewModelBase
        Implements IGeneralViewModel, ISupportsUndo


        Private ReadOnly _SRCase As SRCase

        Private _IsSelected As Boolean = True


        Private ReadOnly _UndoService As IUndoService


#Region "Public Properties"
        ''' <summary>
        ''' The length limit is checked by the ValidateAsync call in the setter, which runs after
        ''' the new name is already stored on the case.
        ''' </summary>
        <StringLength(150)>
        Public Property CaseName As String Implements IGeneralViewModel.CaseName
            Get
                Return _SRCase.CaseName
            End Get
            Set(value As String)


                If SetPropertyValue(_SRCase.CaseName, value, Function() CaseName, _UndoService) Then
                    RaisePropertyChanged(Function() CaseName)

                    'Validate the case name
                    ValidateAsync()

                End If
            End Set
        End Property

        Public Property Title As String Implements IGeneralViewModel.Title
            Get
                Return _SRCase.Title
            End Get
            Set(value As String)
                If (_SRCase.Title <> value) Then
                    ' OnChanging must run before the case is written, so that it captures the old
                    ' Title. The name strings passed here and to RaisePropertyChanged must match
                    ' the property name, so renaming the property means editing both strings.
                    _UndoService.OnChanging(Me, "Title", _SRCase.Title, value)
                    _SRCase.Title = value
                    RaisePropertyChanged("Title")

                End If
            End Set
        End Property

        Public Property ConsiderR1 As Boolean Implements IGeneralViewModel.ConsiderR1
            Get
                Return _SRCase.ConsiderR1
            End Get
            Set(value As Boolean)
                If SetPropertyValue(_SRCase.ConsiderR1, value, Function() ConsiderR1, _UndoService) Then
                    RaisePropertyChanged(Function() ConsiderR1)
                End If
            End Set
        End Property

        Public Property ConsiderR2 As Boolean Implements IGeneralViewModel.ConsiderR2
            Get
                Return _SRCase.ConsiderR2
            End Get
            Set(value As Boolean)
                If (_SRCase.ConsiderR2 <> value) Then
                    _UndoService.OnChanging(Me, "ConsiderR2", _SRCase.ConsiderR2, value)
                    _SRCase.ConsiderR2 = value
                    RaisePropertyChanged("ConsiderR2")

                End If
            End Set
        End Property

        Public Property ConsiderR3 As Boolean Implements IGeneralViewModel.ConsiderR3
            Get
                Return _SRCase.ConsiderR3
            End Get
            Set(value As Boolean)
                If (_SRCase.ConsiderR3 <> value) Then
                    _UndoService.OnChanging(Me, "ConsiderR3", _SRCase.ConsiderR3, value)
                    _SRCase.ConsiderR3 = value
                    RaisePropertyChanged("ConsiderR3")

                End If
            End Set
        End Property

        Public Property ConsiderR4 As Boolean Implements IGeneralViewModel.ConsiderR4
            Get
                Return _SRCase.ConsiderR4
            End Get
            Set(value As Boolean)
                If (_SRCase.ConsiderR4 <> value) Then
                    _UndoService.OnChanging(Me, "ConsiderR4", _SRCase.ConsiderR4, value)
                    _SRCase.ConsiderR4 = value
                    RaisePropertyChanged("ConsiderR4")

                End If
            End Set
        End Property


        Public Property CaseNote As String Implements IGeneralViewModel.CaseNote
            Get
                Return _SRCase.CaseNote
            End Get
            Set(value As String)
                ' VB string <> treats Nothing and "" as equal, so changing a note from Nothing to
                ' "" records no undo step and raises nothing.
                If (_SRCase.CaseNote <> value) Then
                    _UndoService.OnChanging(Me, "CaseNote", _SRCase.CaseNote, value)
                    _SRCase.CaseNote = value
                    RaisePropertyChanged("CaseNote")

                End If
            End Set
        End Property


        Public Property IsSelected() As Boolean Implements IGeneralViewModel.IsSelected
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                ' Raising only on a real change stops repeated selection from sending redundant
                ' notifications.
                If (_IsSelected <> value) Then
                    _IsSelected = value

                    RaisePropertyChanged("IsSelected")
                End If
            End Set
        End Property


#End Region



        ''' <summary>
        ''' The case and the undo service are shared with the caller; this class keeps only
        ''' references to them.
        ''' </summary>
        Sub New(SRCase As SRCase, UndoService As IUndoService)

            _SRCase = SRCase
            _UndoService = UndoService

        End Sub

        ''' <summary>
        ''' Returns the undo service's token, so edits here share the same undo root as the
        ''' environment view model.
        ''' </summary>
        Public Function GetUndoRoot() As Object Implements ISupportsUndo.GetUndoRoot
            Return Me._UndoService.UndoToken
        End Function


    End Class

End Namespace
