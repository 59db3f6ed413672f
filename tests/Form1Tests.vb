Imports System.IO
Imports Xunit

' Each test runs the monitor as the program does, in a current directory of its own, and pumps
' the window's messages so that its timers run.
Public Class Form1Tests
    Implements IDisposable

    Private Const Ora As String = "^\d{2}/\d{2}/\d{4} \d{2}:\d{2}:\d{2} --> "
    Private ReadOnly cartella As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly precedente As String = Environment.CurrentDirectory
    Private ReadOnly impostazioni As String = Path.Combine(Application.StartupPath, "impostazioni.ini")
    Private monitor As New Form1

    ' Under Mono the first window of a hidden start stays on screen after its handle is re-created
    ' (see the README), and a repaint of it after the form is disposed raises ObjectDisposedException,
    ' which Mono, with no handler, answers with Application.Exit: that would close the next test's form.
    Shared Sub New()
        AddHandler Application.ThreadException,
            Sub(s, e)
                If Not TypeOf e.Exception Is ObjectDisposedException Then Throw e.Exception
            End Sub
    End Sub

    Public Sub New()
        Directory.CreateDirectory(cartella)
        Environment.CurrentDirectory = cartella
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        monitor.Dispose()
        File.Delete(impostazioni)
        Environment.CurrentDirectory = precedente
        Directory.Delete(cartella, True)
    End Sub

    Private Sub Attendi(ByVal condizione As Func(Of Boolean))
        Dim limite As Date = Date.Now.AddSeconds(20)
        Do Until condizione() OrElse Date.Now > limite
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Private Function Stato() As Label
        Return CType(monitor.Controls("lblSituazione"), Label)
    End Function

    Private Function LeggiLog() As String()
        Return File.ReadAllLines(Path.Combine("LOG", "MonitorLog_" + Date.Now.ToString("yyyyMMdd") + ".txt"))
    End Function

    <Fact>
    Public Sub AvvioScriveIlLogEAttendeLaConnessione()
        monitor.Show()

        Dim righe As String() = LeggiLog()
        Assert.Equal(4, righe.Length)
        Assert.Equal(String.Empty, righe(0))
        Assert.Matches(Ora + "AVVIO PROGRAMMA$", righe(1))
        Assert.Equal(String.Empty, righe(2))
        Assert.Matches(Ora + "ATTESA CONNESSIONE \.\.\.$", righe(3))
        Assert.Equal(righe, CType(monitor.Controls("lbLog"), ListBox).Items.Cast(Of String)())
        Assert.Equal("Attesa Connessione ...", Stato().Text)
        Assert.Equal(Color.Orange, Stato().BackColor)
    End Sub

    <Fact>
    Public Sub AppareMonitorNoNascondeLaFinestra()
        File.WriteAllText(impostazioni, "Appare_Monitor = no" + Environment.NewLine)
        monitor.Show()
        Attendi(Function() Not monitor.Visible)

        Assert.False(monitor.Visible)
        Assert.False(monitor.ShowInTaskbar)
        Assert.Equal(0.0, monitor.Opacity)
    End Sub

    <Theory>
    <InlineData(Nothing, True)>
    <InlineData("APPARE_MONITOR = SI", True)>
    <InlineData("ALTRO = NO", True)>
    <InlineData("APPARE_MONITOR = NO|APPARE_MONITOR = SI", True)>
    <InlineData("APPARE_MONITOR = NO|APPARE_MONITOR", False)>
    Public Sub LeggiParametriDecideSeLaFinestraAppare(ByVal contenuto As String, ByVal appare As Boolean)
        If contenuto IsNot Nothing Then
            File.WriteAllLines(impostazioni, contenuto.Split("|"c))
        End If
        monitor.AppareMonitor = Not appare

        monitor.LeggiParametri()

        Assert.Equal(appare, monitor.AppareMonitor)
    End Sub

    <Fact>
    Public Sub ChiusuraScriveIlLog()
        monitor.Show()
        monitor.Close()

        Dim righe As String() = LeggiLog()
        Assert.Equal(String.Empty, righe(righe.Length - 2))
        Assert.Matches(Ora + "CHIUSURA PROGRAMMA$", righe.Last())
    End Sub
End Class
