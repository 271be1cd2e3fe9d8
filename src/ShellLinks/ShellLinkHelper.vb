' Locates files through Windows shell objects: it reads the target of an existing shortcut, or
' asks Explorer to open a folder with a given item selected. GetShortcutTarget works late-bound
' through one cached WScript.Shell object. OpenFolderAndSelect takes a different route:
' CoCreateInstance creates a ShellLink object, the path is set on it and its ID list is handed to
' SHOpenFolderAndSelectItems. The ID list is then freed and the COM reference released, in that
' order. The structures and IShellLink mirror native layouts, so field order, sizes and method
' order must stay as they are.
Option Compare Text

Imports System.Runtime.InteropServices
Imports System.Text

Namespace ShellLinks
Module ShellLinkHelper

    Public Const MAX_PATH As Int32 = 260

    ''' <summary>
    ''' Held as Object, so each CoCreateInstance call converts the boxed Guid into its ByRef Guid
    ''' argument; the IID matches the Guid attribute on IShellLink.
    ''' </summary>
    Private CLSID_ShellLink As Object = New Guid("00021401-0000-0000-C000-000000000046")
    Private IID_IShellLink As Object = New Guid("000214F9-0000-0000-C000-000000000046")

    Public Declare Function SHOpenFolderAndSelectItems Lib "shell32.dll" (ByVal pidlFolder As IntPtr, ByVal cidl As UInt32, <[In](), MarshalAs(UnmanagedType.LPArray)> ByVal apidl() As IntPtr, ByVal dwFlags As UInt32) As Integer

    Public Declare Function CoCreateInstance Lib "ole32.dll" (<[In]()> ByRef rclsid As Guid, ByVal pUnkOuter As IntPtr, ByVal dwClsContext As ClassContext, <[In]()> ByRef riid As Guid, <Out()> ByRef ppv As IntPtr) As Integer

    Public Function GetShortcutTarget(ByVal path As Object) As String
        ' Static means the shell object is created on the first call and reused by every later
        ' call.
        Static shell As Object = CreateObject("WScript.Shell", "")
        Dim target As String = Nothing
        Try
            ' Called late-bound; it loads the shortcut at path into an in-memory object.
            Dim shortcut As Object = shell.CreateShortcut(path)
            target = CStr(shortcut.TargetPath)
            shortcut = Nothing
        Catch ex As Exception
            ' On any failure the message is shown and the function returns Nothing.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly)
        End Try
        Return target
    End Function

    ''' <summary>
    ''' Explorer opens the parent folder of path with that item selected. The shell link is only
    ''' an in-memory object used to turn the path into an ID list, and no .lnk file is written.
    ''' </summary>
    Public Sub OpenFolderAndSelect(ByVal path As Object)
        Dim pUnknown As IntPtr = IntPtr.Zero
        Dim hr As Integer = CoCreateInstance(CLSID_ShellLink, IntPtr.Zero, ClassContext.CLSCTX_INPROC_SERVER, IID_IShellLink, pUnknown)
        ' The runtime wrapper adds its own reference, so releasing pUnknown later does not
        ' invalidate link.
        Dim link As IShellLink = CType(Marshal.GetObjectForIUnknown(pUnknown), IShellLink)
        link.SetPath(CStr(path))
        Dim pidl As IntPtr = IntPtr.Zero
        ' The shell allocates this ID list with the COM task allocator, so FreeCoTaskMem is the
        ' matching free.
        link.GetIDList(pidl)
        ' With no child items, pidl names the item itself, and Explorer opens its parent with that
        ' item selected.
        SHOpenFolderAndSelectItems(pidl, 0, Nothing, 0)
        Marshal.FreeCoTaskMem(pidl)
        Marshal.Release(pUnknown)
    End Sub

    ''' <summary>
    ''' Flags combine bitwise: CLSCTX_INPROC is 1 Or 2 = 3, CLSCTX_SERVER is 1 Or 4 Or 16 = 21,
    ''' CLSCTX_ALL is 23.
    ''' </summary>
    Public Enum ClassContext As UInt32

        CLSCTX_INPROC_SERVER = &H1
        CLSCTX_INPROC_HANDLER = &H2
        CLSCTX_LOCAL_SERVER = &H4
        CLSCTX_REMOTE_SERVER = &H10

        CLSCTX_INPROC = CLSCTX_INPROC_SERVER Or CLSCTX_INPROC_HANDLER
        CLSCTX_SERVER = CLSCTX_INPROC_SERVER Or CLSCTX_LOCAL_SERVER Or CLSCTX_REMOTE_SERVER
        CLSCTX_ALL = CLSCTX_INPROC_SERVER Or CLSCTX_INPROC_HANDLER Or CLSCTX_LOCAL_SERVER Or CLSCTX_REMOTE_SERVER

    End Enum

    ''' <summary>
    ''' Two 32-bit halves of one 64-bit value, low half first as in the native FILETIME.
    ''' </summary>
    <Serializable(), StructLayout(LayoutKind.Sequential)> Public Structure FileTime
        Public LowDateTime As UInt32
        Public HighDateTime As UInt32
    End Structure

    ''' <summary>
    ''' Unicode layout, so each ByValTStr is a fixed inline UTF-16 buffer: 260 chars for FileName
    ''' and 14 for AlternateFileName.
    ''' </summary>
    <Serializable(), StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode), BestFitMapping(False)> Public Structure FindFileData
        Public FileAttributes As UInt32
        Public CreationTime As FileTime
        Public LastAccessTime As FileTime
        Public LastWriteTime As FileTime
        ''' <summary>
        ''' Full size is SizeHigh * 2^32 + SizeLow.
        ''' </summary>
        Public SizeHigh As UInt32
        Public SizeLow As UInt32
        Public Reserved0 As UInt32
        Public Reserved1 As UInt32

        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAX_PATH)> Public FileName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=14)> Public AlternateFileName As String
    End Structure

    ''' <summary>
    ''' Methods must stay in vtable order, because calls bind by slot and not by name.
    ''' </summary>
    <ComImport()> _
    <Guid("000214F9-0000-0000-C000-000000000046")> _
    <InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
    Public Interface IShellLink
        ''' <summary>
        ''' PreserveSig returns the HRESULT rather than throwing, and lpFile must hold at least cch
        ''' characters.
        ''' </summary>
        <PreserveSig()> Function GetPath(ByVal lpFile As StringBuilder, ByVal cch As Integer, <[In](), Out()> ByRef pfd As FindFileData, ByVal dwFlags As UInt32) As Integer
        <PreserveSig()> Function GetIDList(<Out()> ByRef ppidl As IntPtr) As Integer
        <PreserveSig()> Function SetIDList(<[In]()> ByRef pidl As IntPtr) As Integer
        <PreserveSig()> Function GetDescription(ByVal pszName As StringBuilder, ByVal cch As Integer) As Integer
        <PreserveSig()> Function SetDescription(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszFile As String) As Integer
        <PreserveSig()> Function GetWorkingDirectory(ByVal pszWorkingDir As StringBuilder, ByVal cch As Integer) As Integer
        <PreserveSig()> Function SetWorkingDirectory(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszDir As String) As Integer
        <PreserveSig()> Function GetArguments(ByVal pszArgs As StringBuilder, ByVal cch As Integer) As Integer
        <PreserveSig()> Function SetArguments(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszArgs As String) As Integer
        <PreserveSig()> Function GetHotkey(<Out()> ByRef pwHotkey As UInt16) As Integer
        <PreserveSig()> Function SetHotkey(ByVal wHotkey As UInt16) As Integer
        <PreserveSig()> Function GetShowCmd(<Out()> ByRef piShowCmd As Integer) As Integer
        <PreserveSig()> Function SetShowCmd(ByVal iShowCmd As Int32) As Integer
        <PreserveSig()> Function GetIconLocation(ByVal pszIconPath As StringBuilder, ByVal cch As Integer, <Out()> ByRef piIcon As Integer) As Integer
        <PreserveSig()> Function SetIconLocation(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszIconPath As String, ByVal iIcon As Integer) As Integer
        <PreserveSig()> Function SetRelativePath(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszPathRel As String, ByVal dwReserved As UInt32) As Integer
        <PreserveSig()> Function Resolve(ByVal hwnd As IntPtr, ByVal fFlags As UInt32) As Integer
        <PreserveSig()> Function SetPath(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszFile As String) As Integer
    End Interface

End Module
End Namespace
