Imports System.IO
Imports System.Reflection
Imports System.Xml.Serialization

Namespace Global.StrikeRisk.BusinessObjects.Serialization

    ''' <summary>
    ''' Writes one type to an XML file and reads a file back into an object the caller already
    ''' holds: the file is read into a new object whose serialized properties are then copied
    ''' across. Lists are moved item by item, so the holder's own collection gives each item its
    ''' parent.
    ''' </summary>
    Public MustInherit Class XmlFileSerializer(Of T As New)

        ''' <summary>
        ''' Returns False when the object cannot be written, for example when the folder is
        ''' missing or read-only.
        ''' </summary>
        Protected Function WriteFile(ByVal source As T, ByVal path As String) As Boolean
            Try
                Dim _serializer As New XmlSerializer(GetType(T))
                Using _writer As New StreamWriter(path)
                    _serializer.Serialize(_writer, source)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Throws when the file is missing or does not hold a T, leaving the target unchanged.
        ''' </summary>
        Protected Sub ReadFile(ByVal target As T, ByVal path As String)
            Dim _loaded As T
            Using _reader As New StreamReader(path)
                _loaded = CType(New XmlSerializer(GetType(T)).Deserialize(_reader), T)
            End Using
            For Each _property As PropertyInfo In GetType(T).GetProperties()
                Dim _value As Object = _property.GetValue(_loaded)
                Dim _targetList As IList = TryCast(_property.GetValue(target), IList)
                If _targetList IsNot Nothing AndAlso _value IsNot Nothing Then
                    Dim _items As New ArrayList(CType(_value, IList))
                    CType(_value, IList).Clear()
                    _targetList.Clear()
                    For Each _item As Object In _items
                        _targetList.Add(_item)
                    Next
                ElseIf _property.CanWrite AndAlso _property.GetSetMethod() IsNot Nothing Then
                    _property.SetValue(target, _value)
                End If
            Next
        End Sub

    End Class

End Namespace
