' Helpers that read and write an object's property by name through TypeDescriptor, and that search
' a control's children for UIC elements. Property lookups ignore case. FindControl looks only at
' direct children, while HasUICDescendant recurses through every level.
Imports System.ComponentModel
Imports UICustomizer.UI.Interfaces
Imports System.Windows.Forms
Imports System.Reflection


Friend Class Utilities

    ''' <summary>
    ''' Returns True only when a value was actually assigned. A value whose type fits is assigned
    ''' directly; otherwise the property type's TypeConverter is used, for example the string "12"
    ''' for an Integer property. Assigning Nothing still returns False. A missing property, or an
    ''' exception from the setter or converter, also gives False.
    ''' </summary>
    Public Shared Function SetProperty(ByVal obj As Object, ByVal propertyName As String, ByVal propValue As Object) As Boolean

        Dim setProp As Boolean = False
        Dim prop As PropertyDescriptor = TypeDescriptor.GetProperties(obj).Find(propertyName, True)


        If prop IsNot Nothing Then

            Dim converter As TypeConverter = TypeDescriptor.GetConverter(prop.PropertyType)

            Try
                If propValue Is Nothing Then
                    prop.SetValue(obj, propValue)

                ElseIf prop.PropertyType.IsAssignableFrom(propValue.GetType) Then
                    prop.SetValue(obj, propValue)
                    setProp = True
                ElseIf converter.CanConvertFrom(propValue.GetType) Then
                    prop.SetValue(obj, converter.ConvertFrom(propValue))
                    setProp = True
                End If
            Catch ex As Exception

            End Try
        End If

        Return setProp

    End Function

    Public Shared Function GetProperty(ByVal obj As Object, ByVal propertyName As String) As Object
        ' Returns Nothing both for a missing property and for a property whose value is Nothing.
        Dim prop As PropertyDescriptor = TypeDescriptor.GetProperties(obj).Find(propertyName, True)

        If prop IsNot Nothing Then
            Return prop.GetValue(obj)
        End If

        Return Nothing
    End Function


    ''' <summary>
    ''' A child whose Name matches the key wins. Otherwise the first direct child implementing
    ''' IUICElement whose SearchKey matches, ignoring case, is returned. Grandchildren are not
    ''' searched.
    ''' </summary>
    Public Shared Function FindControl(ByVal key As String, ByVal parent As Control) As Control
        If String.IsNullOrEmpty(key) Then
            Return Nothing
        End If

        If parent.Controls.ContainsKey(key) Then
            Return parent.Controls.Item(key)
        End If

        For Each childControl As Control In parent.Controls
            If TypeOf childControl Is IUICElement _
              AndAlso CType(childControl, IUICElement).SearchKey.ToLower = key.ToLower Then
                Return childControl

            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Depth-first search that returns True at the first IUICElement found among the descendants.
    ''' The control passed in is not itself tested.
    ''' </summary>
    Public Shared Function HasUICDescendant(ByVal c As Control) As Boolean

        For Each childControl As Control In c.Controls

            If TypeOf childControl Is IUICElement Then
                Return True

            End If

            If HasUICDescendant(childControl) Then
                Return True
            End If

        Next

        Return False

    End Function

End Class
