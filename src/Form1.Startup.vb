' Startup and helper routines for the main form. On load it copies stored settings into the shared
' path, port and proxy fields and makes sure the four data directories exist. It then reads header
' records from netcast_header.dat into galHeader, trims the episode archive and, if phone sync is
' configured, starts the connect timer. getDuration estimates an MP3's play time in microseconds
' by sampling frame headers, and formatDuration turns that number into HH:mm:ss. ledger_lines and
' set_columns size, pad and colour the lv1 list view.
Imports System.Windows.Forms.Application
Imports System.Drawing.Color
Imports System.IO
Imports System.Windows.Forms
Imports System.IO.Ports

Partial Public Class Form1

    Private WithEvents serialPort As IO.Ports.SerialPort

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim check_header As New Netcast_header
        Dim netcastList As New ArrayList
        Dim init_done As Boolean = False
        Dim validation_done As Boolean = False
    
        ' Columns are sized before anything else so the list is laid out even if a later step
        ' exits the load early.
        set_columns()

        path_root = My.Settings.nx_root
        path_data = path_root & "\data\"
        path_netcasts = path_root & "\netcasts\"
        path_keep = path_root & "\netcasts_keep\"
        bt_port = My.Settings.nx_bt_port
        phone_drive = My.Settings.nx_ph_drive
        proxy_port = My.Settings.nx_pr_port
        proxy_addr = My.Settings.nx_pr_addr
        proxy_uid = My.Settings.nx_pr_uid
        proxy_pwd = My.Settings.nx_pr_pwd

        Try
            ' Scan gap is held in seconds, e.g. 1 day and 2 hours gives 86400 + 7200 = 93600; if
            ' either setting cannot be read, the Catch uses 4800.
            scan_gap_dbl = My.Settings.nx_gap_day * 86400
            scan_gap_dbl = scan_gap_dbl + (My.Settings.nx_gap_hour * 3600)

        Catch
            scan_gap_dbl = 4800
        End Try
        ' On first run the config dialog must set nx_init itself; if it is still False afterwards,
        ' End stops the whole application at once.
        If My.Settings.nx_init = False Then
            config_form.ShowDialog()
            If My.Settings.nx_init = False Then
                MsgBox("Warning! Setup is not complete. please try later. Will now exit", vbExclamation) : End
            End If
            ' init_done suppresses the validation prompt further down, so a first run is not asked
            ' for validation straight after setup.
            init_done = True
        End If

        ' All four paths hang off path_root, so each is checked and created separately; if any
        ' creation fails, Exit Sub skips header loading, trimming and the list display.
        If Not Directory.Exists(path_root) Or _
            Not Directory.Exists(path_data) Or _
            Not Directory.Exists(path_netcasts) Or _
            Not Directory.Exists(path_keep) Then

            MsgBox("ERROR! One or more of the data directories in " & path_root & " is missing. It will now be created for you but you may need to restore from a backup to recover the data.", vbCritical)
            If Not Directory.Exists(path_root) Then

                Try
                    Directory.CreateDirectory(path_root)

                Catch ex As Exception
                    MsgBox("ERROR! Unable to create directory: " & path_root, MsgBoxStyle.Critical) : Exit Sub

                End Try

            End If
            If Not Directory.Exists(path_data) Then
                Try
                    Directory.CreateDirectory(path_data)

                Catch ex As Exception
                    MsgBox("ERROR! Unable to create directory: " & path_data, MsgBoxStyle.Critical) : Exit Sub

                End Try

            End If
            If Not Directory.Exists(path_netcasts) Then
                Try
                    Directory.CreateDirectory(path_netcasts)

                Catch ex As Exception
                    MsgBox("ERROR! Unable to create directory: " & path_netcasts, MsgBoxStyle.Critical) : Exit Sub

                End Try

            End If
            If Not Directory.Exists(path_keep) Then

                Try
                    Directory.CreateDirectory(path_keep)

                Catch ex As Exception
                    MsgBox("ERROR! Unable to create directory: " & path_keep, MsgBoxStyle.Critical) : Exit Sub

                End Try

            End If


        End If

        Try
            Dim objReader As StreamReader = File.OpenText(path_data & "netcast_header.dat")

            ' Each header record is exactly eight lines in this fixed order; a short final record
            ' leaves the missing fields as Nothing.
            Do While objReader.Peek() >= 0

                check_header.netcast_url = objReader.ReadLine()
                check_header.title = objReader.ReadLine()
                check_header.description = objReader.ReadLine()
                check_header.last_cast_date = objReader.ReadLine()
                check_header.xml_type = objReader.ReadLine()
                check_header.activity_type = objReader.ReadLine()
                check_header.last_scan_date = objReader.ReadLine()
                check_header.owners = objReader.ReadLine()

                ' Three headers load freely; each further one is added only while
                ' nxValidate("check") passes, after one chance at Validate_form, and otherwise
                ' reading stops.
                If galHeader.Count >= 3 And Not nxValidate("check") Then
                    Validate_form.ShowDialog()
                    validation_done = True
                    If Not nxValidate("check") Then
                        Exit Do
                    End If
                End If

                galHeader.Add(check_header)

            Loop

            objReader.Close()

        Catch ex As FileNotFoundException

            ' A missing header file is treated as an empty collection, and the user is taken
            ' straight to adding a netcast.
            Add_netcast_form.ShowDialog()

        Catch ex As Exception
            MsgBox("Warning! There is a problem with the NetcastXpress data files. Please restore from backup to " & My.Settings.nx_root, MsgBoxStyle.Critical)
        End Try

        ' The validation prompt is shown here only if it was not already shown while reading and
        ' this was not a first-run setup.
        If Not nxValidate("check") And Not validation_done And Not init_done Then
            Validate_form.ShowDialog()
        End If

        trim_archive()

        ' Item-specific menu entries start hidden because nothing is selected yet.
        MoveDOWNToolStripMenuItem.Visible = False
        MoveUPToolStripMenuItem.Visible = False
        RemoveNETCASTToolStripMenuItem.Visible = False
        NetcastOptionsToolStripMenuItem.Visible = False
        PlayEpisodeToolStripMenuItem.Visible = False
        RemoveEpisodeToolStripMenuItem.Visible = False
        CloseToolStripMenuItem.Visible = False

        If Not My.Settings.nx_ph_update Or My.Settings.nx_ph_drive = "NONE" Then
            checkPhone.Checked = False
        End If

        ' The connect timer polls every 10 seconds, and only when a phone drive is set and phone
        ' updating is on; otherwise the checkbox is cleared above.
        If Not My.Settings.nx_ph_drive = "NONE" And My.Settings.nx_ph_update Then
            Timer_connect.Interval = 10000
            Timer_connect.Enabled = True
            sync_back.Image = My.Resources.sync_back_1
            lblSyncStatus.Text = ""
        End If

        ' Turns off WinForms' cross-thread access check, so controls touched from other threads do
        ' not raise an exception.
        CheckForIllegalCrossThreadCalls = False

        ' netcastList is still empty at this point; dispList is given the "Full" mode with it.
        dispList("Full", netcastList)

    End Sub

    Private Sub btnAddNetcast_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddNetcast.Click

        Add_netcast_form.Show()

    End Sub


    ''' <summary>
    ''' Returns the duration in microseconds as a string, "0" when the file is missing. It makes two
    ''' passes: the first finds which MPEG version/layer is most common near the middle of the file,
    ''' and the second averages bitrates of only that type.
    ''' </summary>
    Public Function getDuration(ByVal mp3File As String) As String

        Dim byte1 As Byte = 0
        Dim byte2 As Byte = 0
        Dim byte3 As Byte = 0
        Dim duration As Long = 0
        Dim fileSize As Long = 0
        Dim numFrames As Integer = 0
        Dim framePos As Long = 0
        Dim endPos As Long = 0
        Dim avgBitRate As Long = 0
        ' Bitrates in kbps indexed by the 4-bit bitrate index; indexes 0 and 15 are never used
        ' because such headers are rejected.
        Dim mpeg1Layer1Rates() As Integer = {0, 32, 64, 96, 128, 160, 192, 224, 256, 288, 320, 352, 384, 416, 448, 0}
        Dim mpeg1Layer2Rates() As Integer = {0, 32, 48, 56, 64, 80, 96, 112, 128, 160, 192, 224, 256, 320, 384, 0}
        Dim mpeg1Layer3Rates() As Integer = {0, 32, 40, 48, 56, 64, 80, 96, 112, 128, 160, 192, 224, 256, 320, 0}
        Dim mpeg2Layer1Rates() As Integer = {0, 32, 48, 56, 64, 80, 96, 112, 128, 144, 160, 176, 192, 224, 256, 0}
        Dim mpeg2Layer23Rates() As Integer = {0, 8, 16, 24, 32, 40, 48, 56, 64, 80, 96, 112, 128, 144, 160, 0}

        Dim mpegVersion As Integer = 0
        Dim layer As Integer = 0
        Dim bitRateIndex As Integer = 0
        Dim sampleIndex As Integer = 0
        Dim mpeg1Layer1Count As Integer = 0
        Dim mpeg1Layer2Count As Integer = 0
        Dim mpeg1Layer3Count As Integer = 0
        Dim mpeg2Layer1Count As Integer = 0
        Dim mpeg2Layer23Count As Integer = 0
        Dim maxCount As Integer = 0
        Dim startFound As Boolean = False
        Dim startPos As Long = 0
        Dim objFS As FileStream = Nothing

        getDuration = "0"

        Try
            fileSize = FileLen(mp3File)

            ' open file to scan and check bitrate
            objFS = New FileStream(mp3File, FileMode.Open, FileAccess.Read)

            ' Sampling starts at the file's midpoint and covers at most 150000 bytes, so e.g. a
            ' 1,000,000-byte file is scanned from 500000 to 650000.
            framePos = CLng(fileSize / 2)

            If framePos + 150000 > fileSize Then
                endPos = fileSize
            Else
                endPos = framePos + 150000
            End If

            objFS.Position = framePos
            Dim objReader As New BinaryReader(objFS)

            Do While objFS.Position < endPos
                byte1 = objReader.ReadByte
                byte2 = objReader.ReadByte
                ' A frame sync is byte 255 followed by a byte whose top four bits are all set.
                If byte1 = 255 And (byte2 And 240) = 240 Then
                    ' frame sync
                    byte3 = objReader.ReadByte
                    ' The version bits give 3 for MPEG-1 and 2 for MPEG-2; the layer bits give 3,
                    ' 2, 1 for Layers I, II, III, which is why layer 3 feeds the Layer1 counters.
                    mpegVersion = CInt((byte2 And 24) / 8)
                    layer = CInt((byte2 And 6) / 2)
                    bitRateIndex = CInt((byte3 And 240) / 16)
                    sampleIndex = CInt((byte3 And 12) / 4)

                    ' Headers with a reserved layer, free or bad bitrate, or reserved sample rate
                    ' are treated as false syncs.
                    If Not layer = 0 And Not bitRateIndex = 0 And Not bitRateIndex = 15 And Not sampleIndex = 3 Then
                        If mpegVersion = 3 And layer = 3 Then
                            mpeg1Layer1Count = mpeg1Layer1Count + 1
                        ElseIf mpegVersion = 3 And layer = 2 Then
                            mpeg1Layer2Count = mpeg1Layer2Count + 1
                        ElseIf mpegVersion = 3 And layer = 1 Then
                            mpeg1Layer3Count = mpeg1Layer3Count + 1
                        ElseIf mpegVersion = 2 And layer = 3 Then
                            mpeg2Layer1Count = mpeg2Layer1Count + 1
                        ElseIf mpegVersion = 2 And (layer = 2 Or layer = 1) Then
                            mpeg2Layer23Count = mpeg2Layer23Count + 1
                        End If

                        ' After three bytes are read, a valid header skips ahead 200 bytes; a
                        ' rejected one steps back 2, and a non-sync steps back 1, so scanning
                        ' resumes one byte after the last start.
                        objFS.Position = objFS.Position + 200
                    Else
                        objFS.Position = objFS.Position - 2
                    End If
                Else
                    ' not a frame sync, go back to next byte
                    objFS.Position = objFS.Position - 1
                End If

                ' DoEvents runs on every byte step so the UI keeps responding during the scan.
                DoEvents()

            Loop

            ' Closing the BinaryReader also closes objFS, which is why the file is opened again
            ' for the second pass.
            objReader.Close()

            ' figure out which is the max count
            If mpeg1Layer1Count > mpeg1Layer2Count And mpeg1Layer1Count > mpeg1Layer3Count And mpeg1Layer1Count > mpeg2Layer1Count And mpeg1Layer1Count > mpeg2Layer23Count Then
                maxCount = 1
            End If
            If mpeg1Layer2Count > mpeg1Layer1Count And mpeg1Layer2Count > mpeg1Layer3Count And mpeg1Layer2Count > mpeg2Layer1Count And mpeg1Layer2Count > mpeg2Layer23Count Then
                maxCount = 2
            End If
            If mpeg1Layer3Count > mpeg1Layer1Count And mpeg1Layer3Count > mpeg1Layer2Count And mpeg1Layer3Count > mpeg2Layer1Count And mpeg1Layer3Count > mpeg2Layer23Count Then
                maxCount = 3
            End If
            If mpeg2Layer1Count > mpeg1Layer1Count And mpeg2Layer1Count > mpeg1Layer2Count And mpeg2Layer1Count > mpeg1Layer3Count And mpeg2Layer1Count > mpeg2Layer23Count Then
                maxCount = 4
            End If
            If mpeg2Layer23Count > mpeg1Layer1Count And mpeg2Layer23Count > mpeg1Layer2Count And mpeg2Layer23Count > mpeg1Layer3Count And mpeg2Layer23Count > mpeg2Layer1Count Then
                maxCount = 5
            End If

            ' now average the bit rate
            objFS = New FileStream(mp3File, FileMode.Open, FileAccess.Read)
            framePos = CLng(fileSize / 2)

            If framePos + 150000 > fileSize Then
                endPos = fileSize
            Else
                endPos = framePos + 150000
            End If

            ' The second pass starts at byte 0 so the first valid header marks where audio begins;
            ' it then jumps to the midpoint to sample bitrates.
            objFS.Position = 0
            objReader = New BinaryReader(objFS)

            Do While objFS.Position < endPos
                byte1 = objReader.ReadByte
                byte2 = objReader.ReadByte
                If byte1 = 255 And (byte2 And 240) = 240 Then
                    ' frame sync
                    byte3 = objReader.ReadByte
                    mpegVersion = CInt((byte2 And 24) / 8)
                    layer = CInt((byte2 And 6) / 2)
                    bitRateIndex = CInt((byte3 And 240) / 16)
                    sampleIndex = CInt((byte3 And 12) / 4)

                    If Not layer = 0 And Not bitRateIndex = 0 And Not bitRateIndex = 15 And Not sampleIndex = 3 Then
                        If mpegVersion = 3 And layer = 3 And maxCount = 1 Then
                            avgBitRate = avgBitRate + mpeg1Layer1Rates(bitRateIndex)
                            numFrames = numFrames + 1
                        ElseIf mpegVersion = 3 And layer = 2 And maxCount = 2 Then
                            avgBitRate = avgBitRate + mpeg1Layer2Rates(bitRateIndex)
                            numFrames = numFrames + 1
                        ElseIf mpegVersion = 3 And layer = 1 And maxCount = 3 Then
                            avgBitRate = avgBitRate + mpeg1Layer3Rates(bitRateIndex)
                            numFrames = numFrames + 1
                        ElseIf mpegVersion = 2 And layer = 3 And maxCount = 4 Then
                            avgBitRate = avgBitRate + mpeg2Layer1Rates(bitRateIndex)
                            numFrames = numFrames + 1
                        ElseIf mpegVersion = 2 And (layer = 2 Or layer = 1) And maxCount = 5 Then
                            avgBitRate = avgBitRate + mpeg2Layer23Rates(bitRateIndex)
                            numFrames = numFrames + 1
                        End If
                        ' skip ahead 200 bytes to the next frame sync (average 209 bytes for 64kb and 11kHz file)
                        objFS.Position = objFS.Position + 200
                        ' startPos is about 203 bytes past the first valid header, which is later
                        ' subtracted from the file size to leave out leading tag data.
                        If Not startFound Then
                            startPos = objFS.Position()
                            objFS.Position = framePos
                            startFound = True
                        Else
                            objFS.Position = objFS.Position + 200
                        End If
                    Else
                        ' not a frame sync, go back to next byte
                        objFS.Position = objFS.Position - 2
                    End If
                Else
                    ' not a frame sync, go back to next byte
                    objFS.Position = objFS.Position - 1
                End If

                DoEvents()

            Loop

            objReader.Close()

        Catch err As FileNotFoundException
            ' An exception before the result is computed, including reading past the end of the
            ' file, falls to the next Catch, which estimates assuming 64 kbps.
            getDuration = "0" : Exit Function

        Catch ex As Exception
            'no bitrate info
            If objFS IsNot Nothing Then objFS.Close()
            ' bits / 64 gives milliseconds, then seconds, then microseconds: a 4,800,000-byte file
            ' gives 38,400,000 / 64 = 600,000 ms, which is 600,000,000.
            duration = CLng((fileSize * 8 / 64) / 1000 * 1000000)

            getDuration = duration.ToString
            Exit Function

        End Try

        'return the result
        Try
            ' With numFrames at 0 the division cannot be stored in a Long, so the empty Catch
            ' leaves the result at "0".
            avgBitRate = avgBitRate / numFrames
            ' Dividing by 8 and multiplying back rounds the average to a multiple of 8 kbps, e.g.
            ' 126.4 becomes 126, then 15.75 rounds to 16, giving 128.
            avgBitRate = avgBitRate / 8
            avgBitRate = avgBitRate * 8

            fileSize = fileSize - startPos

            ' E.g. 5,760,000 bytes after startPos at 128 kbps gives 46,080,000 / 128 = 360,000 ms,
            ' returned as 360000000.
            duration = CLng(((fileSize * 8) / avgBitRate) / 1000 * 1000000)

            getDuration = duration.ToString
        Catch
        End Try

    End Function

    ''' <summary>
    ''' Converts a microsecond count to HH:mm:ss by adding its seconds to midnight, e.g. "360000000"
    ''' gives "00:06:00"; unparsable input gives "00:00:00", and 24 hours or more wraps because HH
    ''' is the hour of day.
    ''' </summary>
    Public Function formatDuration(ByVal rawDuration As String) As String

        Dim strDuration As String = "00:00:00"
        Dim datDuration As Date = "00:00:00 AM"

        Try
            datDuration = datDuration.AddSeconds(Val(rawDuration) / 1000000)
            strDuration = datDuration.ToString("HH:mm:ss")
        Catch
        End Try

        Return strDuration

    End Function

    ''' <summary>
    ''' Rewrites the archive file so that each netcast named in the header file keeps at most its
    ''' last 100 entries; entries for netcasts not in the header are not written back.
    ''' </summary>
    Public Function trim_archive() As VariantType

        Dim netcastTitles As New ArrayList
        Dim allEntries As New ArrayList
        Dim i As Integer = 0
        Dim objReader As StreamReader
        Dim netcast_content As Netcast_archive
        Dim objwriter As StreamWriter
        Dim netcast_title As String = ""
        Dim keptEntries As New ArrayList

        ' Returns Null without touching the archive when the header file is missing or unreadable,
        ' or holds no titles.
        If Not File.Exists(path_data & "netcast_header.dat") Then Return VariantType.Null

        Try
            objReader = File.OpenText(path_data & "netcast_header.dat")

            Do While objReader.Peek() >= 0

                ' Only the second line of each eight-line header record, the title, is used here.
                objReader.ReadLine()
                netcast_title = objReader.ReadLine()
                objReader.ReadLine()
                objReader.ReadLine()
                objReader.ReadLine()
                objReader.ReadLine()
                objReader.ReadLine()
                objReader.ReadLine()
                netcastTitles.Add(netcast_title)

            Loop

            objReader.Close()

        Catch ex As Exception
            Return VariantType.Null

        End Try

        If netcastTitles.Count = 0 Then Return VariantType.Null

        ' A missing archive is created empty, since there is nothing to trim.
        If Not File.Exists(path_data & old_netcasts) Then
            File.CreateText(path_data & old_netcasts).Close()
            Return VariantType.Null
        End If

        Try
            objReader = File.OpenText(path_data & old_netcasts)

            Do While objReader.Peek() >= 0

                netcast_content.netcast = objReader.ReadLine()
                netcast_content.title = objReader.ReadLine()
                netcast_content.file_name = objReader.ReadLine()
                ' Reading stops at the first record whose file name is not an .mp3; it and
                ' anything after it are absent from the rewritten file.
                If Not netcast_content.file_name.ToLower.EndsWith(".mp3") Then Exit Do
                allEntries.Add(netcast_content)

            Loop

            objReader.Close()

        Catch ex As Exception

        End Try

        Try
            If allEntries.Count = 0 Then
                File.CreateText(path_data & old_netcasts).Close()
                Return VariantType.Null
            End If

            ' Reversing puts the newest entries first, so the first 100 matches per title are the
            ' most recent.
            allEntries.Reverse()

            For Each netcast_title In netcastTitles

                i = 0

                For Each netcast_content In allEntries

                    If netcast_content.netcast.Equals(netcast_title) Then
                        i = i + 1
                        If i <= 100 Then
                            keptEntries.Add(netcast_content)
                        End If
                    End If

                Next

            Next

            ' After this reverse the entries are grouped by netcast in reverse header order, each
            ' group oldest first.
            keptEntries.Reverse()

        Catch
        End Try

        Try
            ' CreateText truncates the archive, so only keptEntries remain afterwards.
            objwriter = File.CreateText(path_data & old_netcasts)
            Try
                For Each netcast_content In keptEntries
                    objwriter.WriteLine(netcast_content.netcast)
                    objwriter.WriteLine(netcast_content.title)
                    objwriter.WriteLine(netcast_content.file_name)
                Next

                objwriter.Close()

            Catch ex As Exception
                objwriter.Close()
            End Try

        Catch ex As Exception
        End Try

    End Function


    ''' <summary>
    ''' Waits at least mills + 1 milliseconds in 1 ms sleeps, pumping messages between them so the
    ''' form stays responsive; always returns True.
    ''' </summary>
    Public Function sleep_do(ByVal mills As Integer) As Boolean

        Dim i As Integer = 0
        For i = 0 To mills
            Threading.Thread.Sleep(1)
            DoEvents()
        Next

        Return True

    End Function

    ''' <summary>
    ''' Pads lv1 with blank rows to fill its visible height and alternates row colours, then sizes
    ''' the ListScroll bar to match.
    ''' </summary>
    Public Function ledger_lines() As VariantType

        Dim i As Integer = 0
        Dim item As ListViewItem
        Dim viewable_item_height As Integer = 0
        Dim viewable_item_count As Integer = 0
        Dim ledger_tinted As Boolean = True

        If lv1.Items.Count = 0 Then Exit Function

        Try
            lv1.BeginUpdate()

            ' Rows that fit = visible height below the top row / row height, e.g. (400 - 20) / 17
            ' = 22.35, stored as 22.
            viewable_item_height = lv1.Height - lv1.TopItem.Position.Y
            viewable_item_count = viewable_item_height / lv1.TopItem.Bounds.Height

            ' Blank padding rows from an earlier call are removed from the end first, so the list
            ' is not padded twice.
            Do Until lv1.Items(lv1.Items.Count - 1).Text.Length <> 0
                lv1.Items(lv1.Items.Count - 1).Remove()
            Loop

            Do Until lv1.Items.Count >= viewable_item_count
                lv1.Items.Add("")
            Loop

            For i = 0 To lv1.Items.Count - 1

                item = lv1.Items(i)

                ' Row 0 gets the tinted colour and rows alternate from there, padding rows
                ' included.
                If ledger_tinted Then
                    item.BackColor = Color.FromArgb(239, 236, 188)
                    ledger_tinted = False
                Else
                    item.BackColor = Color.White
                    ledger_tinted = True
                End If

            Next

            lv1.Update()
            lv1.EndUpdate()

            ListScroll.Height = lv1.Height
            ListScroll.Width = SystemInformation.VerticalScrollBarWidth
            ListScroll.Top = lv1.Location.Y
            ' ListScroll sits at the list's right edge, one pixel inside it, over where the native
            ' vertical scroll bar would be.
            ListScroll.Left = lv1.Right - (SystemInformation.VerticalScrollBarWidth + 1)

            If lv1.Items.Count <= viewable_item_count Then
                ListScroll.Visible = False
            Else
                ListScroll.Visible = True
                ' The scroll bar is shown only when there are more rows than fit, e.g. 30 items
                ' with 22 visible gives Maximum 9.
                ListScroll.Maximum = lv1.Items.Count - viewable_item_count + 1
            End If

        Catch
        End Try

    End Function

    ''' <summary>
    ''' Splits lv1's width 30:8:6:6 out of 74 across the first four columns, e.g. 740 gives 300, 80,
    ''' 60 and 60.
    ''' </summary>
    Public Function set_columns() As VariantType

        Try
            lv1.Columns(0).Width = lv1.Width * 30 / 74
            lv1.Columns(1).Width = lv1.Width * 8 / 74
            lv1.Columns(2).Width = lv1.Width * 6 / 74
            lv1.Columns(3).Width = lv1.Width * 6 / 74
            ' The last column takes what is left after 4 pixels and a scroll bar width, e.g. 740 -
            ' (500 + 4 + 17) = 219 with a 17-pixel bar.
            lv1.Columns(4).Width = lv1.Width - (lv1.Columns(0).Width + lv1.Columns(1).Width + lv1.Columns(2).Width + lv1.Columns(3).Width + 4 + SystemInformation.VerticalScrollBarWidth)

        Catch
        End Try

    End Function


End Class
