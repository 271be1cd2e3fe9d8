' Stand-in for the Windows Script Host's WScript.Shell object, which needs COM and so is missing on
' Mono. CreateObject("WScript.Shell") makes this class through its ProgId. It holds only what the
' program calls: CreateShortcut(path).TargetPath, read from the .lnk file itself as the Shell Link
' format lays it out.

Imports System.Runtime.InteropServices

Namespace IWshRuntimeLibrary
<ProgId("WScript.Shell")>
Public Class WshShell
    Public Function CreateShortcut(ByVal path As String) As WshShortcut
        Return New WshShortcut(path)
    End Function
End Class

Public Class WshShortcut
    Private Const HeaderSize As Integer = &H4C
    Private Shared ReadOnly ShellLinkClsid As New Guid("00021401-0000-0000-C000-000000000046")
    Private ReadOnly _targetPath As String

    ''' <summary>
    ''' Reads the header's LinkFlags, skips the ID list when HasLinkTargetIDList is set, then takes
    ''' LinkInfo's LocalBasePath followed by its CommonPathSuffix. A file that is no shortcut throws.
    ''' </summary>
    Friend Sub New(ByVal path As String)
        Dim data As Byte() = IO.File.ReadAllBytes(path)
        If data.Length < HeaderSize OrElse BitConverter.ToInt32(data, 0) <> HeaderSize OrElse New Guid(data.Skip(4).Take(16).ToArray()) <> ShellLinkClsid Then
            Throw New IO.InvalidDataException(path & " is not a shortcut.")
        End If
        Dim linkFlags As Integer = BitConverter.ToInt32(data, 20)
        Dim linkInfo As Integer = HeaderSize
        If (linkFlags And 1) <> 0 Then
            linkInfo += 2 + BitConverter.ToUInt16(data, HeaderSize)
        End If
        _targetPath = ""
        ' HasLinkInfo, and in it VolumeIDAndLocalBasePath: the target lies in LocalBasePath.
        If (linkFlags And 2) <> 0 AndAlso (BitConverter.ToInt32(data, linkInfo + 8) And 1) <> 0 Then
            _targetPath = ReadAnsiString(data, linkInfo + BitConverter.ToInt32(data, linkInfo + 16)) &
                          ReadAnsiString(data, linkInfo + BitConverter.ToInt32(data, linkInfo + 24))
        End If
    End Sub

    Public ReadOnly Property TargetPath As String
        Get
            Return _targetPath
        End Get
    End Property

    Private Shared Function ReadAnsiString(ByVal data As Byte(), ByVal start As Integer) As String
        Dim finish As Integer = Array.IndexOf(data, CByte(0), start)
        Return System.Text.Encoding.Default.GetString(data, start, finish - start)
    End Function
End Class
End Namespace
