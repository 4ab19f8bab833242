' Base for models that notify bindings of property changes: setters call SetValue, which stores
' the value and raises PropertyChanged only when it differs from the old one.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Namespace Models

    Public MustInherit Class ObservableObject
        Implements INotifyPropertyChanged
        ''' <summary>
        ''' A Nothing field skips the comparison, so storing Nothing over Nothing still raises the
        ''' event.
        ''' </summary>
        Public Sub SetValue(Of TValue)(ByRef field As TValue, newValue As TValue, <CallerMemberName> Optional propertyName As String = "")
            If field IsNot Nothing Then

                If field.Equals(newValue) Then
                    Return
                End If
            End If
            field = newValue
            OnPropertyChanged(propertyName)
        End Sub

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Public Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
