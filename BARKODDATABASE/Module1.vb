Public Module Module1

    Public Enum stRegisterStatus
        stFileCouldNotBeLoadedIntoMemorySpace = 1
        stNotAValidActiveXComponent = 2
        stActiveXComponentRegistrationFailed = 3
        stActiveXComponentRegistrationSuccessful = 4
        stActiveXComponentUnRegisterSuccessful = 5
        stActiveXComponentUnRegistrationFailed = 6
        stNoFileProvided = 7
    End Enum

    Private Const stFileCouldNotBeLoadedIntoMemorySpace As Integer = stRegisterStatus.stFileCouldNotBeLoadedIntoMemorySpace
    Private Const stNotAValidActiveXComponent As Integer = stRegisterStatus.stNotAValidActiveXComponent
    Private Const stActiveXComponentRegistrationFailed As Integer = stRegisterStatus.stActiveXComponentRegistrationFailed
    Private Const stActiveXComponentRegistrationSuccessful As Integer = stRegisterStatus.stActiveXComponentRegistrationSuccessful
    Private Const stActiveXComponentUnRegisterSuccessful As Integer = stRegisterStatus.stActiveXComponentUnRegisterSuccessful
    Private Const stActiveXComponentUnRegistrationFailed As Integer = stRegisterStatus.stActiveXComponentUnRegistrationFailed
    Private Const stNoFileProvided As Integer = stRegisterStatus.stNoFileProvided

    ''' <summary>
    ''' Zero means both "no status set yet" and the null handle or address that the Win32 calls
    ''' return on failure.
    ''' </summary>
    Private Const NOERRORS As Long = 0
    Private Const STATUS_WAIT_0 As Integer = &H0
    ''' <summary>
    ''' WaitForSingleObject returns WAIT_OBJECT_0 when the thread handle is signalled, which
    ''' means the thread has ended.
    ''' </summary>
    Private Const WAIT_OBJECT_0 As Integer = (STATUS_WAIT_0 + 0)

    ''' <summary>
    ''' LoadLibraryA takes an ANSI path, so characters outside the current code page may stop
    ''' the file from loading.
    ''' </summary>
    Private Declare Function LoadLibraryRegister Lib "kernel32" Alias "LoadLibraryA" (ByVal lpLibFileName As String) As Long ' Note ANSI Version
    Private Declare Function GetProcAddressRegister Lib "kernel32" Alias "GetProcAddress" (ByVal hModule As Long, ByVal lpProcName As String) As Long ' Note ANSI Version
    Private Declare Function CreateThreadForRegister Lib "kernel32" Alias "CreateThread" (ByVal lpThreadAttributes As Long, ByVal dwStackSize As Long, ByVal lpStartAddress As Long, ByVal lpParameter As Long, ByVal dwCreationFlags As Long, ByVal lpThreadID As Long) As Long
    Private Declare Function WaitForSingleObject Lib "kernel32" (ByVal hHandle As Long, ByVal dwMilliseconds As Long) As Long
    Private Declare Function GetExitCodeThread Lib "kernel32" (ByVal hThread As Long, ByRef lpExitCode As Long) As Long
    Private Declare Function TerminateThread Lib "kernel32" (ByVal hThread As Long, ByVal dwExitCode As Long) As Long
    Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Long) As Long
    Private Declare Function FreeLibraryRegister Lib "kernel32" Alias "FreeLibrary" (ByVal hLibModule As Long) As Long


    Public Function Register(ByVal p_sFileName As String) As Object

        Dim lResult As Long                             ' Function Result
        Dim lModuleHwnd As Long                         ' Instance of the Module Dll
        Dim lThreadExitCode As Long                     ' Thread Error Code
        Dim lHwndTry As Long                            ' Handle to the Thread
        Dim lThReadID As Long                           ' ID of the Thread
        Dim lThreadWaitCode As Long                     ' Flag to check for Timeout
        Dim lFuncAddr As Long                           ' The address of the function of DllRegisterServer

        On Error GoTo EndREgsvrError

        ' Each stage runs only while lResult is still NOERRORS, so the first failure skips
        ' every later step.
        If lResult = NOERRORS Then
            If p_sFileName = "" Then
                lResult = stNoFileProvided
            End If
        End If

        ' Check to see if an error value was set above.
        If lResult = NOERRORS Then
            lModuleHwnd = LoadLibraryRegister(p_sFileName)

            If lModuleHwnd = NOERRORS Then
                lResult = stFileCouldNotBeLoadedIntoMemorySpace
            End If
        End If

        '    We've successfully loaded the library into memory.
        'Register the module with OLE.
        If lResult = NOERRORS Then
            ' Get the address of DllRegisterServer
            ' based upon the handle of the library
            lFuncAddr = GetProcAddressRegister(lModuleHwnd, "DllRegisterServer")
            ' Check to see if a valid function address was found.
            If lFuncAddr = NOERRORS Then
                lResult = stNotAValidActiveXComponent
            Else
                ' Start a thread.  This is where the execution will take place
                lHwndTry = CreateThreadForRegister(NOERRORS, NOERRORS, lFuncAddr, NOERRORS, NOERRORS, lThReadID)

                ' If lHWNDTry came back as 0, an error occurred.
                If lHwndTry Then
                    ' Wait 10 seconds to determine if the thread will finish execution.
                    ' Determine if a timeout occurred
                    lThreadWaitCode = (WaitForSingleObject(lHwndTry, 10000) = WAIT_OBJECT_0)

                    ' If register failed then
                    If lThreadWaitCode = 0 Then
                        ' End the registering thread, which is still running.
                        GetExitCodeThread(lHwndTry, lThreadExitCode)
                        TerminateThread(lHwndTry, lThreadExitCode)
                        ' Reached when the wait did not return WAIT_OBJECT_0 within 10000 ms,
                        ' either from a timeout or a failed wait. A False comparison converts
                        ' to 0.
                        lResult = stActiveXComponentRegistrationFailed
                    Else
                        ' A True comparison converts to -1, so any nonzero value means the
                        ' thread ended in time. Its exit code is what DllRegisterServer
                        ' returned: zero (S_OK) on success.
                        GetExitCodeThread(lHwndTry, lThreadExitCode)
                        If lThreadExitCode = NOERRORS Then
                            lResult = stActiveXComponentRegistrationSuccessful
                        Else
                            lResult = stActiveXComponentRegistrationFailed
                        End If
                    End If
                End If
            End If
        End If
EndRegsvr:
        Register = lResult

        ' A handle is released only if its step ran and succeeded. The thread handle is closed
        ' before the library is freed.
        If lHwndTry Then Call CloseHandle(lHwndTry)
        If lModuleHwnd Then Call FreeLibraryRegister(lModuleHwnd)
        Exit Function

EndREgsvrError:
        ' A runtime error replaces the status with Err.Number, so callers can receive values
        ' outside 1 to 7.
        lResult = Err.Number
        ' Resuming at the shared exit still releases any handles opened before the error.
        Resume EndRegsvr

    End Function

End Module
