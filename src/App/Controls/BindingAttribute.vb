' Marks fields whose type MvvcBindings.Initialize records as the declaring view's bound type.
#If Eto Then
Namespace App.Controls
    <AttributeUsage(AttributeTargets.Field)>
    Public Class BindingAttribute
        Inherits Attribute
    End Class
End Namespace
#End If
