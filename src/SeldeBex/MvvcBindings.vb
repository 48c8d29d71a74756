' Keeps a map from ViewForm subclasses to the type of their BindingAttribute field, uses it to
' show views, and relays native calls to whatever handles two shared events. The shared
' constructor wires MessageDisplayBridge and InputDialog and subscribes to
' EventRaiser.ShowViewRequested. Initialize must fill the map before lookups return anything. When
' a request's sender is a Type, every view bound to that type is shown through the generic
' ViewForm.ShowOfType. InvokeNativeFunctionAsync expects a handler to clear slot 0 and fill the
' list in slot 1, polling until then or until the timeout.
#If Eto OrElse WPF Then

Imports System.Reflection
Imports LogicPaletStd
Imports App.Controls

Namespace SeldeBex
    Public NotInheritable Class MvvcBindings

        Public Shared Event InvocationOfNativeSubRequested As EventHandler(Of Object())
        Public Shared Event InvocationOfNativeFunctionRequested As EventHandler(Of Object())

        ''' <summary>
        ''' Key is a ViewForm subclass; value is the type of its field tagged with BindingAttribute.
        ''' </summary>
        Private Shared bindings As New Dictionary(Of Type, Type)

        Shared Sub New()
            MessageDisplayBridge.EnsureInitialized()
            InputDialog.EmptyHook()
            AddHandler EventRaiser.ShowViewRequested,
                Sub(sender As Object, e As EventArgs)
                    If sender Is Nothing Then
                        Throw New ArgumentNullException(CStr(EncodedStrings.DecodeString009()))
                    End If

                    If TypeOf sender Is Type Then
                        For Each vmType As Type In GetBoundViewTypes(DirectCast(sender, Type))
                            DisplayViewFromVMType(vmType)
                        Next
                    ElseIf TypeOf sender Is EventRaiser Then
                        DirectCast(sender, EventRaiser).ParentControl?.ShowForm()
                    End If
                End Sub
        End Sub

        Public Shared Sub Initialize()

            ' A non-empty map means the scan already ran; if the scan found no bindings, it runs
            ' again on every call.
            If bindings.Count > 0 Then
                Return
            End If

            Dim baseType As Type = GetType(ViewForm)
            Dim wpfTypes As Type() = baseType.Assembly.GetTypes
            Dim fields As FieldInfo()

            For Each wpfType In wpfTypes

                If wpfType.IsSubclassOf(baseType) Then

                    fields = wpfType.GetFields

                    For Each field In fields
                        ' GetFields without flags returns only public fields. The DeclaringType
                        ' check skips inherited tagged fields, so each one counts only for the
                        ' class that declares it.
                        If (Attribute.GetCustomAttribute(field, GetType(BindingAttribute)) IsNot Nothing) And (field.DeclaringType Is wpfType) Then
                            Try
                                ' A second tagged field in the same view throws on the duplicate
                                ' key and is ignored, so the first one found wins.
                                bindings.Add(wpfType, field.FieldType)
                            Catch ex As Exception

                            End Try
                        End If
                    Next

                End If

            Next

        End Sub

        Public Shared Function GetBoundViewType(vmType As Type) As Type

            Dim foundViewType As Type = Nothing
            bindings.TryGetValue(vmType, foundViewType)
            Return foundViewType

        End Function

        ''' <summary>
        ''' Reverse lookup over all entries, since several views may bind the same type; returns an
        ''' empty list when none match.
        ''' </summary>
        Public Shared Function GetBoundViewTypes(targetviewType As Type) As List(Of Type)

            If targetviewType Is Nothing Then Throw New NullReferenceException

            Dim output As New List(Of Type)

            For Each valuePair In bindings
                If valuePair.Value Is targetviewType Then
                    output.Add(valuePair.Key)
                End If
            Next

            Return output

        End Function

        Private Shared Sub DisplayViewFromVMType(vmtype As Type)

            Dim baseType As Type = GetType(ViewForm)
            If Not (vmtype = baseType) AndAlso Not vmtype.IsSubclassOf(baseType) Then
                Throw New InvalidOperationException(CStr(EncodedStrings.DecodeString100()))
            End If
            ' Takes the method name from a delegate to a closed instance, then finds the open
            ' generic method on ViewForm by that name and closes it over vmtype.
            Dim methodName As String = New Action(AddressOf ViewForm.ShowOfType(Of ViewForm)).Method.Name
            Dim methodInfo As MethodInfo = baseType.GetMethod(methodName)
            Dim callMethodInfo As MethodInfo = methodInfo.MakeGenericMethod(vmtype)

            callMethodInfo.Invoke(Nothing, Nothing)

        End Sub

        Public Shared Sub InvokeNativeSub(sender As Object, methodname As String, ParamArray param As Object())

            ' Holds param.Length + 1 elements: the name in slot 0 and the arguments after it, e.g.
            ' two arguments a and b give {name, a, b}.
            Dim p As Object() = New Object(param.Length) {}
            p(0) = methodname

            For n As Integer = 1 To param.Length

                p(n) = param(n - 1)

            Next

            RaiseEvent InvocationOfNativeSubRequested(sender, p)

        End Sub

        Public Shared Async Function InvokeNativeFunctionAsync(sender As Object, methodname As String, millisecondTimeout As Integer, ParamArray param As Object()) As Task(Of List(Of Object))

            ' Slot 0 holds the name, slot 1 the result list, and the arguments start at slot 2;
            ' two arguments give a four-element array.
            Dim p As Object() = New Object(param.Length + 1) {}

            p(0) = methodname
            p(1) = New List(Of Object)

            For n As Integer = 2 To param.Length + 1

                p(n) = param(n - 2)

            Next

            RaiseEvent InvocationOfNativeFunctionRequested(sender, p)

            Dim n1 As Integer = 0
            Dim singleTimeout = 100

            ' Polls every 100 ms until a handler sets p(0) to Nothing; with a 1000 ms timeout it
            ' waits at most 11 delays (n1 from 0 to 10), about 1.1 s.
            While Not (p(0) Is Nothing) AndAlso n1 * singleTimeout <= millisecondTimeout

                Await Task.Delay(singleTimeout)
                n1 += 1

            End While

            ' Returns Nothing on timeout, or if a handler replaced slot 1 with something other
            ' than a List(Of Object).
            If (p(0) Is Nothing) AndAlso TypeOf p(1) Is List(Of Object) Then
                Return DirectCast(p(1), List(Of Object))
            End If

            Return Nothing

        End Function

    End Class
End Namespace
#End If
