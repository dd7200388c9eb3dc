Imports System.IO.Ports
Imports System.Threading

''' <summary>
''' A serial port that raises DataReceived itself, from a watch on the bytes waiting. Mono's
''' SerialPort never raises the event, and the PTL transfer waits on it for the caliper's answers.
''' </summary>
Public Class WatchedSerialPort
    Inherits SerialPort

    Public Shadows Event DataReceived As SerialDataReceivedEventHandler

    Public Sub New(container As System.ComponentModel.IContainer)
        MyBase.New(container)
    End Sub

    Public Shadows Sub Open()
        MyBase.Open()
        Dim watch As New Thread(AddressOf WatchForData)
        watch.IsBackground = True
        watch.Start()
    End Sub

    Private Sub WatchForData()
        Try
            Do While IsOpen
                If BytesToRead > 0 Then RaiseEvent DataReceived(Me, Nothing)
                Thread.Sleep(10)
            Loop
        Catch ex As Exception
            ' The port was closed meanwhile.
        End Try
    End Sub
End Class
