Imports System.IO
Imports BARKOD_DATABASE.Module1

' 001 Module1.Register, run through the kernel32 stand-in (stubs/kernel32).
Public Class Part001Tests

    Private ReadOnly sKlasor As String = AppDomain.CurrentDomain.BaseDirectory

    <Fact>
    Public Sub Register_RunsDllRegisterServerOfTheLibrary()
        Dim sDosya = Path.Combine(sKlasor, "libregtest.so")
        File.Delete(sDosya & ".mark")
        Assert.Equal(stRegisterStatus.stActiveXComponentRegistrationSuccessful, CType(Register(sDosya), stRegisterStatus))
        Assert.True(File.Exists(sDosya & ".mark"))
    End Sub

    <Fact>
    Public Sub Register_StopsAtTheFirstFailedStage()
        Assert.Equal(stRegisterStatus.stNoFileProvided, CType(Register(""), stRegisterStatus))
        Assert.Equal(stRegisterStatus.stFileCouldNotBeLoadedIntoMemorySpace, CType(Register(Path.Combine(sKlasor, "yok.so")), stRegisterStatus))
        ' A library without DllRegisterServer: the kernel32 stand-in itself.
        Assert.Equal(stRegisterStatus.stNotAValidActiveXComponent, CType(Register(Path.Combine(sKlasor, "libkernel32.so")), stRegisterStatus))
        ' A DllRegisterServer that returns an error in time: its mark's path is taken by a folder.
        Dim sKopya = Path.Combine(Path.GetTempPath(), "libregbasarisiz.so")
        File.Copy(Path.Combine(sKlasor, "libregtest.so"), sKopya, True)
        Directory.CreateDirectory(sKopya & ".mark")
        Assert.Equal(stRegisterStatus.stActiveXComponentRegistrationFailed, CType(Register(sKopya), stRegisterStatus))
    End Sub

    <Fact>
    Public Sub Register_EndsARegistrationThatTakesLongerThanTenSeconds()
        ' DllRegisterServer sleeps 15 s: Register ends that thread after its 10-second wait and returns.
        Dim sDosya = Path.Combine(sKlasor, "libregyavas.so")
        File.Delete(sDosya & ".mark")
        Dim sure = Stopwatch.StartNew()
        Assert.Equal(stRegisterStatus.stActiveXComponentRegistrationFailed, CType(Register(sDosya), stRegisterStatus))
        Assert.InRange(sure.Elapsed.TotalSeconds, 10, 12)
        Threading.Thread.Sleep(6000)
        Assert.False(File.Exists(sDosya & ".mark"))
    End Sub

End Class
