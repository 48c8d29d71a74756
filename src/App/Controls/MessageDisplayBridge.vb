' Shows an Eto message box whenever FileDialogService raises MessageDisplayRequested and writes
' the user's answer back onto the same event object. The handler translates the request's button
' and icon enums to Eto's, falling back to defaults for unknown values. The handler is attached in
' the shared constructor, which runs once, on the first use of the class, such as a call to
' EnsureInitialized. On GTK, the sizes of every ViewForm ancestor window and of the request's
' parent window container are captured before the dialog and restored after it. Two distribution
' checks adjust the text: one prepends a line break to the message, the other appends a decoded
' suffix to the title.
Imports LogicPaletStd

Namespace App.Controls
    Public NotInheritable Class MessageDisplayBridge

        ''' <summary>
        ''' Runs once per process before any shared member is first used, so the handler is attached
        ''' at most once.
        ''' </summary>
        Shared Sub New()
            AddHandler FileDialogService.MessageDisplayRequested, AddressOf OnInternalMessageDisplayRequested
        End Sub

        ''' <summary>
        ''' Has no body; calling it forces the shared constructor to run and attach the handler,
        ''' which is what MvvcBindings' shared constructor relies on.
        ''' </summary>
        Public Shared Sub EnsureInitialized()
        End Sub

        Private Shared Sub OnInternalMessageDisplayRequested(sender As Object,
                                                             e As FileDialogService)

            ' Stays Nothing off GTK; it is only read inside the later GTK branch, so both branches
            ' must keep the same platform check.
            Dim bounds As Dictionary(Of DialogParent, Tuple(Of Integer, Integer)) = Nothing
            If Eto.Platform.Detect.IsGtk Then
                Dim iUIControlBaseInternal As DialogParent = Nothing
                Dim uiControl As ViewForm = Nothing
                bounds = New Dictionary(Of DialogParent, Tuple(Of Integer, Integer))
                For Each uiControl In ViewForm.AllInstances()
                    ' Forms sharing an ancestor give a duplicate key, which Dictionary.Add throws
                    ' on and the empty Catch swallows, so the first recorded size for that
                    ' ancestor is kept.
                    iUIControlBaseInternal = uiControl.___View_Get_Ancestor()
                    Try
                        If iUIControlBaseInternal IsNot Nothing Then
                            bounds.Add(iUIControlBaseInternal,
                                       New Tuple(Of Integer, Integer)(iUIControlBaseInternal._UIC_Get_Window_Size_W,
                                                                      iUIControlBaseInternal._UIC_Get_Window_Size_H))
                        End If
                    Catch
                    End Try
                Next

            End If

            Dim btns As Eto.Forms.MessageBoxButtons

            ' Any unrecognised button mode falls back to a single OK button.
            Select Case e.Buttons

                Case FileDialogMode.Ok
                    btns = Eto.Forms.MessageBoxButtons.OK
                Case FileDialogMode.OkCancel
                    btns = Eto.Forms.MessageBoxButtons.OKCancel
                Case FileDialogMode.YesNo
                    btns = Eto.Forms.MessageBoxButtons.YesNo
                Case FileDialogMode.YesNoCancel
                    btns = Eto.Forms.MessageBoxButtons.YesNoCancel
                Case Else
                    btns = Eto.Forms.MessageBoxButtons.OK

            End Select

            Dim icon As Eto.Forms.MessageBoxType

            ' Any unrecognised type falls back to the Information icon.
            Select Case e.MessageBoxType

                Case FileFilterKind.Error
                    icon = Eto.Forms.MessageBoxType.Error
                Case FileFilterKind.Information
                    icon = Eto.Forms.MessageBoxType.Information
                Case FileFilterKind.Question
                    icon = Eto.Forms.MessageBoxType.Question
                Case FileFilterKind.Warning
                    icon = Eto.Forms.MessageBoxType.Warning
                Case Else
                    icon = Eto.Forms.MessageBoxType.Information

            End Select

            Dim parentControl As Eto.Forms.Control

            ' CType throws when ParentControl is not an Eto control; the dialog is then shown with
            ' no parent instead of failing.
            Try
                parentControl = CType(e.ParentControl, Eto.Forms.Control)
            Catch ex As Exception
                parentControl = Nothing
            End Try

            ' Both stay Nothing when the request has no parent window container, and every ?. call
            ' on it below then does nothing.
            Dim w As Integer? = e.ParentWindowContainer?._UIC_Get_Window_Size_W
            Dim h As Integer? = e.ParentWindowContainer?._UIC_Get_Window_Size_H

            ' The width and height saved just above are used after the dialog to put this window
            ' back to its earlier size on GTK.
            e.ParentWindowContainer?._UIC_Resize_Window_Silent()

            Dim message As String = e.MessageBoxText
            Dim title As String = e.MessageBoxTitle

            ' Only on GTK Linux where HasGtk3AutoSize is true, e.g. Ubuntu or Mint, does the
            ' message get a leading line break.
            If HasGtk3AutoSize() Then message = Environment.NewLine + message
            ' On GTK Linux for OpenSuSE and for unlisted distributions, a decoded suffix is
            ' appended to the title.
            If NeedsTitleSuffix() Then title &= CStr(EncodedStrings.DecodeString101())

            ' Modal call: execution waits here until the user closes the dialog, so the resize and
            ' result mapping below happen afterwards.
            Dim result As Eto.Forms.DialogResult =
                Eto.Forms.MessageBox.Show(parentControl,
                                          message,
                                          title,
                                          btns,
                                          icon,
                                          Eto.Forms.MessageBoxDefaultButton.Default)

            ' Restores the request's parent window first, then every ancestor recorded in bounds,
            ' to the sizes captured before the dialog.
            If Eto.Platform.Detect.IsGtk Then
                e.ParentWindowContainer?._UIC_Resize_Window_Child(w.Value, h.Value)
                For Each kvp As KeyValuePair(Of DialogParent, Tuple(Of Integer, Integer)) In bounds
                    kvp.Key._UIC_Resize_Window_Child(kvp.Value.Item1, kvp.Value.Item2)
                Next
            End If

            ' The answer travels back on e itself; any Eto result not listed here becomes Cancel.
            Select Case result
                Case Eto.Forms.DialogResult.Abort
                    e.MessageBoxResult = DialogOutcome.Abort
                Case Eto.Forms.DialogResult.Cancel
                    e.MessageBoxResult = DialogOutcome.Cancel
                Case Eto.Forms.DialogResult.Ignore
                    e.MessageBoxResult = DialogOutcome.Ignore
                Case Eto.Forms.DialogResult.No
                    e.MessageBoxResult = DialogOutcome.No
                Case Eto.Forms.DialogResult.None
                    e.MessageBoxResult = DialogOutcome.None
                Case Eto.Forms.DialogResult.Ok
                    e.MessageBoxResult = DialogOutcome.Ok
                Case Eto.Forms.DialogResult.Retry
                    e.MessageBoxResult = DialogOutcome.Retry
                Case Eto.Forms.DialogResult.Yes
                    e.MessageBoxResult = DialogOutcome.Yes
                Case Else
                    e.MessageBoxResult = DialogOutcome.Cancel
            End Select

        End Sub

        ''' <summary>
        ''' True on GTK Linux for Mint, Ubuntu and any unlisted distribution; false for Fedora,
        ''' Zorin, Arch and OpenSuSE, and always false off GTK or off Linux.
        ''' </summary>
        Private Shared Function HasGtk3AutoSize() As Boolean

            If Eto.Platform.Detect.IsGtk Then

                If OSInfo.IsLinux Then

                    Select Case OSInfo.LinuxDistribution

                        Case OSInfo.EnumDistribution.Fedora
                            Return False
                        Case OSInfo.EnumDistribution.Mint
                            Return True
                        Case OSInfo.EnumDistribution.Ubuntu
                            Return True
                        Case OSInfo.EnumDistribution.Zorin
                            Return False
                        Case OSInfo.EnumDistribution.Arch
                            Return False
                        Case OSInfo.EnumDistribution.OpenSuSE
                            Return False
                        Case Else
                            Return True

                    End Select

                Else

                    Return False

                End If

            End If

            Return False

        End Function

        ''' <summary>
        ''' True on GTK Linux only for OpenSuSE and unlisted distributions; false everywhere else,
        ''' including off GTK or off Linux.
        ''' </summary>
        Friend Shared Function NeedsTitleSuffix() As Boolean

            If Eto.Platform.Detect.IsGtk Then

                If OSInfo.IsLinux Then

                    Select Case OSInfo.LinuxDistribution

                        Case OSInfo.EnumDistribution.Fedora
                            Return False
                        Case OSInfo.EnumDistribution.Mint
                            Return False
                        Case OSInfo.EnumDistribution.Ubuntu
                            Return False
                        Case OSInfo.EnumDistribution.Zorin
                            Return False
                        Case OSInfo.EnumDistribution.Arch
                            Return False
                        Case OSInfo.EnumDistribution.OpenSuSE
                            Return True
                        Case Else
                            Return True

                    End Select

                Else

                    Return False

                End If

            End If

            Return False

        End Function

    End Class
End Namespace
