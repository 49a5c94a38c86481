' Backs a popup dialog where the user edits three inputs, np, nt and tp, and sees the derived
' value LX recalculated whenever any of them changes. When the popup action assigns the host
' window, the window is restyled as a fixed-size tool window. OK and Cancel both close the window,
' but only OK clears the Cancel flag, so the caller reads Cancel after closing to decide whether
' to take the edited values. Reset restores the values passed to the constructor. LossIndex, fixed
' at construction, selects which LX formula applies.
Imports System.ComponentModel
Imports StrikeRisk.Infrastructure.InteractionRequests
Imports Prism.Commands
Imports System.Windows.Input
Imports Prism.Interactivity.InteractionRequest
Imports System.Windows

Namespace ViewModels

    Public Class CalculatorViewModel
        Inherits Notification
        Implements IPopupWindowActionAware
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' 24 × 365, used to turn the tp hours into a fraction of a year.
        ''' </summary>
        Private Const SR_LOSS_HOURS_IN_YEAR As Integer = 8760

        'Readonly properties 
        Private ReadOnly _OKCommand As Object
        Private ReadOnly _CancelCommand As Object
        Private ReadOnly _ResetCommand As Object
        Private _np As Integer
        Private _nt As Integer
        Private _tp As Double
        Private ReadOnly _Currentnp As Integer
        Private ReadOnly _Currentnt As Integer
        Private ReadOnly _Currenttp As Double
        ''' <summary>
        ''' Starts True so that closing the window by any route other than OK reports a cancel.
        ''' </summary>
        Private _Cancel As Boolean = True
        Private ReadOnly _LossIndex As Integer

        'Properties 
        Public Property HostNotification As Notification Implements IPopupWindowActionAware.HostNotification

        Public Property HostWindow As Window Implements IPopupWindowActionAware.HostWindow
            Get
                Return _HostWindow
            End Get
            Set(ByVal value As Window)
                ' The value must not be Nothing, because the styling below dereferences it.
                _HostWindow = value
                With _HostWindow
                    .ResizeMode = ResizeMode.NoResize
                    .ShowInTaskbar = False
                    .WindowStyle = WindowStyle.ToolWindow
                End With
            End Set
        End Property
        Dim _HostWindow As Window

        'Constructor 
        Public Sub New(Currentnp As Integer, Currentnt As Integer, Currenttp As Double, LossIndex As Integer)

            'Construct commands 
            _OKCommand = New DelegateCommand(AddressOf OKCommandDelegate)
            _CancelCommand = New DelegateCommand(AddressOf CancelCommandDelegate)
            _ResetCommand = New DelegateCommand(AddressOf ResetCommandDelegate)
            _LossIndex = LossIndex

            'Set defaults 
            _Currentnp = Currentnp
            _Currentnt = Currentnt
            _Currenttp = Currenttp

            ' Assigned through the properties rather than the fields, so change notifications for
            ' each input and LX are raised.
            np = _Currentnp
            nt = _Currentnt
            tp = _Currenttp

        End Sub

        'Commands 
        Public Sub CancelCommandDelegate()
            If HostWindow IsNot Nothing Then
                HostWindow.Close()
            End If
        End Sub
        Public Sub OKCommandDelegate()
            ' The flag is cleared before closing, so anything that reacts to the close already
            ' sees Cancel as False.
            _Cancel = False
            If HostWindow IsNot Nothing Then
                HostWindow.Close()
            End If
        End Sub
        Public Sub ResetCommandDelegate()
            ' Each assignment raises notifications, so the bound inputs and LX all refresh.
            np = _Currentnp
            nt = _Currentnt
            tp = _Currenttp
        End Sub

        Public ReadOnly Property OkCommand As ICommand
            Get
                Return _OKCommand
            End Get
        End Property

        Public ReadOnly Property CancelCommand As ICommand
            Get
                Return _CancelCommand
            End Get
        End Property

        Public ReadOnly Property ResetCommand As ICommand
            Get
                Return _ResetCommand
            End Get
        End Property

        Public Property np() As Integer
            Get
                Return _np
            End Get
            Set(ByVal value As Integer)
                _np = value
                RaisePropertyChanged("np")
                ' LX depends on every input, so each setter also announces LX.
                RaisePropertyChanged("LX")
            End Set
        End Property

        Public Property nt() As Integer
            Get
                Return _nt
            End Get
            Set(ByVal value As Integer)
                _nt = value
                RaisePropertyChanged("nt")
                RaisePropertyChanged("LX")
            End Set
        End Property

        Public Property tp As Double
            Get
                Return _tp
            End Get
            Set(ByVal value As Double)
                _tp = value
                RaisePropertyChanged("tp")
                RaisePropertyChanged("LX")
            End Set
        End Property

        Public ReadOnly Property LX As Double
            Get
                Try
                    ' VB "/" is floating-point division even on integers. For loss indices 0 to 4,
                    ' np=10, nt=100 and tp=876 give 0.1 × 0.1 = 0.01. Any other index uses np/nt
                    ' alone and gives 0.1. An nt of zero or below returns 0 instead of dividing.
                    Select Case LossIndex
                        Case 0 To 4
                            If nt > 0 Then
                                Return (np / nt) * (tp / SR_LOSS_HOURS_IN_YEAR)
                            End If
                            Return 0.0
                        Case Else
                            If nt > 0 Then
                                Return (np / nt)
                            End If
                            Return 0.0
                    End Select
                Catch ex As Exception
                    Return 0.0
                End Try
            End Get
        End Property

        'Property changed notification 
        Private Sub RaisePropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public ReadOnly Property Cancel As Boolean
            Get
                Return _Cancel
            End Get
        End Property

        Public ReadOnly Property LossIndex As Integer
            Get
                Return _LossIndex
            End Get
        End Property

    End Class

End Namespace
