''' <summary>
''' The kernel32 calls that open and close a device. Handles travel as Integer.
''' </summary>
Friend Module FileIOApiDeclarations

    Public Structure SECURITY_ATTRIBUTES
        Dim nLength As Integer
        Dim lpSecurityDescriptor As Integer
        Dim bInheritHandle As Integer
    End Structure

    Public Declare Auto Function CreateFile Lib "kernel32.dll" (<MarshalAs(UnmanagedType.LPTStr)> ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByRef lpSecurityAttributes As SECURITY_ATTRIBUTES, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As Integer

    Public Declare Function CloseHandle Lib "kernel32.dll" (ByVal hObject As Integer) As Boolean

End Module
