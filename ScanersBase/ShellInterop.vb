' Declares the COM and native shapes needed to ask a shell link object for its target path.
Imports System.Runtime.InteropServices
Imports System.Text

Friend Module ShellInterop

#Region "COM Wrapper Interfaces"

    ''' <summary>
    ''' With ComImport the methods map to vtable slots in declaration order after the IUnknown ones,
    ''' so GetPath must stay first and any added method must follow the native order.
    ''' </summary>
    <ComImportAttribute()> _
    <InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)> _
    <GuidAttribute("000214EE-0000-0000-C000-000000000046")> _
    Public Interface IShellLinkA

        Sub GetPath( _
          <Out(), MarshalAs(UnmanagedType.LPStr)> ByVal pszFile As StringBuilder, _
          ByVal cchMaxPath As Integer, _
          <Out()> ByRef pfd As FileFindData, _
          ByVal fFlags As ResolveFlags)

    End Interface

#End Region

#Region "Structs"

    ''' <summary>
    ''' Bit values combined with Or, e.g. NoSearch Or NoTrack gives 48.
    ''' </summary>
    <Flags()> _
    Public Enum ResolveFlags
        NoUserInterface = 1
        NoSearch = 16
        NoTrack = 32
    End Enum

#End Region

#Region "Structs"

    ''' <summary>
    ''' Marshalled sequentially in declaration order, so reordering fields changes the native
    ''' layout. The ByValTStr fields are fixed inline buffers of 260 and 14 characters.
    ''' </summary>
    Public Structure FileFindData
        Private Const MAX_PATH As Integer = 260 'taken from windef.h
        Public Attributes As Integer
        Public CreationTime As System.Runtime.InteropServices.ComTypes.FILETIME
        Public LastAccessTime As System.Runtime.InteropServices.ComTypes.FILETIME
        Public LastWriteTime As System.Runtime.InteropServices.ComTypes.FILETIME
        ''' <summary>
        ''' The file size split into two 32-bit halves: the total equals SizeHigh times 4294967296
        ''' plus SizeLow read as unsigned.
        ''' </summary>
        Public SizeHigh As Integer
        Public SizeLow As Integer
        Public Reserved0 As Integer
        Public Reserved1 As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAX_PATH)> Public FileName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=14)> Public AlternateFileName As String
    End Structure

#End Region

End Module
