Imports System.Reflection
Imports Eto.Forms

Namespace App.Controls
''' <summary>
''' The editors' display settings, with their defaults; settable in code.
''' </summary>
Public NotInheritable Class FontSettings
    ''' <summary>
    ''' Three text sizes: neutral, one point bigger, one point smaller. The editors name them
    ''' differently; names of the same size share one value.
    ''' </summary>
    Public Enum EditorMode
        Neutral = 0
        Plus1 = 1
        Minus1 = 2
        Small = Neutral
        Medium = Plus1
        Large = Minus1
        StartGr = Neutral
        Gross = Plus1
        Klein = Minus1
        Normal = Neutral
        Bigger = Plus1
        Smaller = Minus1
    End Enum

    Public Enum EditorState
        Example1
        Example2
        Example3
    End Enum

    ''' <summary>
    ''' Whether the shortcuts 6 and 7 insert their alternate texts.
    ''' </summary>
    Public Shared Property UseAlternateGlyphs As Boolean = False

    ''' <summary>
    ''' Whether the palette is put on the clipboard in its one-line form.
    ''' </summary>
    Public Shared Property IsCompact As Boolean = False

    ''' <summary>
    ''' Whether the formula writer's menu bar shows the SDI Window menu.
    ''' </summary>
    Public Shared Property ShowWindowMenu As Boolean = True

    Public Shared Function IsWpf() As Boolean
        Return Eto.Platform.Instance.IsWpf
    End Function
End Class

''' <summary>
''' Opens an address with the desktop's launcher.
''' </summary>
Public NotInheritable Class HelpLauncher
    Public Shared Sub Open(url As String)
        Application.Instance.Open(url)
    End Sub
End Class

Public NotInheritable Class Defaults
    Public Enum Colors
        Black
        Red
        Green
        Blue
        White
    End Enum
End Class
End Namespace

Namespace App
''' <summary>
''' The program's version, description, copyright and developers, read from its assembly.
''' </summary>
Public NotInheritable Class AppInfo
    Private Shared ReadOnly Assembly As Assembly = GetType(AppInfo).Assembly

    Public Shared ReadOnly Property Version As String =
        Assembly.GetCustomAttribute(Of AssemblyInformationalVersionAttribute)()?.InformationalVersion
    Public Shared ReadOnly Property Description As String =
        Assembly.GetCustomAttribute(Of AssemblyDescriptionAttribute)()?.Description
    Public Shared ReadOnly Property Copyright As String =
        Assembly.GetCustomAttribute(Of AssemblyCopyrightAttribute)()?.Copyright

    Public Shared Function Developers() As String()
        Return New String() {Assembly.GetCustomAttribute(Of AssemblyCompanyAttribute)()?.Company}
    End Function
End Class
End Namespace

Namespace LogicPaletStd
Public NotInheritable Class OSInfo
    Public Enum EnumDistribution
        Fedora
        Mint
        Ubuntu
        Zorin
        Arch
        OpenSuSE
        Other
    End Enum

    Public Shared ReadOnly Property IsLinux As Boolean
        Get
            Return OperatingSystem.IsLinux()
        End Get
    End Property

    ''' <summary>
    ''' Read from the ID line of /etc/os-release.
    ''' </summary>
    Public Shared ReadOnly Property LinuxDistribution As EnumDistribution
        Get
            Dim id As String = String.Empty
            Try
                For Each line In IO.File.ReadAllLines("/etc/os-release")
                    If line.StartsWith("ID=") Then id = line.Substring(3).Trim(""""c).ToLowerInvariant()
                Next
            Catch ex As IO.IOException
            End Try
            Select Case True
                Case id = "fedora" : Return EnumDistribution.Fedora
                Case id = "linuxmint" : Return EnumDistribution.Mint
                Case id = "ubuntu" : Return EnumDistribution.Ubuntu
                Case id = "zorin" : Return EnumDistribution.Zorin
                Case id = "arch" : Return EnumDistribution.Arch
                Case id.StartsWith("opensuse") : Return EnumDistribution.OpenSuSE
                Case Else : Return EnumDistribution.Other
            End Select
        End Get
    End Property
End Class
End Namespace
