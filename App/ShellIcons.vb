Imports System.Runtime.InteropServices

Public Module ShellIcons

    ''' <summary>
    ''' These values equal the LargeIconFlag (0) and SmallIconFlag (1) bits below, so GetShellIcon
    ''' adds them straight into the flags.
    ''' </summary>
    Public Enum IconSize As Integer

        Large = 0

        Small = 1

    End Enum


    <Flags()> _
    Private Enum ShellIconFlags As Integer

        DisplayNameFlag = &H200

        IconFlag = &H100

        LargeIconFlag = &H0

        SmallIconFlag = &H1

        SysIconIndexFlag = &H4000

        TypeNameFlag = &H400

        UseFileAttributesFlag = &H10

    End Enum

    ''' <summary>
    ''' Receives the result of SHGetFileInfo; only IconHandle is read.
    ''' </summary>
    Public Structure FileInfo
        Public IconHandle As IntPtr
        Public IconIndex As Integer
        Public Attributes As Integer
        <MarshalAs(UnmanagedType.LPStr)> Public DisplayName As String
        <MarshalAs(UnmanagedType.LPStr)> Public TypeName As String
        ''' <summary>
        ''' A VB structure cannot declare a parameterless constructor, so the unused argument only
        ''' gives callers a way to start with all fields empty.
        ''' </summary>
        Public Sub New(ByVal dummy As Boolean)
            IconHandle = IntPtr.Zero
            IconIndex = 0
            Attributes = 0
            DisplayName = Nothing
            TypeName = Nothing
        End Sub
    End Structure

    <DllImport("shell32", EntryPoint:="SHGetFileInfo", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Private Function SHGetFileInfo(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef pszPath As String, ByVal dwFileAttributes As Integer, ByRef psfi As FileInfo, ByVal cbFileInfo As Integer, ByVal uFlags As ShellIconFlags) As Integer

    End Function

    <DllImport("user32.dll", EntryPoint:="DestroyIcon")> _
    Private Function DestroyIcon(ByVal handle As IntPtr) As Boolean
    End Function

    Public Function GetShellIcon(ByVal path As String, ByVal size As IconSize, Optional ByVal savePath As String = "") As System.Drawing.Icon
        Try
            Dim info As FileInfo = New FileInfo(True)
            Dim cbFileInfo As Integer = Marshal.SizeOf(info)
            ' UseFileAttributesFlag makes the shell use the attributes argument instead of opening
            ' the file, so the path does not have to exist.
            Dim flags As ShellIconFlags = ShellIconFlags.IconFlag Or ShellIconFlags.UseFileAttributesFlag

            ' Neither size bit is in the flags yet, so the addition works like Or: IconFlag &H100
            ' plus UseFileAttributesFlag &H10 gives &H110, and Small makes it &H111.
            flags = flags + size
            SHGetFileInfo(path, 256, info, cbFileInfo, flags)
            ' The icon is cloned into one the managed object owns before the native handle is
            ' destroyed.
            Dim fileIcon = CType(System.Drawing.Icon.FromHandle(info.IconHandle).Clone(), System.Drawing.Icon)
            DestroyIcon(info.IconHandle)

            If (savePath <> Nothing) AndAlso (savePath <> "") Then
                Dim stream As IO.FileStream = New IO.FileStream(savePath, IO.FileMode.Create)
                fileIcon.Save(stream)
                stream.Close()
            End If

            Return fileIcon

        Catch
        End Try
        ' Any failure, including a failed save, returns Nothing.
        Return Nothing
    End Function
End Module
