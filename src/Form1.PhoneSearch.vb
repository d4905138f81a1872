' Polls on each timer tick for a phone on a serial port, trying a cable port first and then a
' Bluetooth port, and animates the sync image while a link holds. The handler shares form fields
' with other code: after writing a ping it sleeps in short steps while waiting for conn_ok to turn
' True, and it reads add_netc and sync_canx to decide whether to search or stop. The check_sync
' counter starts once a search connects and ends the link after about thirty connected ticks
' unless something else lowers it.
Partial Public Class Form1

    Private Sub Timer_connect_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer_connect.Tick

        Dim prt As String
        Dim i As Integer

        Dim pingSent As Boolean

        prt = ""
        pingSent = False

        ' Setting check_sync to -1 here means the counter below only runs after a search in this
        ' handler has connected.
        If conn_ok = False Then
            check_sync = -1
        End If

        If conn_ok = False And add_netc = False And (sync_canx <> 3) Then

            Timer_connect.Interval = 10000  'slow down timer

            sync_back.Image = My.Resources.sync_back_2  'searching image

            sleep_do(500) 'give PC time to populate ports

            'Is bluetooth in? Check last two ports in list for bluetooth port
            If My.Computer.Ports.SerialPortNames.Count >= 2 Then
                ' If either of the last two port names contains bt_port, Bluetooth is chosen;
                ' otherwise the second-to-last name is taken as the cable port. With fewer than
                ' two ports, prt stays empty.
                If ((My.Computer.Ports.SerialPortNames.Item(My.Computer.Ports.SerialPortNames.Count - 1).IndexOf(bt_port) > -1) Or
                    (My.Computer.Ports.SerialPortNames.Item(My.Computer.Ports.SerialPortNames.Count - 2).IndexOf(bt_port) > -1)) Then
                    prt = bt_port
                Else
                    prt = My.Computer.Ports.SerialPortNames.Item(My.Computer.Ports.SerialPortNames.Count - 2)
                End If
            End If

            'no port found and no bluetooth port available
            If prt.Length = 0 And My.Computer.Ports.SerialPortNames.IndexOf(bt_port) = -1 Then
                sync_back.Image = My.Resources.sync_back_1
                Exit Sub
            End If

            ' 13 is the length of the ping string written below.
            expectedSize = 13

            'Close current port in case
            Try
                If serialPort.IsOpen Then serialPort.Close()
            Catch ex As Exception
                sync_back.Image = My.Resources.sync_back_1 'No phone link image
                Exit Sub
            End Try

            ' The timer stays off while the port is probed, and the end of the handler turns it
            ' back on unless sync_canx is 3.
            Timer_connect.Enabled = False
            'CABLE
            If prt.Equals(bt_port) = False Then
                Try
                    With serialPort
                        .PortName = prt
                        .BaudRate = 9600
                        .Parity = System.IO.Ports.Parity.None
                        .DataBits = 8
                        .StopBits = System.IO.Ports.StopBits.One
                        .RtsEnable = True
                    End With
                    serialPort.Open()

                    ' When CTS is already held, the port is left open without a ping. Otherwise
                    ' the ping is written and conn_ok is polled.
                    If serialPort.CtsHolding Then
                    Else
                        serialPort.WriteTimeout = 1000
                        serialPort.ReadTimeout = 1000
                        Try
                            'Extra check
                            serialPort.Write("PFR1955.PINGA")

                            i = 0
                            ' Up to 50 waits of 10 ms give a reply about half a second to set
                            ' conn_ok.
                            While conn_ok = False And i < 50
                                sleep_do(10)
                                i = i + 1
                            End While
                        Catch ex As Exception
                            Try
                                serialPort.DiscardOutBuffer()
                                serialPort.Close()
                            Catch
                            End Try
                        End Try
                    End If
                Catch
                End Try
            End If

            'now bluetooth
            If conn_ok = False And My.Computer.Ports.SerialPortNames.IndexOf(bt_port) > -1 Then
                ' Bluetooth is tried only if the cable attempt did not connect. If the cable
                ' attempt did connect, prt keeps the cable name, and the status label below relies
                ' on that.
                prt = bt_port
                Try
                    If serialPort.IsOpen Then serialPort.Close()
                    With serialPort
                        .PortName = prt
                        .BaudRate = 115200
                    End With
                    serialPort.Open()
                    'extra check
                    ' A short write timeout with up to 8 attempts keeps a stalled Bluetooth port
                    ' from blocking the tick.
                    serialPort.WriteTimeout = 100
                    serialPort.RtsEnable = True
                    i = 0
                    ' Up to 8 attempts, each limited by the 100 ms write timeout, bound the time
                    ' this stage can take.
                    While pingSent = False And i < 8
                        Try
                            serialPort.Write("PFR1955.PINGA")
                            pingSent = True
                        Catch ex As Exception
                        End Try
                        sleep_do(1)
                        i = i + 1
                    End While

                    If pingSent = False Then
                        Try
                            serialPort.DiscardOutBuffer()
                            serialPort.Close()
                        Catch
                        End Try
                    Else
                        i = 0
                        While conn_ok = False And i < 50
                            sleep_do(10)
                            i = i + 1
                        End While
                    End If

                Catch ex As Exception
                End Try
            End If

            If conn_ok = True Then
                If prt.Equals(bt_port) Then
                    lblSyncStatus.Text = "Connected - Bluetooth"
                    bt_active = True
                Else
                    lblSyncStatus.Text = "Connected - Cable"
                    bt_active = False
                End If
                check_sync = 0
            Else
                If serialPort.IsOpen Then
                    Try
                        serialPort.DiscardOutBuffer()
                        serialPort.Close()
                    Catch
                    End Try
                End If
                sync_back.Image = My.Resources.sync_back_1
            End If

        End If

        If conn_ok Then
            ' While connected, each 1 s tick swaps between two images to show activity.
            Timer_connect.Interval = 1000  'speed timer back up
            If sync_img = False Then
                sync_back.Image = My.Resources.sync_back_3
                sync_img = True
            Else
                sync_back.Image = My.Resources.sync_back_4
                sync_img = False
            End If

            If check_sync > -1 Then
                check_sync = check_sync + 1
                ' Starting at 1 on the connecting tick, the count exceeds 30 on the 31st connected
                ' tick, about half a minute later.
                If check_sync > 30 Then
                    Timer_connect.Interval = 10000  'slow down timer
                    closeComm()
                    sync_back.Image = My.Resources.sync_back_1
                    lblSyncStatus.Text = ""
                    check_sync = -1
                    ' DoEvents lets the cleared image and label repaint before the modal message
                    ' box blocks.
                    Windows.Forms.Application.DoEvents()
                    MsgBox("Warning! There is a problem with the phone link. Check that the phone is connected to Nokia PC Suite then restart and retry.", MsgBoxStyle.Exclamation)
                End If

            End If
        End If


        ' Value 3 cancels polling. The timer is left disabled and sync_canx returns to 0, so
        ' something else must re-enable the timer to search again.
        If sync_canx = 3 Then
            Timer_connect.Interval = 30000  'slow right down
            Timer_connect.Enabled = False
            sync_back.Image = My.Resources.sync_back_0  'No sync image
            sync_canx = 0
            lblSyncStatus.Text = ""
        Else
            Timer_connect.Enabled = True
        End If

    End Sub

End Class
