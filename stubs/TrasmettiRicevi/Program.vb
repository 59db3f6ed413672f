' Stand-in for TrasmettiRicevi.exe, the separate program that the monitor starts to transmit to and
' receive from the connected device; it is not part of this project. It writes log.txt anew in its
' current directory with when it started and when it ended, and exits.
Module Program

    Sub Main()
        Dim avvio As String = Date.Now.ToString("dd/MM/yyyy HH:mm:ss")
        System.IO.File.WriteAllLines("log.txt", New String() {
            "TrasmettiRicevi: avvio " + avvio,
            "TrasmettiRicevi: fine " + Date.Now.ToString("dd/MM/yyyy HH:mm:ss")})
    End Sub
End Module
