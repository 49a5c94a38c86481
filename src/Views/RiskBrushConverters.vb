Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports StrikeRisk.Modules.Core.ValueConverters

Namespace Global.StrikeRisk.Views

    ''' <summary>
    ''' Colours a cell of the details table through CellHighlighterConverter, whose answer (a colour
    ''' or a colour name) is turned into the brush a Background takes. Bound to the cell itself, its
    ''' row item and its column, so the colour is worked out again when either changes.
    ''' </summary>
    Public Class CellBrushConverter
        Implements IMultiValueConverter

        Private ReadOnly _CellHighlighterConverter As New CellHighlighterConverter()

        Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
            Return ToBrush(_CellHighlighterConverter.Convert(values(0), GetType(Brush), parameter, culture))
        End Function

        Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            Throw New NotSupportedException()
        End Function

        ''' <summary>
        ''' A Color or a colour name ("Red", "#FFFF0000") as a brush; Nothing when it is neither.
        ''' </summary>
        Friend Shared Function ToBrush(colour As Object) As Brush
            Try
                If TypeOf colour Is Color Then Return New SolidColorBrush(CType(colour, Color))
                If TypeOf colour Is String AndAlso CStr(colour) <> "" Then Return CType(New BrushConverter().ConvertFromInvariantString(CStr(colour)), Brush)
            Catch ex As Exception
            End Try
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' Colours a summary risk from (risk, tolerable risk, excessive colour, tolerable colour, zero
    ''' colour): zero gets the zero colour, a risk up to the tolerable one the tolerable colour, a
    ''' higher risk the excessive colour.
    ''' </summary>
    Public Class RiskBrushConverter
        Implements IMultiValueConverter

        Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
            If Not IsNumeric(values(0)) OrElse Not IsNumeric(values(1)) Then Return Nothing
            If CDbl(values(0)) = 0 Then Return CellBrushConverter.ToBrush(values(4))
            If CDbl(values(0)) <= CDbl(values(1)) Then Return CellBrushConverter.ToBrush(values(3))
            Return CellBrushConverter.ToBrush(values(2))
        End Function

        Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            Throw New NotSupportedException()
        End Function

    End Class

End Namespace
