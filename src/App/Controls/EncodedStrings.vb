Namespace App.Controls
''' <summary>
''' The program's own strings and resources are hidden. Each member answers the placeholder
''' "hidden:" followed by its own name: distinct, non-empty and usable as an absolute address.
''' </summary>
Public NotInheritable Class EncodedStrings
    ''' <summary>
    ''' Each member is a Shared ReadOnly auto-property whose initializer runs once, when the class
    ''' is first used; only a Shared constructor could assign it afterwards. Being typed As Object,
    ''' the value must be converted before use as text, as TxtChan and CaretSelChg do with CStr.
    ''' </summary>
    Public Shared ReadOnly Property DecodeString001 As Object = "hidden:DecodeString001"
    Public Shared ReadOnly Property DecodeString002 As Object = "hidden:DecodeString002"
    Public Shared ReadOnly Property DecodeString003 As Object = "hidden:DecodeString003"
    Public Shared ReadOnly Property DecodeString004 As Object = "hidden:DecodeString004"
    ''' <summary>
    ''' Read by EditorTextArea.CaretSelChg, which passes it as text to MvvcBindings.InvokeNativeSub.
    ''' </summary>
    Public Shared ReadOnly Property DecodeString005 As Object = "hidden:DecodeString005"
    Public Shared ReadOnly Property DecodeString006 As Object = "hidden:DecodeString006"
    Public Shared ReadOnly Property DecodeString007 As Object = "hidden:DecodeString007"
    Public Shared ReadOnly Property DecodeString008 As Object = "hidden:DecodeString008"
    Public Shared ReadOnly Property DecodeString009 As Object = "hidden:DecodeString009"
    ''' <summary>
    ''' The numbering jumps from 009 to 034 and skips values further on; no shown code builds a
    ''' member name from its number.
    ''' </summary>
    Public Shared ReadOnly Property DecodeString034 As Object = "hidden:DecodeString034"
    Public Shared ReadOnly Property DecodeString035 As Object = "hidden:DecodeString035"
    Public Shared ReadOnly Property DecodeString038 As Object = "hidden:DecodeString038"
    Public Shared ReadOnly Property DecodeString039 As Object = "hidden:DecodeString039"
    Public Shared ReadOnly Property DecodeString044 As Object = "hidden:DecodeString044"
    Public Shared ReadOnly Property DecodeString045 As Object = "hidden:DecodeString045"
    Public Shared ReadOnly Property DecodeString046 As Object = "hidden:DecodeString046"
    Public Shared ReadOnly Property DecodeString047 As Object = "hidden:DecodeString047"
    Public Shared ReadOnly Property DecodeString048 As Object = "hidden:DecodeString048"
    Public Shared ReadOnly Property DecodeString049 As Object = "hidden:DecodeString049"
    Public Shared ReadOnly Property DecodeString055 As Object = "hidden:DecodeString055"
    Public Shared ReadOnly Property DecodeString056 As Object = "hidden:DecodeString056"
    Public Shared ReadOnly Property DecodeString057 As Object = "hidden:DecodeString057"
    Public Shared ReadOnly Property DecodeString066 As Object = "hidden:DecodeString066"
    Public Shared ReadOnly Property DecodeString067 As Object = "hidden:DecodeString067"
    Public Shared ReadOnly Property DecodeString068 As Object = "hidden:DecodeString068"
    Public Shared ReadOnly Property DecodeString069 As Object = "hidden:DecodeString069"
    Public Shared ReadOnly Property DecodeString070 As Object = "hidden:DecodeString070"
    Public Shared ReadOnly Property DecodeString071 As Object = "hidden:DecodeString071"
    Public Shared ReadOnly Property DecodeString072 As Object = "hidden:DecodeString072"
    Public Shared ReadOnly Property DecodeString073 As Object = "hidden:DecodeString073"
    Public Shared ReadOnly Property DecodeString074 As Object = "hidden:DecodeString074"
    Public Shared ReadOnly Property DecodeString075 As Object = "hidden:DecodeString075"
    Public Shared ReadOnly Property DecodeString076 As Object = "hidden:DecodeString076"
    Public Shared ReadOnly Property DecodeString077 As Object = "hidden:DecodeString077"
    Public Shared ReadOnly Property DecodeString078 As Object = "hidden:DecodeString078"
    Public Shared ReadOnly Property DecodeString079 As Object = "hidden:DecodeString079"
    Public Shared ReadOnly Property DecodeString080 As Object = "hidden:DecodeString080"
    Public Shared ReadOnly Property DecodeString081 As Object = "hidden:DecodeString081"
    Public Shared ReadOnly Property DecodeString082 As Object = "hidden:DecodeString082"
    Public Shared ReadOnly Property DecodeString083 As Object = "hidden:DecodeString083"
    Public Shared ReadOnly Property DecodeString084 As Object = "hidden:DecodeString084"
    Public Shared ReadOnly Property DecodeString085 As Object = "hidden:DecodeString085"
    ''' <summary>
    ''' Read by EditorTextArea.TxtChan, which passes it as text to MvvcBindings.InvokeNativeSub.
    ''' </summary>
    Public Shared ReadOnly Property DecodeString086 As Object = "hidden:DecodeString086"
    Public Shared ReadOnly Property DecodeString087 As Object = "hidden:DecodeString087"
    Public Shared ReadOnly Property DecodeString088 As Object = "hidden:DecodeString088"
    Public Shared ReadOnly Property DecodeString089 As Object = "hidden:DecodeString089"
    Public Shared ReadOnly Property DecodeString090 As Object = "hidden:DecodeString090"
    Public Shared ReadOnly Property DecodeString091 As Object = "hidden:DecodeString091"
    Public Shared ReadOnly Property DecodeString092 As Object = "hidden:DecodeString092"
    Public Shared ReadOnly Property DecodeString093 As Object = "hidden:DecodeString093"
    Public Shared ReadOnly Property DecodeString094 As Object = "hidden:DecodeString094"
    Public Shared ReadOnly Property DecodeString095 As Object = "hidden:DecodeString095"
    Public Shared ReadOnly Property DecodeString096 As Object = "hidden:DecodeString096"
    Public Shared ReadOnly Property DecodeString097 As Object = "hidden:DecodeString097"
    Public Shared ReadOnly Property DecodeString098 As Object = "hidden:DecodeString098"
    Public Shared ReadOnly Property DecodeString099 As Object = "hidden:DecodeString099"
    Public Shared ReadOnly Property DecodeString100 As Object = "hidden:DecodeString100"
    Public Shared ReadOnly Property DecodeString101 As Object = "hidden:DecodeString101"
    Public Shared ReadOnly Property DecodeString102 As Object = "hidden:DecodeString102"
    Public Shared ReadOnly Property DecodeString103 As Object = "hidden:DecodeString103"
    Public Shared ReadOnly Property DecodeString104 As Object = "hidden:DecodeString104"
    Public Shared ReadOnly Property DecodeString105 As Object = "hidden:DecodeString105"
    Public Shared ReadOnly Property DecodeString106 As Object = "hidden:DecodeString106"
    Public Shared ReadOnly Property DecodeString107 As Object = "hidden:DecodeString107"
    Public Shared ReadOnly Property DecodeString108 As Object = "hidden:DecodeString108"
    Public Shared ReadOnly Property DecodeString109 As Object = "hidden:DecodeString109"
    Public Shared ReadOnly Property DecodeString143 As Object = "hidden:DecodeString143"
    Public Shared ReadOnly Property DecodeString161 As Object = "hidden:DecodeString161"
    Public Shared ReadOnly Property DecodeString162 As Object = "hidden:DecodeString162"
    Public Shared ReadOnly Property DecodeString233 As Object = "hidden:DecodeString233"
    Public Shared ReadOnly Property DecodeString234 As Object = "hidden:DecodeString234"
    ''' <summary>
    ''' The DecodeText members follow their own numbering, separate from DecodeString, so
    ''' DecodeText066 and DecodeString066 are different members with different values.
    ''' </summary>
    Public Shared ReadOnly Property DecodeText022 As Object = "hidden:DecodeText022"
    Public Shared ReadOnly Property DecodeText023 As Object = "hidden:DecodeText023"
    Public Shared ReadOnly Property DecodeText024 As Object = "hidden:DecodeText024"
    Public Shared ReadOnly Property DecodeText025 As Object = "hidden:DecodeText025"
    Public Shared ReadOnly Property DecodeText026 As Object = "hidden:DecodeText026"
    Public Shared ReadOnly Property DecodeText027 As Object = "hidden:DecodeText027"
    Public Shared ReadOnly Property DecodeText066 As Object = "hidden:DecodeText066"
    Public Shared ReadOnly Property DecodeText078 As Object = "hidden:DecodeText078"
    Public Shared ReadOnly Property DecodeText079 As Object = "hidden:DecodeText079"
    Public Shared ReadOnly Property DecodeText080 As Object = "hidden:DecodeText080"
    Public Shared ReadOnly Property DecodeText081 As Object = "hidden:DecodeText081"
    Public Shared ReadOnly Property DecodeText082 As Object = "hidden:DecodeText082"
    Public Shared ReadOnly Property DecodeText083 As Object = "hidden:DecodeText083"
    Public Shared ReadOnly Property DecodeText084 As Object = "hidden:DecodeText084"
    Public Shared ReadOnly Property DecodeText085 As Object = "hidden:DecodeText085"
    Public Shared ReadOnly Property DecodeText086 As Object = "hidden:DecodeText086"
    Public Shared ReadOnly Property DecodeText178 As Object = "hidden:DecodeText178"
    Public Shared ReadOnly Property DecodeText179 As Object = "hidden:DecodeText179"
    Public Shared ReadOnly Property DecodeText180 As Object = "hidden:DecodeText180"
    Public Shared ReadOnly Property DecodeText181 As Object = "hidden:DecodeText181"
    Public Shared ReadOnly Property DecodeText182 As Object = "hidden:DecodeText182"
    Public Shared ReadOnly Property DecodeText183 As Object = "hidden:DecodeText183"
    Public Shared ReadOnly Property DecodeText217 As Object = "hidden:DecodeText217"
    Public Shared ReadOnly Property DecodeText218 As Object = "hidden:DecodeText218"
    Public Shared ReadOnly Property DecodeText219 As Object = "hidden:DecodeText219"
    Public Shared ReadOnly Property DecodeText220 As Object = "hidden:DecodeText220"
End Class

''' <summary>
''' The texts that the Ctrl+Shift+digit and Ctrl+Shift+F9…F16 shortcuts insert, hidden like
''' EncodedStrings: each answers "hidden:" followed by its own name.
''' </summary>
Public NotInheritable Class KeyCommands
    ''' <summary>
    ''' Each command is a Shared function rather than a property and is typed As Object like the
    ''' EncodedStrings members; callers need a conversion to use the result as a String. The culture
    ''' argument is optional and defaults to Nothing.
    ''' </summary>
    Public Shared Function Command1(Optional culture As Object = Nothing) As Object
        Return "hidden:Command1"
    End Function
    Public Shared Function Command2(Optional culture As Object = Nothing) As Object
        Return "hidden:Command2"
    End Function
    Public Shared Function Command3(Optional culture As Object = Nothing) As Object
        Return "hidden:Command3"
    End Function
    Public Shared Function Command4(Optional culture As Object = Nothing) As Object
        Return "hidden:Command4"
    End Function
    Public Shared Function Command5(Optional culture As Object = Nothing) As Object
        Return "hidden:Command5"
    End Function
    Public Shared Function Command6(Optional culture As Object = Nothing) As Object
        Return "hidden:Command6"
    End Function
    ''' <summary>
    ''' FontSettings.UseAlternateGlyphs decides whether shortcut 6 inserts this text or Command6's.
    ''' </summary>
    Public Shared Function Command6Alternate(Optional culture As Object = Nothing) As Object
        Return "hidden:Command6Alternate"
    End Function
    Public Shared Function Command7(Optional culture As Object = Nothing) As Object
        Return "hidden:Command7"
    End Function
    ''' <summary>
    ''' FontSettings.UseAlternateGlyphs decides whether shortcut 7 inserts this text or Command7's.
    ''' </summary>
    Public Shared Function Command7Alternate(Optional culture As Object = Nothing) As Object
        Return "hidden:Command7Alternate"
    End Function
    ''' <summary>
    ''' Command8 has no alternate; only commands 6 and 7 have one.
    ''' </summary>
    Public Shared Function Command8(Optional culture As Object = Nothing) As Object
        Return "hidden:Command8"
    End Function
End Class
End Namespace
