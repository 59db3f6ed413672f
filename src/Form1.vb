Imports System.IO
Imports OpenNETCF.Desktop.Communication

Public Class Form1

    'variabili
    Private rp As RAPI
    ''' <summary>
    ''' Becomes True after a transmission attempt and stays True until polling finds the device
    ''' gone, whether or not the attempt succeeded.
    ''' </summary>
    Private SonoConnesso As Boolean = False

    Public FileParametri As String = "impostazioni.ini"
    Public AppareMonitor As Boolean = True

    ''' <summary>
    ''' This is a relative folder, so it resolves against the current directory, not the startup
    ''' path used for the settings file.
    ''' </summary>
    Private PathLog As String = "LOG"
    Private PrefFileLog As String = "MonitorLog"

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not System.IO.Directory.Exists(Me.PathLog) Then
            System.IO.Directory.CreateDirectory(Me.PathLog)
        End If

        LeggiParametri()

        If Not AppareMonitor Then
            Me.Opacity = 0
            Me.ShowInTaskbar = False
        Else
            Me.ShowInTaskbar = True
        End If
        ' Hiding waits for TimerHide's first tick because the form is made visible after Load
        ' returns; Opacity 0 keeps it unseen until then.
        Me.TimerHide.Enabled = True

        rp = New RAPI
        ScriviLog(String.Empty, False)
        ScriviLog("AVVIO PROGRAMMA", True)
        lblSituazione.BackColor = Color.Orange
        lblSituazione.Text = "Attesa Connessione ..."
        lblSituazione.Refresh()
        ScriviLog(String.Empty, False)
        ScriviLog("ATTESA CONNESSIONE ...", True)
        TimerConn.Enabled = True
    End Sub

    ''' <summary>
    ''' The timer is turned off during a transmission so that no tick can start a second run.
    ''' </summary>
    Private Sub TimerConn_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerConn.Tick
        Dim result As Boolean = VerificaConnessione()

        If SonoConnesso Then
            ' If the device is still present after a run, nothing more happens. When the device is
            ' gone, the state goes back to waiting, and the next arrival triggers a new run.
            If result = True Then
                Exit Sub
            Else
                SonoConnesso = False
                lblSituazione.BackColor = Color.Orange
                lblSituazione.Text = "Attesa Connessione ..."
                lblSituazione.Refresh()
                ScriviLog(String.Empty, False)
                ScriviLog("ATTESA CONNESSIONE ...", True)
            End If
        End If

        If result Then
            Me.TimerConn.Enabled = False
            lblSituazione.BackColor = Color.GreenYellow
            lblSituazione.Text = "Avvio Trasmissione ..."
            lblSituazione.Refresh()
            ScriviLog("AVVIO TRASMISSIONE ...", True)

            Try
                Dim proc1 As New Process
                Dim startInfo As New ProcessStartInfo("TrasmettiRicevi.exe")

                proc1.StartInfo = startInfo
                proc1.Start()
                ' This wait runs on the UI thread, so the form neither repaints nor ticks until
                ' the process ends.
                proc1.WaitForExit()
                RiportaLog()
                lblSituazione.Text = "Trasmissione Terminata"
                lblSituazione.Refresh()
                ScriviLog("TRASMISSIONE TERMINATA", True)

            Catch ex As Exception
                lblSituazione.BackColor = Color.Red
                lblSituazione.Text = "ERRORE in Trasmissione"
                lblSituazione.Refresh()
                ScriviLog("ERRORE! TRASMISSIONE NON EFFETTUATA", True)
                ScriviLog("Impossibile avviare il file TrasmettiRicevi.exe: " + ex.Message, True)
            End Try

            If Not SonoConnesso Then
                SonoConnesso = True
            End If

            Me.TimerConn.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The result is simply rp.DevicePresent.
    ''' </summary>
    Private Function VerificaConnessione() As Boolean
        If rp.DevicePresent Then
            Try
                Return True
            Catch ex As Exception
                Return False
            End Try
        Else
            Return False
        End If
    End Function

    Private Sub ScriviLog(ByVal msg As String, ByVal dataora As Boolean)
        Dim mesg As String
        Dim filepath As String

        mesg = msg
        If dataora Then
            ' Passing an empty message with dataora False writes a blank separator line.
            mesg = Date.Now().ToString("dd/MM/yyyy HH:mm:ss") + " --> " + msg
        End If

        ' The file name is the prefix, an underscore and the current date as yyyyMMdd, so a new
        ' file starts each day. Each call opens the file in append mode and closes it again.
        filepath = System.IO.Path.Combine(Me.PathLog, Me.PrefFileLog + "_" + System.DateTime.Now.ToString("yyyyMMdd") + ".txt")
        Dim myio As StreamWriter
        myio = New StreamWriter(filepath, True)
        myio.WriteLine(mesg)
        myio.Close()
        myio.Dispose()

        Me.lbLog.Items.Add(mesg)
        ' Selecting the last item scrolls the list to the newest entry.
        Me.lbLog.SelectedIndex = Me.lbLog.Items.Count - 1
        Me.lbLog.Refresh()
    End Sub

    Private Sub RiportaLog()
        ' The program reads log.txt from the current directory and copies each line as it is,
        ' without a timestamp.
        If Not System.IO.File.Exists("log.txt") Then
            Exit Sub
        End If

        Dim reader As New System.IO.StreamReader("log.txt")
        While Not reader.EndOfStream
            Try
                ScriviLog(reader.ReadLine(), False)
            Catch ex As Exception
                ' do nothing but continue
            End Try
        End While
        reader.Close()
        reader.Dispose()
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ScriviLog(String.Empty, False)
        ScriviLog("CHIUSURA PROGRAMMA", True)
    End Sub

    Public Sub LeggiParametri()
        ' Visible is the default, so a missing file or a missing key leaves the window shown.
        Me.AppareMonitor = True

        Dim impostazioni As String = System.IO.Path.Combine(Application.StartupPath, FileParametri)
        If Not System.IO.File.Exists(impostazioni) Then
            Exit Sub
        End If

        Dim reader As New System.IO.StreamReader(impostazioni)
        While Not reader.EndOfStream
            Dim s As String = reader.ReadLine()
            Dim parametro() As String = s.Split("="c)
            Try
                If parametro(0).Trim.ToUpper = "APPARE_MONITOR" Then
                    ' A line such as "appare_monitor = no" hides the window, and any other value
                    ' shows it. If the key appears more than once, the last line wins. A line
                    ' without "=" throws on parametro(1), is caught and is skipped.
                    If parametro(1).Trim.ToUpper = "NO" Then
                        AppareMonitor = False
                    Else
                        AppareMonitor = True
                    End If
                End If
            Catch ex As Exception

            End Try
        End While
        reader.Close()
        reader.Dispose()
    End Sub

    Private Sub TimerHide_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerHide.Tick
        ' Turning the timer off at once makes this a one-time action.
        Me.TimerHide.Enabled = False
        If Not AppareMonitor Then
            Me.Hide()
        End If
    End Sub
End Class
