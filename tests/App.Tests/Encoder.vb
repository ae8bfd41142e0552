Imports System.IO
Imports System.Runtime.InteropServices
Imports NLEシーン切り替えツール
Imports Xunit

''' <summary>
''' The stand-in encoder of stubs/win32, one for all tests (they share the "encoder" collection and
''' so run one at a time). The lines it prints show what reached it.
''' </summary>
Public Class Encoder
    Implements IDisposable

    Public Shared ReadOnly StubDir As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/win32/bin"))
    Public Process As Process
    Private ReadOnly mLines As New List(Of String)

    Public Sub New()
        Start()
    End Sub

    Public Sub Start()
        Process = New Process()
        Process.StartInfo = New ProcessStartInfo(Path.Combine(StubDir, "Nicoliveenc")) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        AddHandler Process.OutputDataReceived, Sub(s, e)
                                                   SyncLock mLines
                                                       If e.Data IsNot Nothing Then mLines.Add(e.Data)
                                                   End SyncLock
                                               End Sub
        Process.Start()
        Process.BeginOutputReadLine()
        Assert.True(WaitFor("ready"), "the stand-in encoder did not start")
        Clear()
    End Sub

    Public Sub [Stop]()
        Process.Kill()
        Process.WaitForExit()
    End Sub

    ''' <summary>Lines printed since the last Clear.</summary>
    Public Function Lines() As String()
        SyncLock mLines
            Return mLines.ToArray()
        End SyncLock
    End Function

    Public Sub Clear()
        SyncLock mLines
            mLines.Clear()
        End SyncLock
    End Sub

    ''' <summary>Waits for a printed line, pumping this thread's window messages meanwhile.</summary>
    Public Function WaitFor(ByVal sLine As String, Optional ByVal iMilliseconds As Integer = 5000) As Boolean
        Return Panel.WaitUntil(Function() Lines().Contains(sLine), iMilliseconds)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        [Stop]()
    End Sub
End Class

<CollectionDefinition("encoder")>
Public Class EncoderCollection
    Implements ICollectionFixture(Of Encoder)
End Class

''' <summary>Opens Form1 as the program does, with the command line it would get.</summary>
Public Module Panel
    Public ReadOnly OnAir As Color = Color.FromArgb(2, 92, 142)

    <DllImport("__Internal")>
    Private Function mono_runtime_set_main_args(ByVal argc As Integer, ByVal argv As String()) As Integer
    End Function

    Public Function Open(ByVal ParamArray args As String()) As Form1
        Dim argv As String() = {"App.exe"}.Concat(args).ToArray()
        mono_runtime_set_main_args(argv.Length, argv)
        Dim fForm As New Form1()
        fForm.Show()
        Application.DoEvents()
        Return fForm
    End Function

    ''' <summary>Waits until bDone gives True, pumping this thread's window messages meanwhile.</summary>
    Public Function WaitUntil(ByVal bDone As Func(Of Boolean), Optional ByVal iMilliseconds As Integer = 5000) As Boolean
        Dim swWatch As Stopwatch = Stopwatch.StartNew()
        While Not bDone()
            If swWatch.ElapsedMilliseconds > iMilliseconds Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return True
    End Function

    ''' <summary>The numbers of the buttons shown as on air.</summary>
    Public Function Highlighted(ByVal fForm As Form1) As Integer()
        Return Enumerable.Range(1, 12).Where(Function(i) fForm.Controls("Button" & i).BackColor.ToArgb() = OnAir.ToArgb()).ToArray()
    End Function

    ''' <summary>The folder Form1 and Form2 keep scenename.cfg in.</summary>
    Public Function ConfigPath() As String
        Return Path.Combine(My.Application.Info.DirectoryPath, "scenename.cfg")
    End Function
End Module
