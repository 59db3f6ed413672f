Imports System.IO
Imports Xunit

' Each test runs the monitor as the program does, in a current directory of its own, and pumps
' the window's messages so that its timers run.
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Expected prefix of each monitor log line: two-digit day and month, four-digit year, time to
    ''' the second, then " --&gt; ". Tests append an escaped message and "$" so that a whole line
    ''' must match.
    ''' </summary>
    Private Const Ora As String = "^\d{2}/\d{2}/\d{4} \d{2}:\d{2}:\d{2} --> "
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own empty random folder.
    ''' </summary>
    Private ReadOnly cartella As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' Captured before the constructor changes the current directory, so Dispose can put it back.
    ''' </summary>
    Private ReadOnly precedente As String = Environment.CurrentDirectory
    ''' <summary>
    ''' This file sits beside the executable rather than in the test's folder, so it is shared
    ''' across tests; Dispose deletes it so one test's settings cannot reach the next.
    ''' </summary>
    Private ReadOnly impostazioni As String = Path.Combine(Application.StartupPath, "impostazioni.ini")
    Private monitor As New Form1

    ' Under Mono the first window of a hidden start stays on screen after its handle is re-created
    ' (see the README), and a repaint of it after the form is disposed raises ObjectDisposedException,
    ' which Mono, with no handler, answers with Application.Exit: that would close the next test's form.
    Shared Sub New()
        ' Only ObjectDisposedException is swallowed; any other exception is rethrown so it still
        ' surfaces.
        AddHandler Application.ThreadException,
            Sub(s, e)
                If Not TypeOf e.Exception Is ObjectDisposedException Then Throw e.Exception
            End Sub
    End Sub

    Public Sub New()
        Directory.CreateDirectory(cartella)
        ' The monitor, the RAPI check for device.connected and these helpers all resolve relative
        ' paths against this directory, so it must be set before the form is shown.
        Environment.CurrentDirectory = cartella
    End Sub

    ''' <summary>
    ''' The form goes first so its timers stop before the folder disappears, and the directory is
    ''' restored before deletion because Windows refuses to delete a process's current directory.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        monitor.Dispose()
        File.Delete(impostazioni)
        Environment.CurrentDirectory = precedente
        Directory.Delete(cartella, True)
    End Sub

    ''' <summary>
    ''' Pumps messages so the form's timers fire on this thread. After 20 seconds it returns
    ''' silently, so the asserts that follow are what report a condition that never came true.
    ''' </summary>
    Private Sub Attendi(ByVal condizione As Func(Of Boolean))
        Dim limite As Date = Date.Now.AddSeconds(20)
        Do Until condizione() OrElse Date.Now > limite
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' Runs timers for about one more second, so an extra tick that would log again shows up before
    ''' lines are counted.
    ''' </summary>
    Private Sub AttendiTick()
        Dim fine As Date = Date.Now.AddSeconds(1)
        Attendi(Function() Date.Now > fine)
    End Sub

    Private Function Stato() As Label
        Return CType(monitor.Controls("lblSituazione"), Label)
    End Function

    Private Function LeggiLog() As String()
        ' Today's log under LOG, for example LOG\MonitorLog_ followed by yyyyMMdd and ".txt".
        Return File.ReadAllLines(Path.Combine("LOG", "MonitorLog_" + Date.Now.ToString("yyyyMMdd") + ".txt"))
    End Function

    Private Function Conta(ByVal msg As String) As Integer
        ' Escape makes the dots in messages such as "ATTESA CONNESSIONE ..." literal, and the
        ' anchors require the exact message after the timestamp.
        Return LeggiLog().Count(Function(r) Text.RegularExpressions.Regex.IsMatch(r, Ora + Text.RegularExpressions.Regex.Escape(msg) + "$"))
    End Function

    Private Sub ConTrasmettiRicevi()
        ' Without this copy, the monitor cannot start the transmitter, as the failure test shows.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TrasmettiRicevi.exe"), "TrasmettiRicevi.exe")
    End Sub

    Private Sub Connetti()
        ' The file's presence alone is what counts as a connected device; its content is ignored.
        File.WriteAllText("device.connected", String.Empty)
    End Sub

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
            ' Nothing means no settings file at all, and "|" separates lines.
            File.WriteAllLines(impostazioni, contenuto.Split("|"c))
        End If
        ' Preset to the opposite value, so the assert proves LeggiParametri set it.
        monitor.AppareMonitor = Not appare

        monitor.LeggiParametri()

        Assert.Equal(appare, monitor.AppareMonitor)
    End Sub

    <Fact>
    Public Sub ConnessioneAvviaUnaTrasmissioneERiportaIlSuoLog()
        ConTrasmettiRicevi()
        monitor.Show()
        Connetti()
        Attendi(Function() Stato().Text = "Trasmissione Terminata")
        AttendiTick()

        Dim righe As String() = LeggiLog()
        Dim logTrasmissione As String() = File.ReadAllLines("log.txt")
        Assert.NotEmpty(logTrasmissione)
        Assert.Equal(1, Conta("AVVIO TRASMISSIONE ..."))
        ' Trace: if the start line is at index k and log.txt has 2 lines, its lines sit at k+1 and
        ' k+2, the end line at k+3, and the log has k+4 lines.
        Dim inizio As Integer = Array.FindIndex(righe, Function(r) r.EndsWith("AVVIO TRASMISSIONE ..."))
        Assert.Equal(logTrasmissione, righe.Skip(inizio + 1).Take(logTrasmissione.Length))
        Assert.Matches(Ora + "TRASMISSIONE TERMINATA$", righe(inizio + logTrasmissione.Length + 1))
        Assert.Equal(inizio + logTrasmissione.Length + 2, righe.Length)
        Assert.Equal(Color.GreenYellow, Stato().BackColor)
    End Sub

    <Fact>
    Public Sub SenzaTrasmettiRiceviLaTrasmissioneFallisceUnaVolta()
        monitor.Show()
        Connetti()
        Attendi(Function() Stato().Text = "ERRORE in Trasmissione")
        AttendiTick()

        Assert.Equal("ERRORE in Trasmissione", Stato().Text)
        Assert.Equal(Color.Red, Stato().BackColor)
        ' Exactly one attempt and one error while the device stays connected: no retry on later
        ' ticks.
        Assert.Equal(1, Conta("AVVIO TRASMISSIONE ..."))
        Assert.Equal(1, Conta("ERRORE! TRASMISSIONE NON EFFETTUATA"))
        Assert.Matches(Ora + "Impossibile avviare il file TrasmettiRicevi\.exe: .+$", LeggiLog().Last())
    End Sub

    <Fact>
    Public Sub QuandoIlDispositivoSeNeVaAttendeLaProssimaConnessione()
        ConTrasmettiRicevi()
        monitor.Show()
        Connetti()
        Attendi(Function() Stato().Text = "Trasmissione Terminata")
        ' Removing the file makes the device absent, so the monitor logs a second waiting line.
        File.Delete("device.connected")
        Attendi(Function() Stato().Text = "Attesa Connessione ...")

        Assert.Equal(Color.Orange, Stato().BackColor)
        Assert.Equal(2, Conta("ATTESA CONNESSIONE ..."))

        Connetti()
        Attendi(Function() Conta("TRASMISSIONE TERMINATA") = 2)
        Assert.Equal(2, Conta("AVVIO TRASMISSIONE ..."))
        Assert.Equal("Trasmissione Terminata", Stato().Text)
    End Sub

    <Fact>
    Public Sub ChiusuraScriveIlLog()
        monitor.Show()
        monitor.Close()

        Dim righe As String() = LeggiLog()
        ' Closing appends a blank line and then the closing message as the last two lines.
        Assert.Equal(String.Empty, righe(righe.Length - 2))
        Assert.Matches(Ora + "CHIUSURA PROGRAMMA$", righe.Last())
    End Sub
End Class
