' Pairs a WPF ControlTemplate with a CardValue and provides a collection type to hold such pairs.
Imports System.Collections.ObjectModel
Imports System.Windows.Controls
Namespace Models
Public NotInheritable Class CardTemplate
    Public Property Template As ControlTemplate
    Public Property Value As CardValue
End Class

Public NotInheritable Class CardTemplateCollection
    Inherits Collection(Of CardTemplate)
End Class
End Namespace
