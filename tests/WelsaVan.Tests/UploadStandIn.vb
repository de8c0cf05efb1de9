''' <summary>
''' The upload service stand-in (stubs/UploadService), started for the capture tests on the port
''' that the tests' App.config names, writing into a fresh folder.
''' </summary>
Public Class UploadStandIn
    Implements IDisposable

    Public ReadOnly Folder As String = FormHost.NewFolder()
    Private ReadOnly m_Service As Diagnostics.Process

    Public Sub New()
        Dim program As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UploadService.exe")
        m_Service = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("mono", """" & program & """ 8643 """ & Folder & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' It says so once it listens.
        Assert.StartsWith("UploadService: listening", m_Service.StandardOutput.ReadLine())
    End Sub

    ''' <summary>
    ''' The files uploaded for the user demo.
    ''' </summary>
    Public Function Uploaded() As String()
        Dim demo As String = Path.Combine(Folder, "demo")
        Return If(Directory.Exists(demo), Directory.GetFiles(demo), New String() {})
    End Function

    ''' <summary>
    ''' Empties the folder; with refuse, puts a file where the user's folder goes, so that the
    ''' service can't write and answers False.
    ''' </summary>
    Public Sub Clear(Optional ByVal refuse As Boolean = False)
        Dim demo As String = Path.Combine(Folder, "demo")
        If Directory.Exists(demo) Then Directory.Delete(demo, True)
        If File.Exists(demo) Then File.Delete(demo)
        If refuse Then File.WriteAllText(demo, "")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Service.Kill()
        m_Service.Dispose()
    End Sub

End Class
