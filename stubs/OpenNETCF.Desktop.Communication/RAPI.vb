' Stand-in for OpenNETCF's RAPI, which reaches a Windows Mobile device through ActiveSync's native
' rapi.dll. Neither the library nor a device can be had here, so the device counts as connected
' while a file named device.connected exists in the current directory.
Namespace OpenNETCF.Desktop.Communication

    Public Class RAPI

        Public ReadOnly Property DevicePresent() As Boolean
            Get
                Return System.IO.File.Exists("device.connected")
            End Get
        End Property
    End Class
End Namespace
