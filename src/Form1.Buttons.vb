Partial Public Class Form1

    Private Sub Btn_x_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn_x.MouseEnter
        Btn_x.BackgroundImage = My.Resources.BtnX_1

    End Sub

    Private Sub Btn_x_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn_x.MouseLeave
        Btn_x.BackgroundImage = My.Resources.BtnX_0

    End Sub

    Private Sub Btn_x_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn_x.Click
        ' quit - quick save confog settings I nclude phone update check box
        My.Settings.nx_ph_update = Me.checkPhone.Checked
        ' Settings are saved first because every exit below uses End, which stops the process at
        ' once without the normal form close.
        My.Settings.Save()

        ' Interval 1000 with scan_next_dbl at 0 or below (it counts down past 0 while the shows
        ' are scanned) marks a running on-demand scan; the click then
        ' only requests a cancel (cancel_scan 1) and the app stays open.
        If Me.Timer_get_netcasts.Interval = 1000 And Me.scan_next_dbl <= 0 Then
            cancel_scan = 1
            diag_scan.Show()
        Else
            ' Reached only with no on-demand scan running; an open phone link needs confirmation
            ' because closing it stops the copy partway.
            If Me.conn_ok Then
                ' danger of corruption if UP handheld link is closed! Existing files are no affected but missing files are detected. users can resume from main menu or just retry from zero next time!
                'phone update must finish cleanly or protect users from accidently loosing files!
                Dim msg As Microsoft.VisualBasic.MsgBoxResult
                msg = MsgBox("Phone update in progress. Do you want to Exit anyway ?", MsgBoxStyle.YesNo)
                If msg = MsgBoxResult.Yes Then
                    ' A failing close is ignored so the choice to exit always goes through.
                    Try
                        CONAFileSystem.CONACloseFS(hFS)
                    Catch
                    End Try
                    End
                End If
            Else
                End

            End If
        End If
    End Sub

    Private Sub Btn_m_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn_m.MouseEnter
        Btn_m.BackgroundImage = My.Resources.BtnM_1

    End Sub

    Private Sub Btn_m_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn_m.MouseLeave
        Btn_m.BackgroundImage = My.Resources.BtnM_0

    End Sub

    Private Sub Btn_m_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn_m.Click
        ' minimise
        Me.WindowState = FormWindowState.Minimized

    End Sub

    Private Sub Btn_Q_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn_Q.Click
        ' website link
        System.Diagnostics.Process.Start("www.podcast-vendor.example\support_nx1_main.html")

    End Sub

    Private Sub Btn_Q_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn_Q.MouseEnter
        Btn_Q.BackgroundImage = My.Resources.BtnQ_1

    End Sub

    Private Sub Btn_Q_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn_Q.MouseLeave
        Btn_Q.BackgroundImage = My.Resources.BtnQ_0
    End Sub

    Private Sub ListScroll_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListScroll.ValueChanged
        'used to position listview to match scroll bar manual scroll has been implemented but the list view cursor doe not always follow the white line in the scroll bar
        Me.lv1.TopItem = Me.lv1.Items(Me.ListScroll.Value)

        ' The progress panel follows the row being fetched and moves only when that row's Y
        ' changes.
        If Me.progPanel.Visible = True Then
            Dim item_pos As Point
            item_pos = Me.getncItem.Position

            If item_pos.Y <> Me.getncItem_pos_y Then
                ' Item positions are relative to lv1, so lv1's Y is added, e.g. a row at 40 in a
                ' list at 100 puts the panel at 140.
                Me.progPanel.Top = getncItem.Position.Y + Me.lv1.Location.Y
                getncItem_pos_y = getncItem.Position.Y

            End If

        End If
    End Sub


    Private Sub pb_btn_a_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pb_btn_a.Click
        '  add button to add netcasts
        If Module1.galHeader.Count >= 3 And Not nxValidate("check") Then
            Validate_form.ShowDialog()
        Else
            add_netcasts()
        End If

    End Sub

    ''' <summary>
    ''' Blocked during a phone update; during a scan the click cancels the scan instead of adding.
    ''' Returns Nothing on every path.
    ''' </summary>
    Public Function add_netcasts() As Microsoft.VisualBasic.VariantType
        ' gets netcast episodes
        Dim newEpsCol As New ArrayList()

        If Me.conn_ok Then
            MsgBox("Phone update in progress. Please wait for completion or cancel, then retry.", MsgBoxStyle.Information)
            Exit Function
        ElseIf Me.Timer_get_netcasts.Interval = 1000 Then
            ' cancel_scan 2 marks a cancel from Add; with scan_next_dbl above zero it becomes 12,
            ' and Interval 1 brings the next tick at once to act on it.
            Module1.cancel_scan = 2
            If Me.scan_next_dbl > 0 Then
                Module1.cancel_scan += 10
                Me.Timer_get_netcasts.Interval = 1
            Else
                diag_scan.Show()
            End If
        Else

            Me.add_netc = True
            Add_netcast_form.ShowDialog()
            Me.add_netc = False
            ' The list is redrawn in full after the dialog closes, with an empty collection of new
            ' episodes.
            dispList("Full", newEpsCol)
            Return (Nothing)

        End If

    End Function
    ''' <summary>
    ''' Each input character yields exactly one output character, so the result is at most 128 long.
    ''' Nothing as rawStr throws at the length check; an empty string returns empty.
    ''' </summary>
    Function cleanStr(ByVal rawStr As String, ByVal type As String) As String
        ' removes illegal chars and replaces with _, for use on windows files which do not accept special chars eg ?  type = "file" does not allow ' and "
        Dim safeStrTot As String = ""
        Dim ac As Integer = 0
        Dim char1 As Char = ""
        Dim checking As Boolean = True

        ' A long name ending in .mp3 keeps its extension: 200 characters become the first 124 plus
        ' ".mp3", 128 in all. Any case of the extension comes back as lowercase ".mp3".
        If rawStr.length > 128 Then

            ' truncates .mps part if over xxx Chars
            If rawStr.ToLower().EndsWith(".mp3") Then
                rawStr = rawStr.Substring(0, 128 - 4) + ".mp3"
            Else
                rawStr = rawStr.Substring(0, 128)
            End If

        End If

        For ac = 0 To rawStr.Length - 1
            char1 = rawStr.Substring(ac, 1)
            ' Every branch exits the While, so the body runs once per character.
            While checking
                ' ASCII letters, digits, '.', '_' and '-' are kept in both modes; accented and
                ' other non-ASCII letters fall through and are replaced.
                If (char1 >= "A" And char1 <= "Z") Or (char1 >= "a" And char1 <= "z") Or (char1 >= "0" And char1 <= "9") Or char1 = "." Or char1 = "_" Or char1 = "-" Then
                    ' DO NOT reject non english chars and leave as is! that will confuse both the filesystem and ConvABC.idfilename. replace ALL with _
                    safeStrTot &= char1
                    Exit While
                Else
                    ' "file" mode replaces everything else with '_', e.g. "Ep 1: Why?" gives
                    ' "Ep_1__Why_".
                    If type = "file" Then
                        safeStrTot &= "_"

                    Else
                        ' Other modes keep this punctuation and turn a double quote (code 34) into
                        ' a single quote, so Say "hi" gives Say 'hi'; anything else becomes '_'.
                        If char1 = " " Or char1 = "," Or char1 = "'" Or char1 = ":" Or char1 = ";" Or char1 = "&" Or char1 = "(" Or char1 = ")" Or char1 = "#" Or char1 = "?" Then
                            safeStrTot &= char1
                        Else
                            If Asc(char1) = 34 Then
                                safeStrTot &= "'"
                            Else
                                safeStrTot &= "_"

                            End If

                        End If

                    End If
                    Exit While
                End If
            End While
        Next

        Return (safeStrTot)

    End Function

    ''' <summary>
    ''' Button images: _2 while pressed, _1 while hovered, _0 otherwise. Button a returns to _0 on
    ''' release, b and c to _1.
    ''' </summary>
    Private Sub pb_btn_a_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pb_btn_a.MouseDown
        Me.pb_btn_a.Image = My.Resources.BtnA_2

    End Sub

    Private Sub pb_btn_a_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pb_btn_a.MouseUp
        Me.pb_btn_a.Image = My.Resources.BtnA_0

    End Sub

    Private Sub pb_btn_a_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pb_btn_a.MouseEnter
        Me.pb_btn_a.Image = My.Resources.BtnA_1

    End Sub

    Private Sub pb_btn_a_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pb_btn_a.MouseLeave
        Me.pb_btn_a.Image = My.Resources.BtnA_0

    End Sub

    Private Sub pb_btn_b_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pb_btn_b.MouseDown
        Me.pb_btn_b.Image = My.Resources.BtnB_2

    End Sub

    Private Sub pb_btn_b_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pb_btn_b.MouseUp
        Me.pb_btn_b.Image = My.Resources.BtnB_1

    End Sub

    Private Sub pb_btn_b_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pb_btn_b.MouseEnter
        Me.pb_btn_b.Image = My.Resources.BtnB_1

    End Sub

    Private Sub pb_btn_b_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pb_btn_b.MouseLeave
        Me.pb_btn_b.Image = My.Resources.BtnB_0

    End Sub

    Private Sub pb_btn_b_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pb_btn_b.Click
        ' Timer disabled with Interval 30000 is the idle state; starting a scan sets 1000, which
        ' the other buttons read as a scan running.
        If Not Me.Timer_get_netcasts.Enabled And Me.Timer_get_netcasts.Interval = 30000 Then

            If galHeader.Count = 0 Then
                MsgBox("Warning! You must first subscribe to a Netcast", MsgBoxStyle.Exclamation)
                Exit Sub

            End If

            Me.Timer_get_netcasts.Interval = 1000
            Me.Timer_get_netcasts.Enabled = True
            ' also enabled by [settings]
            Me.scan_next_dbl = 3
            Me.RssBox.Image = My.Resources.rss_1
            cancel_scan = 0

            Exit Sub

        ElseIf Me.scan_next_dbl > 0 Then
            ' While scan_next_dbl is above zero, cancel_scan 13 with Interval 1 lets the timer
            ' handle the cancel on its very next tick.
            cancel_scan = 13
            Me.Timer_get_netcasts.Interval = 1

        Else
            ' is scanning (not scan_next=ie not connected but to RSS) ON DEMAND
            cancel_scan = 3
            ' With scan_next_dbl at 0, cancel_scan 3 marks a cancel from this button.
            diag_scan.Show()
        End If
    End Sub

    Private Sub pb_btn_c_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pb_btn_c.MouseDown
        Me.pb_btn_c.Image = My.Resources.BtnC_2

    End Sub

    Private Sub pb_btn_c_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pb_btn_c.MouseUp
        Me.pb_btn_c.Image = My.Resources.BtnC_1

    End Sub

    Private Sub pb_btn_c_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pb_btn_c.MouseEnter
        Me.pb_btn_c.Image = My.Resources.BtnC_1

    End Sub

    Private Sub pb_btn_c_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pb_btn_c.MouseLeave
        Me.pb_btn_c.Image = My.Resources.BtnC_0

    End Sub

    Private Sub pb_btn_c_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pb_btn_c.Click

        ' Same idle marker as the scan timer: disabled with Interval 30000.
        If Not Me.Timer_connect.Enabled And Me.Timer_connect.Interval = 30000 Then
            ' starts UP link processing - this is the only button that enables connect
            ' first time: user interval might be different if already set once
            'buttons are cancels for canx process while btn A  Add can be used as a pause or halt option for safe exit

            If My.Settings.nx_ph_drive = "NONE" Then
                ' nx is not on the phone so cannot make UP link
                MsgBox("Warning! NetcastXpress needs to be installed on the phone. Please go to 'Options' and click 'Install'.", MsgBoxStyle.Exclamation)
                Exit Sub

            End If

            ' The first connect attempt comes 10 seconds after the click.
            Me.Timer_connect.Interval = 10000
            Me.Timer_connect.Enabled = True
            ' also enabled by [settings]
            Me.sync_back.Image = My.Resources.sync_back_1
            Me.lblSyncStatus.Text = "To Send: " & formatDuration(tot_duration)
            Me.sync_canx = 0

        Else
            ' cancel uplink after user clicks BtnC

            ' cnc_processing() checks flag and runs normally, then exits after closing connection gracefully

            If Not Me.conn_ok Then
                ' not started uplink yet
                Me.sync_canx = 3
                ' Interval 500 brings the next tick within half a second so the cancel is picked
                ' up quickly.
                Me.Timer_connect.Interval = 500


            Else
                ' connect is running
                Me.sync_canx = 1
                Call CONAFileSystem.CONACloseFS(hFS)
                ' closes UP link immediately, cannot finish copying files correctly but existing files won't be intefered with, missing files can be resumed to the phone later from the MAIN MENU, not from here

            End If
        End If

    End Sub

    Private Sub pb_btn_d_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pb_btn_d.MouseDown
        Me.pb_btn_d.Image = My.Resources.BtnD_2

    End Sub

    Private Sub pb_btn_d_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pb_btn_d.MouseUp
        Me.pb_btn_d.Image = My.Resources.BtnD_0

    End Sub

    Private Sub pb_btn_d_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pb_btn_d.MouseEnter
        Me.pb_btn_d.Image = My.Resources.BtnD_1

    End Sub

    Private Sub pb_btn_d_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pb_btn_d.MouseLeave
        Me.pb_btn_d.Image = My.Resources.BtnD_0

    End Sub

    Private Sub pb_btn_d_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pb_btn_d.Click
        config_form.ShowDialog()

    End Sub

    Private Sub pb_btn_e_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pb_btn_e.MouseEnter
        Me.pb_btn_e.Image = My.Resources.BtnE_1

    End Sub

    Private Sub pb_btn_e_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pb_btn_e.MouseLeave
        Me.pb_btn_e.Image = My.Resources.BtnE_0

    End Sub
    'exit button
    Private Sub pb_btn_e_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pb_btn_e.Click
        ' Unlike Btn_x, the phone link prompt comes before the scan check, and answering No leaves
        ' the app running.
        My.Settings.nx_ph_update = Me.checkPhone.Checked
        My.Settings.Save()

        If Me.conn_ok Then
            ' danger of corruption if UP handheld link is closed! Existing files are no affected but missing files are detected. users can resume from main menu or just retry from zero next time!
            'phone update must finish cleanly or protect users from accidently loosing files!
            Dim msg As Microsoft.VisualBasic.MsgBoxResult
            msg = MsgBox("Phone update in progress. Do you want to Exit anyway ?", MsgBoxStyle.YesNo)
            If msg = MsgBoxResult.Yes Then
                Try
                    CONAFileSystem.CONACloseFS(hFS)
                Catch
                End Try
                End
            Else
                Exit Sub
            End If
        End If

        ' An on-demand scan is cancelled instead of exiting, as in Btn_x.
        If Me.Timer_get_netcasts.Interval = 1000 And Me.scan_next_dbl <= 0 Then
            cancel_scan = 1
            diag_scan.Show()
        Else
            End
        End If

    End Sub

    Private Sub Timer_form_size_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        If form_move = True Then
            ' = 1 then move form
            Me.Location = Windows.Forms.Cursor.Position - formmove_diff

        Else
            Me.Size = New Size(Windows.Forms.Cursor.Position.X - Me.Location.X, Windows.Forms.Cursor.Position.Y - Me.Location.Y)

        End If
    End Sub

    ''' <summary>
    ''' When playback stops, the player, cover art and label are hidden and the media is closed.
    ''' </summary>
    Private Sub media_episode_PlayStateChange(ByVal sender As Object, ByVal e As AxWMPLib._WMPOCXEvents_PlayStateChangeEvent) Handles media_episode.PlayStateChange
        Select Case media_episode.playState
            Case WMPLib.WMPPlayState.wmppsStopped
                Me.wm_art.Visible = False
                Me.wm_label.Visible = False
                Me.media_episode.Visible = False
                Me.media_episode.close()
        End Select

    End Sub

    ''' <summary>
    ''' Shows the warning on every tick; the handler leaves the timer running as it was.
    ''' </summary>
    Private Sub timer_link_wait_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timer_link_wait.Tick
        MsgBox("Warning! There is a problem with the phone link. Check that the phone is connected to Nokia PC Suite then restart and retry.", MsgBoxStyle.Exclamation)

    End Sub

    Private Sub Timer_form_size_Tick_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer_form_size.Tick
        ' Location is the cursor minus the grab offset, so the grabbed point stays under the
        ' pointer, e.g. offset (30,10) and cursor (500,300) put the form at (470,290). Otherwise
        ' the bottom-right corner follows the cursor.
        If form_move = True Then
            ' = 1 then move form
            Me.Location = Windows.Forms.Cursor.Position - formmove_diff

        Else
            Me.Size = New Size(Windows.Forms.Cursor.Position.X - Me.Location.X, Windows.Forms.Cursor.Position.Y - Me.Location.Y)

        End If
    End Sub

    Private Sub MoveBar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MoveBar.MouseDown
        ' The offset is taken before the timer starts so the first tick does not jump the form.
        formmove_diff = Windows.Forms.Cursor.Position - Me.Location
        form_move = True
        Me.Timer_form_size.Start()

    End Sub

    Private Sub MoveBar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MoveBar.MouseUp
        ' Dragging lasts only while the mouse button is held.
        Me.Timer_form_size.Stop()

    End Sub

    Private Sub Form1_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.lv1.SelectedItems.Clear()

    End Sub
End Class
