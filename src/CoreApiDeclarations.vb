''' <summary>
''' Constants of the Windows API shared by the file and device calls.
''' </summary>
Friend Module CoreApiDeclarations

    Public Const FILE_SHARE_READ As Integer = &H1
    Public Const FILE_SHARE_WRITE As Integer = &H2
    Public Const OPEN_EXISTING As Integer = 3
    Public Const GENERIC_READ As Integer = &H80000000
    Public Const GENERIC_WRITE As Integer = &H40000000
    Public Const FILE_FLAG_OVERLAPPED As Integer = &H40000000
    Public Const INVALID_HANDLE_VALUE As Integer = -1
    Public Const WM_DEVICECHANGE As Integer = &H219

End Module
