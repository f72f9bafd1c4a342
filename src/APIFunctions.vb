''' <summary>
''' Powers the machine off through Win32 calls declared here. ShutDownPC first has GrantPrivilege
''' enable the shutdown privilege on the current process token, then asks ExitWindowsEx to power
''' off. The privilege has to be enabled before ExitWindowsEx is called. If the call fails,
''' GetErrorMessage fetches the system text for the Win32 error through FormatMessage, and
''' ShutDownPC shows it in a message box.
''' </summary>
Friend Module APIFunctions
    Private Const EWX_POWEROFF As Integer = &H8 'Shuts down the system and turns off the power.
    Private Const EWX_FORCEIFHUNG As Integer = &H10

    'Token Access Rights
    Private Const TOKEN_ADJUST_PRIVILEGES As Integer = (&H20)
    Private Const TOKEN_QUERY As Integer = (&H8)
    Private Const SE_SHUTDOWN_NAME = "SeShutdownPrivilege"
    Private Const SE_PRIVILEGE_ENABLED As Integer = &H2

    Private Declare Function ExitWindowsEx Lib "user32.dll" (ByVal uFlags As Integer, ByVal dwReserved As Integer) As Integer
    Private Declare Function GetCurrentProcess Lib "kernel32.dll" () As Integer
    Private Declare Function OpenProcessToken Lib "advapi32.dll" (ByVal ProcessHandle As IntPtr, ByVal DesiredAccess As Integer, ByRef TokenHandle As Integer) As Integer
    Private Declare Function LookupPrivilegeValue Lib "advapi32.dll" Alias "LookupPrivilegeValueA" (ByVal lpSystemName As String, ByVal lpName As String, ByRef lpLuid As Long) As Integer

    ''' <summary>
    ''' Two 32-bit halves of a 64-bit value, used as the LUID target by the second
    ''' LookupPrivilegeValue overload.
    ''' </summary>
    Private Structure LARGE_INTEGER
        Dim lowpart As Integer
        Dim highpart As Integer
    End Structure

    Public Structure LUID
        Dim UsedPart As Integer
        Dim IgnoredForNowHigh32BitPart As Integer
    End Structure

    Public Structure LUID_AND_ATTRIBUTES
        Dim pLuid As Long
        Dim Attributes As Integer
    End Structure

    ''' <summary>
    ''' Mirrors the Win32 layout for exactly one privilege: a count, then a single LUID and its
    ''' attributes inline in place of an array.
    ''' </summary>
    Public Structure TOKEN_PRIVILEGES
        Dim PrivilegeCount As Integer
        Dim TheLuid As LUID
        Dim Attributes As Integer
    End Structure

    Public Declare Function AdjustTokenPrivileges Lib "advapi32" (ByVal TokenHandle As Integer, ByVal DisableAllPrivileges As Integer, ByRef NewState As TOKEN_PRIVILEGES, ByVal BufferLength As Integer, ByRef PreviousState As TOKEN_PRIVILEGES, ByRef ReturnLength As Integer) As Integer
    Private Const ERROR_SUCCESS As Integer = 0
    Private Declare Function GetLastError Lib "kernel32.dll" () As Integer
    Private Declare Function CloseHandle Lib "kernel32.dll" (ByVal hObject As Integer) As Integer
    Private Const ANYSIZE_ARRAY = 1
    Private Const FORMAT_MESSAGE_ALLOCATE_BUFFER As Integer = &H100
    Private Const FORMAT_MESSAGE_FROM_SYSTEM As Integer = &H1000
    Private Const FORMAT_MESSAGE_IGNORE_INSERTS As Integer = &H200
    Private Const LANG_ENGLISH As Integer = &H9

    Private Declare Function FormatMessage Lib "kernel32.dll" Alias "FormatMessageA" (ByVal dwFlags As Integer, ByVal lpSource As Integer, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByVal lpBuffer As String, ByVal nSize As Integer, ByRef Arguments As Integer) As Integer

    Private Declare Function LookupPrivilegeValue Lib "advapi32.dll" Alias "LookupPrivilegeValueA" (ByVal lpSystemName As String, ByVal lpName As String, ByRef lpLuid As LARGE_INTEGER) As Integer
    ''' <summary>
    ''' Buffer length in characters, used both to size the string and as FormatMessage's nSize.
    ''' </summary>
    Private API_ERROR_MAX As Integer = 255
    Private Const SHTDN_REASON_FLAG_PLANNED As Integer = &H80000000

    ''' <summary>
    ''' Returns 0 on every path, so callers learn of a failure only through the message box.
    ''' </summary>
    Function ShutDownPC()
        Dim ret As Integer

        GrantPrivilege(SE_SHUTDOWN_NAME)

        ' The flags combine to &H10 Or &H8 = &H18: power off, and force applications that stop
        ' responding to end. The second argument carries the planned reason flag.
        ret = ExitWindowsEx(EWX_FORCEIFHUNG Or EWX_POWEROFF, SHTDN_REASON_FLAG_PLANNED)

        ' A zero return means failure. The runtime keeps the error that ExitWindowsEx left (a
        ' Declare sets SetLastError), where a later call of its own could overwrite GetLastError.
        If (ret = 0) Then
            MsgBox("ExitWindowsEx - " & GetErrorMessage(Runtime.InteropServices.Marshal.GetLastWin32Error), vbCritical)
        End If
        Return 0
    End Function


    ''' <summary>
    ''' Enables the named privilege on the current process token and returns 0 on every path.
    ''' </summary>
    Function GrantPrivilege(ByVal PrivilegeName As String) As Integer
        Dim hProcess, hToken As Long
        Dim tp, tpPrev As TOKEN_PRIVILEGES
        Dim bufferNeeded As Long

        hProcess = GetCurrentProcess()

        ' Requests &H20 Or &H8 = &H28, enough to change and read the token's privileges.
        OpenProcessToken(hProcess, TOKEN_ADJUST_PRIVILEGES Or TOKEN_QUERY, hToken)

        LookupPrivilegeValue("", PrivilegeName, tp.TheLuid.UsedPart)

        ' Sets one entry, marked enabled (&H2), for AdjustTokenPrivileges to apply.
        tp.PrivilegeCount = 1
        tp.Attributes = SE_PRIVILEGE_ENABLED
        AdjustTokenPrivileges(hToken, False, tp, Len(tpPrev), tpPrev, bufferNeeded)
        ' The enabled privilege stays on the token itself, so the handle can be closed once the
        ' adjustment is made.
        CloseHandle(hToken)
        Return 0

    End Function

    Public Function GetErrorMessage(ByVal ErrorNo As Integer) As String
        Dim strMsg As String

        ' FormatMessage writes into this 255-space buffer, and the string comes back untrimmed,
        ' padding included.
        strMsg = Space$(API_ERROR_MAX)
        FormatMessage(FORMAT_MESSAGE_FROM_SYSTEM Or FORMAT_MESSAGE_IGNORE_INSERTS, 0, ErrorNo, 0, strMsg, _
                      API_ERROR_MAX, 0)
        Return strMsg
    End Function

End Module
