' Drives a modem on a serial COM port with AT commands: it dials numbers, hangs up and monitors
' incoming calls for caller ID. One binary semaphore is shared by the command methods and the
' listener thread, so only one of them uses the port at a time. ndStartMonitor enables caller ID
' and starts a background ndListen loop. That loop reads lines, raises evNumberReceived when an
' NMBR line arrives, and raises evEndRing when a read times out after a call. ndClosePort clears
' the monitor flag and closes the port, which ends the loop on its next pass.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.IO.Ports
Imports System.Threading

Public Class clsModem

    ''' <summary>
    ''' Listener state. A timeout raises evEndRing only when the state is not inAttesa.
    ''' </summary>
    Private Enum enStatoModem
        inAttesa
        ringing
        numeroRicevuto
    End Enum

    Private mySerialPort As New SerialPort
    ''' <summary>
    ''' Created with one slot and a maximum of one, so it works as a lock. Unlike Monitor, any
    ''' thread may release it.
    ''' </summary>
    Private semaforo As Semaphore
    ' False once ndClosePort has closed the port: the listener then ends, until ndStartMonitor starts it again.
    Private monitorAttivo As Boolean

    Public ndLstPar As New Dictionary(Of String, Object)(New ndGen.clsCaseInsensitiveEqualityComparer)

    Public Event evNumberReceived(ByVal number As String)
    Public Event evEndRing()

    Sub New(ByVal portaComModem As Integer)

        semaforo = New Semaphore(1, 1)

        With mySerialPort
            .PortName = "COM" & portaComModem
            .BaudRate = 9600
            .DataBits = 8
            .Parity = Parity.None
            .StopBits = StopBits.One
            .Handshake = Handshake.None
            ' Settings are fixed at 9600 baud, 8N1, with no handshake. ReadLine waits at most 6
            ' seconds, and the listener treats that timeout as the end of ringing.
            .ReadTimeout = 6000
        End With

    End Sub

    ''' <summary>
    '''   per fare una telefonta
    ''' </summary>
    Public Sub ndCall(ByVal num As String)

        ' Waits for the listener to finish its current read. That can take up to the 6-second read
        ' timeout.
        semaforo.WaitOne()
        Try
            If Not mySerialPort.IsOpen Then
                mySerialPort.Open()
            End If
            Dim s As String

            ' The pauses between commands give the modem time to process each one before the next
            ' is written.
            Thread.Sleep(500)

            ' ATZ0 resets the modem to its stored profile. AT&D0 makes it ignore DTR. ATDT dials
            ' the number with tone dialling.
            s = "ATZ0" & vbCr
            mySerialPort.Write(s)

            Thread.Sleep(500)

            s = "AT&D0" & vbCr
            mySerialPort.Write(s)

            Thread.Sleep(500)

            s = "ATDT" & num & vbCr
            mySerialPort.Write(s)

        Finally
            semaforo.Release()
        End Try
    End Sub

    Public Sub ndCloseCall()


        semaforo.WaitOne()
        Try

            ' The port opens again here if needed, so this also works after ndClosePort.
            If Not mySerialPort.IsOpen Then
                mySerialPort.Open()
                Thread.Sleep(500)
            End If

            Dim s As String

            ' The reset hangs up the line and also clears caller ID, so caller ID is re-enabled
            ' afterwards.
            s = "ATZ0" & vbCr
            mySerialPort.Write(s)

            Thread.Sleep(500)

            If Not mySerialPort.IsOpen Then
                mySerialPort.Open()
            End If
            s = "AT+VCID=1" & vbCr
            mySerialPort.Write(s)


        Finally
            semaforo.Release()
        End Try
    End Sub

    Sub ndStartMonitor()

        'inizializzazione modem
        semaforo.WaitOne()
        Try
            If Not mySerialPort.IsOpen Then
                mySerialPort.Open()
            End If
            Dim s As String
            ' AT+VCID=1 enables caller-ID reporting, which makes the modem send the NMBR lines
            ' that ndListen parses.
            s = "AT+VCID=1" & vbCr
            mySerialPort.Write(s)
        Finally
            semaforo.Release()
        End Try

        ' Set before the thread starts, so the loop's first check passes.
        monitorAttivo = True
        Dim nTh As New Thread(AddressOf ndListen)
        ' A background thread does not keep the process alive. The loop ends only after
        ' ndClosePort.
        nTh.IsBackground = True
        nTh.Start()

    End Sub

    Sub ndClosePort()
        semaforo.WaitOne()
        Try
            ' Changed under the semaphore, so the listener sees it at the top of its next pass and
            ' stops before it can open the port again.
            monitorAttivo = False
            If mySerialPort.IsOpen Then
                mySerialPort.Close()
            End If
        Finally
            semaforo.Release()
        End Try
    End Sub

    Private Sub ndListen()

        Dim stato As enStatoModem = enStatoModem.inAttesa
        Dim s As String

        Do
            s = ""

            Try
                semaforo.WaitOne()
                ' Exit Do inside the Try still runs the Finally, so the semaphore is released when
                ' the loop ends.
                If Not monitorAttivo Then Exit Do
                If Not mySerialPort.IsOpen Then
                    mySerialPort.Open()
                End If
                Try
                    ' Holds the semaphore for the whole blocking read. Other callers wait for a
                    ' line to arrive or for the timeout.
                    s = mySerialPort.ReadLine()
                Catch timeOut As TimeoutException
                    ' A timeout leaves s empty. If a call was in progress, the silence counts as
                    ' the end of ringing, and the state is reset so the event fires only once.
                    If stato <> enStatoModem.inAttesa Then
                        RaiseEvent evEndRing()
                        stato = enStatoModem.inAttesa
                    End If
                End Try
            Catch e As Exception
                ' Any other error is written to the Windows event log, and the loop carries on.
                Dim evento As New nsLog.clsLogToWindowsEvent(nsLog.enLogEntryType._1_debug)
                evento.ndWrite(nsLog.enLogEntryType._4_errore, Now, "", "", "ixriTro", "clsModem.ndListen", _
                    "", e.ToString, Nothing, 0D)
            Finally
                semaforo.Release()
            End Try

            Try
                ' Parsing happens outside the semaphore, so event handlers can call ndCall or
                ' ndCloseCall without blocking.
                If s.Trim.StartsWith("RING", StringComparison.OrdinalIgnoreCase) Then
                    stato = enStatoModem.ringing
                ElseIf s.Trim.StartsWith("NMBR", StringComparison.OrdinalIgnoreCase) Then
                    stato = enStatoModem.numeroRicevuto
                    ' Mid is 1-based, so the first seven characters are skipped. For example, NMBR
                    ' = 12345 yields 12345.
                    Dim num As String = Mid(s.Trim, 8).Trim
                    RaiseEvent evNumberReceived(num)
                End If
            Catch e As Exception
                Dim evento As New nsLog.clsLogToWindowsEvent(nsLog.enLogEntryType._1_debug)
                evento.ndWrite(nsLog.enLogEntryType._4_errore, Now, "", "", "ixriTro", "clsModem.ndListen_parte2", _
                    "", e.ToString, Nothing, 0D)
            End Try

            ' The pause leaves the semaphore free for a moment so that waiting command methods can
            ' take it between reads.
            Thread.Sleep(200)

        Loop

    End Sub

End Class
