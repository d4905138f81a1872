Imports System.IO
Imports System.Runtime.InteropServices

Partial Public Class Form1

#Region "Sync"

    ''' <summary>
    ''' Handles every chunk that arrives on the serial link from the phone and treats it as one
    ''' command of a text protocol in which each command starts with the prefix "PFR1955.". Each
    ''' branch does its work and then writes a reply that moves the phone to its next step. The
    ''' phase order is INIT, then SYNC (the phone reports what it holds), then AART/RART (album
    ''' art), then NEWL/NEXT/REXT (record fields), then FILE (copying files). State carries from one
    ''' event to the next in form fields such as phoneItem, new_recs, newrecsIndex and aa_ind.
    ''' </summary>
    Private Sub port_DataReceived( _
       ByVal sender As Object, _
       ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) _
       Handles serialPort.DataReceived

        ' Static, so the list keeps its contents across DataReceived events. SYNCT fills it from
        ' netcast_header.dat, and NEXT5 reads it later to decide whether an episode gets the "#K"
        ' keep flag. If no SYNCT has run since the program started, it stays empty and no keep
        ' flag is added.
        Static nc_header As System.Collections.ArrayList = New System.Collections.ArrayList
        Dim fFolderInfo As CONADefinitions.CONAPI_FOLDER_INFO2
        Dim header_ar As Netcast_header
        Dim recs_ar As Netcast_items
        Dim newWriter As StreamWriter
        Dim deviceCount As Integer = 0
        ' Passed unchanged to every CONAOpenFS call in this handler, together with the serial
        ' number found during INIT1.
        Dim transportType As Integer = 1
        Dim d_index As Integer = 0
        Dim lpFileInfo As IntPtr = IntPtr.Zero
        Dim recs_ar_pc As New ArrayList
        Dim sendText As String = ""
        Dim check_dup As Boolean = False
        Dim count As Integer = 0
        Dim content As CONADefinitions.CONAPI_FOLDER_CONTENT
        Dim lpContent As IntPtr = IntPtr.Zero
        Dim rc As Integer
        Dim ret As Integer
        Dim deviceID As Integer
        Dim lpCurrentDevice As Long
        Dim pDevice As IntPtr
        Dim curDevice As CONADefinitions.CONAPI_DEVICE
        Dim fi As FileInfo
        Dim recs_sr As StreamReader
        Dim s As String


        ' Waits in 1 ms steps while a partial command is buffered, until at least expectedSize
        ' bytes are present. When nothing is buffered the loop is skipped, and whatever
        ' ReadExisting returns is handled as it is.
        While ((serialPort.BytesToRead > 0) And (serialPort.BytesToRead < expectedSize))
            System.Threading.Thread.Sleep(1)
        End While

        ' Commands are matched against the whole chunk read here. A reply that arrives split
        ' across events, or two commands that arrive together, will not match the exact "="
        ' comparisons below.
        receivedText = serialPort.ReadExisting()

        ' A keep-alive ping needs no reply and changes no state.
        If receivedText = "PFR1955.PINGA" Then
            Exit Sub
        End If


        ' Handshake. Initialises the connectivity API, waits for a device to appear, records its
        ' serial number and checks that its file system opens. The reply is INIT1 on success or
        ' INITX on failure.
        If receivedText = "PFR1955.INIT1" Then

            ' Set before any device work, so it is already true even if the checks below reject
            ' the connection.
            conn_ok = True
            sleep_do(5)

            Try
                ret = ConnAPI.CONAInitialize(11, "Nokia", Nothing)
                ret = CONADeviceManagement.CONAOpenDM(m_hDMHandle)
                ' Polls once per second with no upper limit, so the handler blocks until at least
                ' one device is registered.
                Do While deviceCount = 0
                    ret = CONADeviceManagement.CONAGetDeviceCount(m_hDMHandle, deviceCount)
                    System.Threading.Thread.Sleep(1000)
                Loop
                ' Reads the count again after the wait, so a second device that appeared during
                ' the last sleep is still caught by the check below.
                ret = CONADeviceManagement.CONAGetDeviceCount(m_hDMHandle, deviceCount)

                ' Exactly one device is required, because only the first entry of the device list
                ' is read below and its serial number is used for every later file-system call.
                If deviceCount > 1 Then
                    MsgBox("Warning! There is more than one Nokia device connected to Nokia PC Suite. Please disconnect the additional device(s) and retry.", vbExclamation)
                    closeComm()
                    lblSyncStatus.Text = ""
                    Exit Sub
                End If

                ' Unmanaged room for one CONAPI_DEVICE record, which CONAGetDevices fills. The
                ' pointer is then cast back to the managed structure.
                buffer = Marshal.AllocHGlobal(1 * Marshal.SizeOf(GetType(CONADefinitions.CONAPI_DEVICE)))
                ret = CONADeviceManagement.CONAGetDevices(m_hDMHandle, 1, buffer)
                ' Address of element 0 of the device array: the base address plus 0 times the
                ' structure size.
                lpCurrentDevice = buffer.ToInt64 + 0 * Marshal.SizeOf(GetType(CONADefinitions.CONAPI_DEVICE))
                pDevice = CType(lpCurrentDevice, IntPtr)
                curDevice = CType(Marshal.PtrToStructure(pDevice, GetType(CONADefinitions.CONAPI_DEVICE)), CONADefinitions.CONAPI_DEVICE)
                ' serialNumber is kept in a form field and used by every later CONAOpenFS call in
                ' this handler, including those in SYNCT and FILE1.
                serialNumber = curDevice.pstrSerialNumber

                ' Opening the phone file system here only tests that it can be reached. The handle
                ' is closed again below whether the test succeeded or not.
                rc = CONAFileSystem.CONAOpenFS(serialNumber, transportType, hFS, deviceID)

                If rc = CONA_OK Then
                    serialPort.Write("PFR1955.INIT1")
                Else
                    serialPort.Write("PFR1955.INITX")
                    closeComm()
                End If

                rc = CONAFileSystem.CONACloseFS(hFS)
            Catch ex As Exception
                MsgBox("There is a problem with the phone link. Check that the phone is connected to Nokia PC Suite then restart and retry.", vbExclamation)
                Exit Sub
            End Try

            ' check_sync is set to -1 while a command is being handled and back to 0 once its
            ' reply has been written.
            check_sync = 0

        End If

        ' Start of a sync. Clears the phone-side record list that the SYNC1 to SYNC6 fields will
        ' fill, and answers SYNCI only when the local new-episodes data file exists. Otherwise it
        ' answers SYNCX and closes the link.
        If receivedText = "PFR1955.SYNCI" Then
            check_sync = -1

            lblSyncStatus.Text = "Updating Playlist"

            alPhone_recs.Clear()

            ' Waits until lock_new_nc is clear, then takes it. Both branches below release it
            ' before any reply is sent.
            While lock_new_nc = True
                sleep_do(100)
            End While

            lock_new_nc = True
            If IO.File.Exists(path_data & new_netcasts) = False Then

                serialPort.Write("PFR1955.SYNCX")
                closeComm()
                lock_new_nc = False
                Exit Sub
            Else
                lock_new_nc = False
                serialPort.Write("PFR1955.SYNCI")
                check_sync = 0
            End If

        ElseIf receivedText.StartsWith("PFR1955.SYNC1") Then
            check_sync = -1

            ' Keeps reading until the three-digit length field has fully arrived.
            While receivedText.Length < expectedSize + 3
                receivedText = receivedText & serialPort.ReadExisting()
                System.Threading.Thread.Sleep(1)
            End While

            ' Val turns the three digits into a count, and non-numeric text gives 0 (an empty
            ' field). If expectedSize were 13, the text "PFR1955.SYNC1005Hello" would give count 5
            ' from "005" and the value "Hello".
            count = Val(receivedText.Substring(expectedSize, 3))

            ' Keeps reading until the whole field of count characters has arrived, so the
            ' Substring below does not run past the end.
            While receivedText.Length < expectedSize + 3 + count
                receivedText = receivedText & serialPort.ReadExisting()
                System.Threading.Thread.Sleep(1)
            End While

            ' The phone sends the netcast and file names in the cleaned form that cleanStr
            ' produces. SYNCT compares them against cleaned PC values for that reason.
            phoneItem.netcast = receivedText.Substring(expectedSize + 3, count)
            serialPort.Write("PFR1955.SYNC1")
            check_sync = 0

        ElseIf receivedText.StartsWith("PFR1955.SYNC2") Then
            check_sync = -1

            While receivedText.Length < expectedSize + 3
                receivedText = receivedText & serialPort.ReadExisting()
                System.Threading.Thread.Sleep(1)
            End While

            count = Val(receivedText.Substring(expectedSize, 3))

            While receivedText.Length < expectedSize + 3 + count
                receivedText = receivedText & serialPort.ReadExisting()
                System.Threading.Thread.Sleep(1)
            End While

            phoneItem.title = receivedText.Substring(expectedSize + 3, count)
            serialPort.Write("PFR1955.SYNC2")
            check_sync = 0

        ElseIf receivedText.StartsWith("PFR1955.SYNC3") Then
            check_sync = -1

            While receivedText.Length < expectedSize + 3
                receivedText = receivedText & serialPort.ReadExisting()
                System.Threading.Thread.Sleep(1)
            End While

            count = Val(receivedText.Substring(expectedSize, 3))

            While receivedText.Length < expectedSize + 3 + count
                receivedText = receivedText & serialPort.ReadExisting()
                System.Threading.Thread.Sleep(1)
            End While

            phoneItem.file_name = receivedText.Substring(expectedSize + 3, count)
            serialPort.Write("PFR1955.SYNC3")
            check_sync = 0

        ElseIf receivedText.StartsWith("PFR1955.SYNC4") Then
            check_sync = -1

            While receivedText.Length < expectedSize + 3
                receivedText = receivedText & serialPort.ReadExisting()
                System.Threading.Thread.Sleep(1)
            End While

            count = Val(receivedText.Substring(expectedSize, 3))

            While receivedText.Length < expectedSize + 3 + count
                receivedText = receivedText & serialPort.ReadExisting()
                System.Threading.Thread.Sleep(1)
            End While

            phoneItem.pub_date = receivedText.Substring(expectedSize + 3, count)
            serialPort.Write("PFR1955.SYNC4")
            check_sync = 0

        ElseIf receivedText.StartsWith("PFR1955.SYNC5") Then
            check_sync = -1

            While receivedText.Length < expectedSize + 3
                receivedText = receivedText & serialPort.ReadExisting()
                System.Threading.Thread.Sleep(1)
            End While

            count = Val(receivedText.Substring(expectedSize, 3))

            While receivedText.Length < expectedSize + 3 + count
                receivedText = receivedText & serialPort.ReadExisting()
                System.Threading.Thread.Sleep(1)
            End While

            phoneItem.status = receivedText.Substring(expectedSize + 3, count)
            serialPort.Write("PFR1955.SYNC5")
            check_sync = 0

        ElseIf receivedText.StartsWith("PFR1955.SYNC6") Then
            check_sync = -1

            While receivedText.Length < expectedSize + 3
                receivedText = receivedText & serialPort.ReadExisting()
                System.Threading.Thread.Sleep(1)
            End While

            count = Val(receivedText.Substring(expectedSize, 3))

            While receivedText.Length < expectedSize + 3 + count
                receivedText = receivedText & serialPort.ReadExisting()
                System.Threading.Thread.Sleep(1)
            End While


            ' duration is the last of the six fields. Once it is set, the assembled phoneItem is
            ' added to alPhone_recs, and the next SYNC1 starts overwriting phoneItem for the next
            ' episode.
            phoneItem.duration = receivedText.Substring(expectedSize + 3, count)
            alPhone_recs.Add(phoneItem)
            serialPort.Write("PFR1955.SYNC6")
            check_sync = 0

        ElseIf receivedText = "PFR1955.SYNCT" Then
            check_sync = -1

            Dim sr As StreamReader
            Dim oldWriter As StreamWriter

            Try

                ' Takes lock_nc_header for the header reload. It is released on the
                ' FileNotFoundException exit and again after the Try.
                While lock_nc_header = True
                    sleep_do(100)
                End While

                lock_nc_header = True
                nc_header.Clear()

                ' netcast_header.dat holds eight lines per netcast. The loop assumes the line
                ' count is a whole multiple of eight. Near the end of a truncated file, ReadLine
                ' returns Nothing, which is stored as is.
                sr = File.OpenText(path_data & "netcast_header.dat")

                While (sr.Peek() >= 0)
                    header_ar.netcast_url = sr.ReadLine()
                    header_ar.title = sr.ReadLine()
                    header_ar.description = sr.ReadLine()
                    header_ar.last_cast_date = sr.ReadLine()
                    header_ar.xml_type = sr.ReadLine()
                    header_ar.activity_type = sr.ReadLine()
                    header_ar.last_scan_date = sr.ReadLine()
                    header_ar.owners = sr.ReadLine()
                    nc_header.Add(header_ar)
                End While

                sr.Close()

            Catch ex As FileNotFoundException
                MsgBox("Warning! There is a problem with the NetcastXpress data files. Please restore from backup to " & My.Settings.nx_root, MsgBoxStyle.Critical)
                lock_nc_header = False
                Exit Sub
            Catch ex As Exception
                MsgBox("Warning! There is a problem with the NetcastXpress data files. Please restore from backup to " & My.Settings.nx_root, MsgBoxStyle.Critical)
            End Try

            lock_nc_header = False

            While lock_new_nc = True
                sleep_do(100)
            End While

            lock_new_nc = True

            recs_ar_pc.Clear()

            Try

                ' The PC's new-episodes file holds six lines per episode, in the same order as the
                ' SYNC1 to SYNC6 fields.
                sr = File.OpenText(path_data & new_netcasts)

                While (sr.Peek() >= 0)
                    recs_ar.netcast = sr.ReadLine()
                    recs_ar.title = sr.ReadLine()
                    recs_ar.file_name = sr.ReadLine()
                    recs_ar.pub_date = sr.ReadLine()
                    recs_ar.status = sr.ReadLine()
                    recs_ar.duration = sr.ReadLine()
                    recs_ar_pc.Add(recs_ar)
                End While

                sr.Close()

            Catch ex As Exception
                MsgBox("Warning! There is a problem with the NetcastXpress data files. Please restore from backup to " & My.Settings.nx_root, MsgBoxStyle.Critical)
                serialPort.Write("PFR1955.SYNCX")
                closeComm()
                lock_new_nc = False
                Exit Sub
            End Try

            ' Matches each phone episode to a PC record by its cleaned netcast name and cleaned
            ' file name. On a match, the PC keeps its own netcast, title, file name and publish
            ' date, and takes the phone's status and duration. For example, a phone record with
            ' status "#SP" turns the PC record into one that the rewrite loop below removes.
            For Each phoneRec In alPhone_recs
                phoneItem = phoneRec
                check_dup = False
                For i = 0 To recs_ar_pc.Count - 1
                    recs_ar = recs_ar_pc.Item(i)
                    If (cleanStr(recs_ar.netcast, "title").Equals(phoneItem.netcast)) And (cleanStr(recs_ar.file_name, "file").Equals(phoneItem.file_name)) Then
                        phoneItem.netcast = recs_ar.netcast
                        phoneItem.title = recs_ar.title
                        phoneItem.file_name = recs_ar.file_name
                        phoneItem.pub_date = recs_ar.pub_date
                        ' The record is written back into the list by index, so the changed copy
                        ' is the one the rewrite loop sees.
                        recs_ar_pc.Item(i) = phoneItem

                        check_dup = True
                    End If
                Next
                ' A phone episode with no PC record is deleted from the phone: first the file,
                ' then its netcast folder. The matching local file is also deleted when it exists.
                ' Errors are swallowed so one bad entry does not stop the sync.
                If check_dup = False Then
                    Try
                        rc = CONAFileSystem.CONAOpenFS(serialNumber, transportType, hFS, deviceID)
                        rc = CONAFileSystem.CONADeleteFile(hFS, cleanStr(phoneItem.file_name, "file"), "\\" & phone_drive & "\" & phone_data_dir & "\" & cleanStr(phoneItem.netcast, "file"))
                        rc = CONAFileSystem.CONADeleteFolder(hFS, cleanStr(phoneItem.netcast, "file"), 0, "\\" & phone_drive & "\" & phone_data_dir)
                        rc = CONAFileSystem.CONACloseFS(hFS)
                        Dim localEpisode As String = path_netcasts & phoneItem.netcast & "\" & phoneItem.file_name
                        ' Deletes the file only when its resolved path lies under path_netcasts.
                        ' Names from the phone that would resolve outside that folder are left
                        ' alone.
                        If IsInsideFolder(path_netcasts, localEpisode) AndAlso IO.File.Exists(localEpisode) = True Then
                            IO.File.Delete(localEpisode)
                        End If
                    Catch ex As Exception
                    End Try
                End If

            Next

            Try

                ' CreateText truncates the file, so every record that should survive has to be
                ' written again inside this loop.
                newWriter = IO.File.CreateText(path_data & new_netcasts)

                For Each pcRec In recs_ar_pc
                    recs_ar = pcRec

                    ' A record whose status contains "#SP" is removed. It is deleted from the
                    ' phone, copied to the keep folder when keeping applies, deleted locally, and
                    ' logged to the old-episodes file instead of being written back.
                    If recs_ar.status.IndexOf("#SP") > -1 Then

                        rc = CONAFileSystem.CONAOpenFS(serialNumber, transportType, hFS, deviceID)
                        rc = CONAFileSystem.CONADeleteFile(hFS, cleanStr(recs_ar.file_name, "file"), "\\" & phone_drive & "\" & phone_data_dir & "\" & cleanStr(recs_ar.netcast, "file"))
                        rc = CONAFileSystem.CONADeleteFolder(hFS, cleanStr(recs_ar.netcast, "file"), 0, "\\" & phone_drive & "\" & phone_data_dir)
                        rc = CONAFileSystem.CONACloseFS(hFS)

                        For Each headerRec In nc_header

                            header_ar = headerRec

                            ' Keeping applies when the netcast's header marks it with "KEEPY", or
                            ' when the record's own status carries "#K". Header titles and record
                            ' netcast names must match exactly.
                            If header_ar.title.Equals(recs_ar.netcast) AndAlso (header_ar.activity_type.IndexOf("KEEPY") > -1 Or recs_ar.status.IndexOf("#K") > -1) Then

                                If System.IO.Directory.Exists(path_keep & recs_ar.netcast) = False Then
                                    System.IO.Directory.CreateDirectory(path_keep & recs_ar.netcast)
                                End If

                                ' Get rid of illegal characters for file names and directory paths. 
                                Const illegalStuff2 As String = "[\n\x5c\x2f\x3a\x2a\x3f\x22\x3c\x3e\x7c]"
                                Dim keepName As String = ""
                                Dim keepBase As String = ""
                                keepName = System.Text.RegularExpressions.Regex.Replace(recs_ar.title, illegalStuff2, "")
                                ' The kept name is the episode title with the pattern's characters
                                ' removed, cut to 80 characters, with spaces turned into
                                ' underscores. For example, "My Show: Part 1" becomes
                                ' "My_Show_Part_1" if the colon is among the removed characters.
                                If keepName.Length > 80 Then
                                    keepName = keepName.Substring(0, 80)
                                End If
                                keepName = Replace(keepName, " ", "_")
                                keepBase = keepName


                                ' header_ar.title equals recs_ar.netcast here, so this checks the
                                ' same folder the copy below writes to. On a clash, the name
                                ' becomes its first 30 characters plus "_" and the current time.
                                ' That text depends on the culture and is cleaned again with the
                                ' same pattern before ".mp3" is added.
                                If IO.File.Exists(path_keep & header_ar.title & "\" & keepName & ".mp3") = True Then
                                    keepName = keepName.Substring(0, Math.Min(30, keepName.Length)) & "_" & Now()
                                    keepName = System.Text.RegularExpressions.Regex.Replace(keepName, illegalStuff2, "")
                                    keepName = keepName & ".mp3"
                                Else
                                    keepName = keepBase & ".mp3"
                                End If

                                Try
                                    ' The final argument True lets the copy overwrite an existing
                                    ' file of that name.
                                    System.IO.File.Copy(path_netcasts & recs_ar.netcast & "\" & recs_ar.file_name, path_keep & recs_ar.netcast & "\" & keepName, True)
                                Catch ex As Exception
                                    MsgBox("Warning! Unable to copy keep file to keep directory", vbExclamation)
                                End Try

                            End If
                        Next

                        Try
                            System.IO.File.Delete(path_netcasts & recs_ar.netcast & "\" & recs_ar.file_name)
                        Catch ex As Exception
                        End Try

                        ' Each removed episode adds three lines to the old-episodes log: netcast,
                        ' title and file name.
                        oldWriter = File.AppendText(path_data & old_netcasts)
                        oldWriter.WriteLine(recs_ar.netcast)
                        oldWriter.WriteLine(recs_ar.title)
                        oldWriter.WriteLine(recs_ar.file_name)
                        oldWriter.Close()

                    Else
                        ' A record still marked "#SX" (to be sent) whose local file has gone is
                        ' switched to "#SF01". The NEWL1 and FILE1 steps skip records marked
                        ' "#SF".
                        If System.IO.File.Exists(path_netcasts & recs_ar.netcast & "\" & recs_ar.file_name) = False AndAlso recs_ar.status.IndexOf("#SX") > -1 Then
                            recs_ar.status = Replace(recs_ar.status, "#SX", "#SF01")
                        End If
                        newWriter.WriteLine(recs_ar.netcast)
                        newWriter.WriteLine(recs_ar.title)
                        newWriter.WriteLine(recs_ar.file_name)
                        newWriter.WriteLine(recs_ar.pub_date)
                        newWriter.WriteLine(recs_ar.status)
                        newWriter.WriteLine(recs_ar.duration)
                    End If
                Next

                newWriter.Close()

            Catch ex As Exception

                ' Closes the partly written file so it is not left open. Its contents stay
                ' whatever was written before the error.
                Try
                    If newWriter IsNot Nothing Then newWriter.Close()
                Catch
                End Try
                serialPort.Write("PFR1955.SYNCX")
                closeComm()
                lock_nc_archive = False
                lock_new_nc = False
                Exit Sub

            End Try

            serialPort.Write("PFR1955.SYNCT")

            check_sync = 0

            lock_nc_archive = False
            lock_new_nc = False

        ElseIf receivedText = "PFR1955.AARTR" Then
            check_sync = -1

            aa_netcasts.Clear()

            While lock_new_nc = True
                sleep_do(100)
            End While

            lock_new_nc = True

            Try

                recs_sr = IO.File.OpenText(path_data & new_netcasts)

                While (recs_sr.Peek() >= 0)
                    s = recs_sr.ReadLine()
                    If aa_netcasts.Contains(s) = False Then
                        aa_netcasts.Add(s)
                    End If
                    ' Skips the other five lines of the record: aa_ind counts 0 to 4, so five
                    ' ReadLine calls are made. Together with the name read above, that is six
                    ' lines.
                    aa_ind = 0
                    Do
                        recs_sr.ReadLine()
                        aa_ind = aa_ind + 1
                    Loop Until aa_ind > 4

                End While

                recs_sr.Close()

            Catch ex As Exception

            End Try

            lock_new_nc = False

            lblSyncStatus.Text = "Sending Album Art"

            If aa_netcasts.Count > 0 Then
                aa_ind = 0
                ' aa_on_title_flag switches between sending a netcast title and sending its image.
                ' It starts on the title, and aa_ind is the position in aa_netcasts.
                aa_on_title_flag = True
                serialPort.Write("PFR1955.AARTY")
                check_sync = 0

            Else
                serialPort.Write("PFR1955.AARTN")
            End If


        ElseIf receivedText = "PFR1955.AARTN" Then
            check_sync = -1

            While lock_aa_gif
                sleep_do(100)
            End While

            lock_aa_gif = True

            ' This search runs only while aa_on_title_flag is True. On the image turn, the loop
            ' does not run, and album_art still holds the bytes read on the title turn.
            While aa_ind < aa_netcasts.Count And aa_on_title_flag = True
                Try
                    album_art = My.Computer.FileSystem.ReadAllBytes(path_netcasts + aa_netcasts.Item(aa_ind) + "\small_aa.gif")
                Catch ex As Exception
                    aa_ind = aa_ind + 1
                    Continue While
                End Try

                Exit While
            End While

            lock_aa_gif = False

            If aa_ind < aa_netcasts.Count Then

                If aa_on_title_flag = True Then

                    s = aa_netcasts.Item(aa_ind)
                    ' A title of 12 characters after cleaning is announced as "00012".
                    serialPort.Write(cleanStr(s, "title").Length.ToString("00000"))

                Else
                    serialPort.Write(album_art.Length.ToString("00000"))
                End If
            Else
                ' When no netcasts are left, the length announced is 13, which is the length of
                ' "PFR1955.AARTX", the text that the next RARTN sends.
                serialPort.Write("00013")

            End If

            check_sync = 0

        ElseIf receivedText = "PFR1955.RARTN" Then
            check_sync = -1

            If aa_ind < aa_netcasts.Count Then
                If aa_on_title_flag = True Then
                    s = aa_netcasts.Item(aa_ind)
                    s = cleanStr(s, "title")
                    serialPort.Write(s)

                    aa_on_title_flag = False

                Else
                    ' The raw image bytes are written unchanged, matching the byte count announced
                    ' in the AARTN reply.
                    serialPort.Write(album_art, 0, album_art.Length)

                    aa_on_title_flag = True

                    aa_ind = aa_ind + 1
                End If

            Else

                serialPort.Write("PFR1955.AARTX")

            End If

            check_sync = 0

        ElseIf receivedText = "PFR1955.NEWL1" Then
            check_sync = -1

            While lock_new_nc = True
                sleep_do(100)
            End While

            lock_new_nc = True

            ' Every branch below releases lock_new_nc before returning.
            If IO.File.Exists(path_data & new_netcasts) = False Then

                serialPort.Write("PFR1955.NEWLX")
                closeComm()
                lock_new_nc = False

            Else
                If New System.IO.FileInfo(path_data & new_netcasts).Length > 0 Then

                    Try

                        recs_sr = IO.File.OpenText(path_data & new_netcasts)

                        ' First pass: counts lines so the array can be sized.
                        Do While recs_sr.Peek() >= 0
                            recs_sr.ReadLine()
                            d_index = d_index + 1
                        Loop

                        recs_sr.Close()

                        ' Six lines per record, so a file of 18 lines gives 3 records, which fill
                        ' indices 0 to 2 in the ReDim below.
                        d_index = d_index / 6

                        ReDim new_recs(0 To d_index - 1)

                        sync_total = 0
                        sync_current = 0

                        recs_sr = IO.File.OpenText(path_data & new_netcasts)

                        d_index = 0

                        While (recs_sr.Peek() >= 0)

                            new_recs(d_index).netcast = recs_sr.ReadLine()
                            new_recs(d_index).title = recs_sr.ReadLine()
                            new_recs(d_index).file_name = recs_sr.ReadLine()
                            new_recs(d_index).pub_date = recs_sr.ReadLine()
                            new_recs(d_index).status = recs_sr.ReadLine()
                            new_recs(d_index).duration = recs_sr.ReadLine()

                            ' Only "#SX" (to send) and "#SS" records count toward the "Sending n
                            ' of m" total. NEXT5 increments sync_current for the same records.
                            If ((new_recs(d_index).status.IndexOf("#SX") > -1) Or (new_recs(d_index).status.IndexOf("#SS") > -1)) Then
                                sync_total = sync_total + 1
                            End If
                            d_index = d_index + 1
                        End While

                        recs_sr.Close()

                        newrecsIndex = 0

                    Catch ex As Exception

                        MsgBox("Warning! There is a problem with the NetcastXpress data files. Please restore from backup to " & My.Settings.nx_root, MsgBoxStyle.Critical)

                        serialPort.Write("PFR1955.NEWLX")
                        closeComm()
                        lock_new_nc = False
                        Exit Sub

                    End Try

                    lock_new_nc = False

                    ' Skips leading "#SF" records. If all records are marked "#SF", the phone is
                    ' told there is nothing to send.
                    While newrecsIndex < new_recs.Length
                        If new_recs(newrecsIndex).status.IndexOf("#SF") > -1 Then
                            newrecsIndex = newrecsIndex + 1
                        Else
                            Exit While
                        End If
                    End While

                    If newrecsIndex >= new_recs.Length Then

                        serialPort.Write("PFR1955.NEWLX")
                        lblSyncStatus.Text = "Nothing To Send"
                        closeComm()

                    Else

                        serialPort.Write("PFR1955.NEWL1")

                        check_sync = 0

                    End If
                Else
                    serialPort.Write("PFR1955.NEWLX")
                    closeComm()
                    lock_new_nc = False
                    lblSyncStatus.Text = "Nothing to send"

                End If

            End If

        ElseIf receivedText = "PFR1955.NEXT1" Then
            check_sync = -1

            phoneItem.netcast = new_recs(newrecsIndex).netcast
            phoneItem.title = new_recs(newrecsIndex).title
            phoneItem.file_name = new_recs(newrecsIndex).file_name
            phoneItem.pub_date = new_recs(newrecsIndex).pub_date
            phoneItem.status = new_recs(newrecsIndex).status
            phoneItem.duration = new_recs(newrecsIndex).duration

            ' Lengths in this phase are three digits. A cleaned netcast name of 7 characters is
            ' announced as "007".
            serialPort.Write(cleanStr(phoneItem.netcast, "title").Length.ToString("000"))
            check_sync = 0

        ElseIf receivedText.Equals("PFR1955.REXT1") = True Then

            sendText = cleanStr(phoneItem.netcast, "title")
            ' When bt_active is True, the whole string is written at once. Otherwise it is written
            ' one character at a time, with DoEvents between writes so the form stays responsive
            ' during the slower transfer.
            If bt_active = True Then
                serialPort.Write(sendText)

            Else
                For x = 0 To sendText.Length - 1
                    serialPort.Write(sendText.Substring(x, 1))
                    System.Windows.Forms.Application.DoEvents()
                Next
            End If

            check_sync = 0

        ElseIf receivedText = "PFR1955.NEXT2" Then
            check_sync = -1

            serialPort.Write(cleanStr(phoneItem.title, "title").Length.ToString("000"))
            check_sync = 0

        ElseIf receivedText = "PFR1955.REXT2" Then

            sendText = cleanStr(phoneItem.title, "title")
            If bt_active = True Then
                serialPort.Write(sendText)

            Else
                For x = 0 To sendText.Length - 1
                    serialPort.Write(sendText.Substring(x, 1))
                    System.Windows.Forms.Application.DoEvents()
                Next
            End If
            check_sync = 0

        ElseIf receivedText = "PFR1955.NEXT3" Then
            check_sync = -1

            serialPort.Write(cleanStr(phoneItem.file_name, "file").Length.ToString("000"))
            check_sync = 0

        ElseIf receivedText = "PFR1955.REXT3" Then

            sendText = cleanStr(phoneItem.file_name, "file")
            If bt_active = True Then
                serialPort.Write(sendText)

            Else
                For x = 0 To sendText.Length - 1
                    serialPort.Write(sendText.Substring(x, 1))
                    System.Windows.Forms.Application.DoEvents()
                Next
            End If
            check_sync = 0

        ElseIf receivedText = "PFR1955.NEXT4" Then
            check_sync = -1

            ' The publish date is sent as "dd MMM yy" followed by " - ". With a three-letter month
            ' that is 9 plus 3 = 12 characters, announced as "012". REXT4 builds the same string
            ' again, so the two must stay in step.
            sendText = Format(FixDate(phoneItem.pub_date), "dd MMM yy") & " - "

            serialPort.Write(sendText.Length.ToString("000"))
            check_sync = 0

        ElseIf receivedText = "PFR1955.REXT4" Then

            sendText = Format(FixDate(phoneItem.pub_date), "dd MMM yy") & " - "
            If bt_active = True Then
                serialPort.Write(sendText)

            Else
                For x = 0 To sendText.Length - 1
                    serialPort.Write(sendText.Substring(x, 1))
                    System.Windows.Forms.Application.DoEvents()
                Next
            End If

            check_sync = 0

        ElseIf receivedText = "PFR1955.NEXT5" Then
            check_sync = -1

            ' A status of "#SS" is reset to "#P0#SX" here, so the record counts as one to send in
            ' the check below.
            If phoneItem.status.IndexOf("#SS") > -1 Then
                phoneItem.status = "#P0#SX"
            End If

            ' For a record to be sent, the progress counter moves on. If its netcast's header is
            ' marked "KEEPY", the status sent to the phone becomes "#P0#SX#K". This reads the
            ' Static nc_header list loaded during SYNCT.
            If phoneItem.status.IndexOf("#SX") > -1 Then
                sync_current = sync_current + 1
                lblSyncStatus.Text = "Sending " & sync_current & " of " & sync_total

                For Each headerRec In nc_header
                    header_ar = headerRec
                    If header_ar.title.Equals(phoneItem.netcast) AndAlso header_ar.activity_type.IndexOf("KEEPY") > -1 Then
                        phoneItem.status = "#P0#SX#K"
                    End If
                Next
            End If

            ' Announces the length of the possibly rewritten status. REXT5 then sends that same
            ' phoneItem.status.
            serialPort.Write(phoneItem.status.Length.ToString("000"))

            check_sync = 0

        ElseIf receivedText = "PFR1955.REXT5" Then

            If bt_active = True Then
                serialPort.Write(phoneItem.status)

            Else
                For x = 0 To phoneItem.status.Length - 1
                    serialPort.Write(phoneItem.status.Substring(x, 1))
                    System.Windows.Forms.Application.DoEvents()
                Next
            End If

            check_sync = 0

        ElseIf receivedText = "PFR1955.NEXT6" Then
            check_sync = -1

            serialPort.Write(phoneItem.duration.Length.ToString("000"))
            check_sync = 0

        ElseIf receivedText = "PFR1955.REXT6" Then


            If bt_active = True Then
                serialPort.Write(phoneItem.duration)

            Else
                For x = 0 To phoneItem.duration.Length - 1
                    serialPort.Write(phoneItem.duration.Substring(x, 1))
                    System.Windows.Forms.Application.DoEvents()
                Next
            End If

            check_sync = 0

        ElseIf receivedText = "PFR1955.FILE1" Then
            check_sync = -1

            Dim folderID As String = ""
            Dim fileID As String = ""

            ' The phone-side folder and file names are the cleaned forms of the netcast and file
            ' names, matching what the phone reported during SYNC.
            folderID = cleanStr(phoneItem.netcast, "file")
            fileID = cleanStr(phoneItem.file_name, "file")

            ' A pending cancel (sync_canx > 0) stops the transfer before anything is copied. It
            ' tells the phone FILEC, closes the link, stops the connect timer and redraws the
            ' list.
            If sync_canx > 0 Then
                serialPort.Write("PFR1955.FILEC")
                closeComm()
                System.Windows.Forms.Application.DoEvents()
                Timer_connect.Interval = 30000
                Timer_connect.Enabled = False
                sync_back.Image = My.Resources.sync_back_0
                lblSyncStatus.Text = ""
                dispList("Full", recs_ar_pc)
                Exit Sub
            End If

            rc = CONAFileSystem.CONAOpenFS(serialNumber, transportType, hFS, deviceID)

            If phoneItem.status.IndexOf("#SQ") > -1 Or phoneItem.status.IndexOf("#SR") > -1 Then

                Try
                    lpFileInfo = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(CONADefinitions.CONAPI_FILE_INFO)))
                    ' A return code of CONA_OK means the file is already in the phone's netcast
                    ' folder. The info structure is freed first through the API, and then the
                    ' unmanaged block is freed.
                    rc = CONAFileSystem.CONAGetFileInfo(hFS, fileID, lpFileInfo, "\\" & phone_drive & "\" & phone_data_dir & "\" & folderID)

                    CONAFileSystem.CONAFreeFileInfoStructure(lpFileInfo)
                    Marshal.FreeHGlobal(lpFileInfo)
                Catch ex As Exception
                End Try

                sleep_do(200)

                ' The file is missing on the phone, so the file system is reopened before the
                ' free-space check and the copy.
                If rc <> CONA_OK Then

                    ret = CONAFileSystem.CONACloseFS(hFS)
                    ret = CONAFileSystem.CONAOpenFS(serialNumber, transportType, hFS, deviceID)

                    Try

                        fi = New IO.FileInfo(path_netcasts & phoneItem.netcast & "\" & phoneItem.file_name)

                        lpContent = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(CONADefinitions.CONAPI_FOLDER_CONTENT)))
                        ' iSize is filled in before the structure is marshalled to unmanaged
                        ' memory, and CONAGetFolderInfo reads it back from there.
                        content.iSize = Marshal.SizeOf(GetType(CONADefinitions.CONAPI_FOLDER_CONTENT))
                        Marshal.StructureToPtr(content, lpContent, True)

                        ' Queries the drive root. The returned folder information carries
                        ' dlFreeMemory, the free space that is compared with the local file's
                        ' length.
                        ret = CONAFileSystem.CONAGetFolderInfo(hFS, 1, phone_drive, "\\", lpContent, Nothing)
                        content = CType(Marshal.PtrToStructure(lpContent, GetType(CONADefinitions.CONAPI_FOLDER_CONTENT)), CONADefinitions.CONAPI_FOLDER_CONTENT)
                        fFolderInfo = CType(Marshal.PtrToStructure(content.pFolderInfo, GetType(CONADefinitions.CONAPI_FOLDER_INFO2)), CONADefinitions.CONAPI_FOLDER_INFO2)

                        ' If the local file is larger than the free space on the phone, the sync
                        ' ends with FILEC and "Complete" is shown, so no further records are
                        ' tried.
                        If fFolderInfo.dlFreeMemory < fi.Length Then
                            MsgBox("Warning! There is not enough space on the phone. No more items will be sent.", vbExclamation)
                            serialPort.Write("PFR1955.FILEC")
                            closeComm()
                            System.Windows.Forms.Application.DoEvents()
                            lblSyncStatus.Text = "Complete"
                            dispList("Full", recs_ar_pc)
                            Marshal.FreeHGlobal(lpContent)
                            Exit Sub
                        End If

                        Marshal.FreeHGlobal(lpContent)

                    Catch
                        Marshal.FreeHGlobal(lpContent)

                    End Try

                    While lock_list = True
                        sleep_do(100)
                    End While

                    lock_list = True
                    ' List rows are found by the episode title with five leading spaces, which is
                    ' how the row text is matched here.
                    Dim item As ListViewItem = lv1.FindItemWithText("     " & phoneItem.title)
                    item.ForeColor = Color.DarkOrange
                    item.SubItems(4).Text = "Re-sending to Phone ..."
                    item.EnsureVisible()
                    ledger_lines()

                    ' Keeps the separate ListScroll control in line with the list's top visible
                    ' row after EnsureVisible scrolls it.
                    ListScroll.Value = lv1.TopItem.Index
                    lblSyncStatus.Text = "Resending Episodes"

                    Dim img As System.Drawing.Image

                    Try

                        If IO.File.Exists(path_netcasts & phoneItem.netcast & "\big_aa.img") = True Then

                            Try

                                Dim fs As System.IO.FileStream = New System.IO.FileStream(path_netcasts & phoneItem.netcast & "\big_aa.img", IO.FileMode.Open)
                                ' The image is copied into a new Bitmap so the stream can be
                                ' closed straight away. An image made by FromStream alone needs
                                ' its stream to stay open.
                                img = New System.Drawing.Bitmap(System.Drawing.Image.FromStream(fs))
                                fs.Flush()
                                fs.Close()
                                fs.Dispose()

                            Catch ex As Exception
                                img = My.Resources.logo
                            End Try
                        Else
                            img = My.Resources.logo
                        End If
                        PictureBox1.Image = img
                    Catch ex As Exception
                    End Try

                    System.Windows.Forms.Application.DoEvents()
                    lv1.Update()
                    lock_list = False
                    System.Windows.Forms.Application.DoEvents()

                    ' Makes sure the data folder and the netcast folder exist on the phone before
                    ' copying. The return codes are overwritten by the copy below and are not
                    ' checked.
                    rc = CONAFileSystem.CONACreateFolder(hFS, phone_data_dir, "\\" & phone_drive)
                    rc = CONAFileSystem.CONACreateFolder(hFS, folderID, "\\" & phone_drive & "\" & phone_data_dir)

                    ' rc is preset to a failure value, so an exception thrown by CONACopyFile is
                    ' treated the same as a failed copy.
                    rc = -1

                    If IO.File.Exists(path_netcasts & phoneItem.netcast & "\" & phoneItem.file_name) = True Then

                        Try

                            rc = CONAFileSystem.CONACopyFile(hFS, 20, fileID, path_netcasts & phoneItem.netcast & "\" & phoneItem.file_name, "\\" & phone_drive & "\" & phone_data_dir & "\" & folderID)

                        Catch
                        End Try

                        ' A failed copy ends the sync. It ends quietly if a cancel is pending, and
                        ' otherwise shows a link-error message and leaves "Link Error - Retry" as
                        ' the status.
                        If rc <> CONA_OK Then
                            If sync_canx > 0 Then
                                serialPort.Write("PFR1955.FILEC")
                                closeComm()
                                System.Windows.Forms.Application.DoEvents()
                                Timer_connect.Interval = 30000
                                Timer_connect.Enabled = False
                                sync_back.Image = My.Resources.sync_back_0
                                lblSyncStatus.Text = ""
                                dispList("Full", recs_ar_pc)
                                Exit Sub
                            End If
                            closeComm()
                            MsgBox("Warning! There is a problem with the phone link. Check that the phone is connected to Nokia PC Suite then restart and retry.", vbExclamation)
                            lblSyncStatus.Text = "Link Error - Retry"
                            dispList("Full", recs_ar_pc)
                            Exit Sub

                        End If

                    End If

                    While lock_list = True
                        sleep_do(100)
                    End While

                    lock_list = True
                    item = lv1.FindItemWithText("     " & phoneItem.title)
                    item.ForeColor = Color.SlateBlue
                    item.SubItems(4).Text = "Sent to Phone"
                    item.EnsureVisible()

                    ListScroll.Value = lv1.TopItem.Index
                    lv1.Update()
                    lock_list = False
                    System.Windows.Forms.Application.DoEvents()

                End If

            End If


            ' The normal path for a new episode. It checks free space, marks the row as sending,
            ' copies the file, marks it sent and records the new status in the new-episodes file.
            If phoneItem.status.IndexOf("#SX") > -1 Then

                Try
                    ret = CONAFileSystem.CONACloseFS(hFS)
                    ret = CONAFileSystem.CONAOpenFS(serialNumber, transportType, hFS, deviceID)

                    fi = New IO.FileInfo(path_netcasts & phoneItem.netcast & "\" & phoneItem.file_name)

                    lpContent = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(CONADefinitions.CONAPI_FOLDER_CONTENT)))
                    content.iSize = Marshal.SizeOf(GetType(CONADefinitions.CONAPI_FOLDER_CONTENT))
                    Marshal.StructureToPtr(content, lpContent, True)

                    ret = CONAFileSystem.CONAGetFolderInfo(hFS, 1, phone_drive, "\\", lpContent, Nothing)
                    content = CType(Marshal.PtrToStructure(lpContent, GetType(CONADefinitions.CONAPI_FOLDER_CONTENT)), CONADefinitions.CONAPI_FOLDER_CONTENT)
                    fFolderInfo = CType(Marshal.PtrToStructure(content.pFolderInfo, GetType(CONADefinitions.CONAPI_FOLDER_INFO2)), CONADefinitions.CONAPI_FOLDER_INFO2)

                    If fFolderInfo.dlFreeMemory < fi.Length Then
                        MsgBox("Warning! There is not enough space on the phone. No more items will be sent.", vbExclamation)
                        serialPort.Write("PFR1955.FILEC")
                        closeComm()
                        System.Windows.Forms.Application.DoEvents()
                        lblSyncStatus.Text = "Update Complete"
                        dispList("Full", recs_ar_pc)
                        Marshal.FreeHGlobal(lpContent)
                        Exit Sub
                    End If

                    Marshal.FreeHGlobal(lpContent)

                Catch
                    Marshal.FreeHGlobal(lpContent)
                End Try

                While lock_list = True
                    sleep_do(100)
                End While

                lock_list = True
                Dim item As ListViewItem = lv1.FindItemWithText("     " & phoneItem.title)
                item.ForeColor = Color.DarkOrange
                item.SubItems(4).Text = "Sending to Phone ..."
                item.EnsureVisible()

                lv1.Update()
                lock_list = False

                Dim img As System.Drawing.Image

                Try

                    If IO.File.Exists(path_netcasts & phoneItem.netcast & "\big_aa.img") = True Then

                        Try

                            Dim fs As System.IO.FileStream = New System.IO.FileStream(path_netcasts & phoneItem.netcast & "\big_aa.img", IO.FileMode.Open)
                            img = New System.Drawing.Bitmap(System.Drawing.Image.FromStream(fs))
                            fs.Flush()
                            fs.Close()
                            fs.Dispose()

                        Catch ex As Exception
                            img = My.Resources.logo
                        End Try
                    Else
                        img = My.Resources.logo
                    End If
                    PictureBox1.Image = img

                Catch ex As Exception

                End Try

                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()

                rc = CONAFileSystem.CONACreateFolder(hFS, phone_data_dir, "\\" & phone_drive)
                rc = CONAFileSystem.CONACreateFolder(hFS, folderID, "\\" & phone_drive & "\" & phone_data_dir)

                rc = -1

                If IO.File.Exists(path_netcasts & phoneItem.netcast & "\" & phoneItem.file_name) = True Then

                    Try

                        rc = CONAFileSystem.CONACopyFile(hFS, 20, fileID, path_netcasts & phoneItem.netcast & "\" & phoneItem.file_name, "\\" & phone_drive & "\" & phone_data_dir & "\" & folderID)

                    Catch
                    End Try

                    If rc <> CONA_OK Then
                        If sync_canx > 0 Then
                            serialPort.Write("PFR1955.FILEC")
                            closeComm()
                            System.Windows.Forms.Application.DoEvents()
                            ' A cancel value of 2 ends the whole application once the phone has
                            ' been told FILEC and the link is closed.
                            If sync_canx = 2 Then
                                End
                            End If
                            Timer_connect.Interval = 30000
                            Timer_connect.Enabled = False
                            sync_back.Image = My.Resources.sync_back_0
                            lblSyncStatus.Text = ""
                            dispList("Full", recs_ar_pc)
                            Exit Sub
                        End If
                        closeComm()
                        MsgBox("Warning! There is a problem with the phone link. Check that the phone is connected to Nokia PC Suite then restart and retry.", vbExclamation)
                        lblSyncStatus.Text = "Link Error - Retry"
                        dispList("Full", recs_ar_pc)
                        Exit Sub
                    End If

                End If

                System.Windows.Forms.Application.DoEvents()

                ' "#P0#SS" marks the episode as sent. The file rewrite below stores it, and a
                ' later NEXT5 resets "#SS" to "#P0#SX" again.
                phoneItem.status = "#P0#SS"

                While lock_list = True
                    sleep_do(100)
                End While

                lock_list = True
                item = lv1.FindItemWithText("     " & phoneItem.title)
                item.ForeColor = Color.SlateBlue
                item.SubItems(4).Text = "Sent to Phone"
                item.EnsureVisible()

                lv1.Update()
                lock_list = False
                System.Windows.Forms.Application.DoEvents()

                While lock_new_nc = True
                    sleep_do(100)
                End While

                lock_new_nc = True

                ' The file is read again instead of writing back new_recs, so only this episode's
                ' record changes and any other edits made to the file under lock_new_nc are kept.
                recs_ar_pc.Clear()

                Try

                    recs_sr = IO.File.OpenText(path_data & new_netcasts)

                    While (recs_sr.Peek() >= 0)

                        recs_ar.netcast = recs_sr.ReadLine()
                        recs_ar.title = recs_sr.ReadLine()
                        recs_ar.file_name = recs_sr.ReadLine()
                        recs_ar.pub_date = recs_sr.ReadLine()
                        recs_ar.status = recs_sr.ReadLine()
                        recs_ar.duration = recs_sr.ReadLine()
                        recs_ar_pc.Add(recs_ar)

                    End While

                    recs_sr.Close()

                Catch ex1 As IO.FileNotFoundException

                Catch ex2 As Exception
                    MsgBox("Warning! There is a problem with the NetcastXpress data files. Please restore from backup to " & My.Settings.nx_root, MsgBoxStyle.Critical)
                    serialPort.Write("PFR1955.FILEC")
                    closeComm()
                    lock_new_nc = False
                    Exit Sub

                End Try

                check_dup = False

                Try

                    newWriter = IO.File.CreateText(path_data & new_netcasts)

                    For Each pcRec In recs_ar_pc
                        recs_ar = pcRec
                        ' The record to update is the one whose netcast, title and file name all
                        ' equal phoneItem's. If several records match, each of them receives
                        ' phoneItem's publish date, status and duration.
                        If recs_ar.netcast.Equals(phoneItem.netcast) And recs_ar.title.Equals(phoneItem.title) And recs_ar.file_name.Equals(phoneItem.file_name) Then

                            newWriter.WriteLine(phoneItem.netcast)
                            newWriter.WriteLine(phoneItem.title)
                            newWriter.WriteLine(phoneItem.file_name)
                            newWriter.WriteLine(phoneItem.pub_date)
                            newWriter.WriteLine(phoneItem.status)
                            newWriter.WriteLine(phoneItem.duration)
                            check_dup = True

                        Else
                            newWriter.WriteLine(recs_ar.netcast)
                            newWriter.WriteLine(recs_ar.title)
                            newWriter.WriteLine(recs_ar.file_name)
                            newWriter.WriteLine(recs_ar.pub_date)
                            newWriter.WriteLine(recs_ar.status)
                            newWriter.WriteLine(recs_ar.duration)
                        End If
                    Next
                    newWriter.Close()

                Catch ex As Exception
                    Try
                        If newWriter IsNot Nothing Then newWriter.Close()
                    Catch
                    End Try

                End Try

                lock_new_nc = False

            End If

            ' The file system is closed after every record, and each FILE1 opens it again.
            rc = CONAFileSystem.CONACloseFS(hFS)
            sleep_do(100)

            ' Moves to the next record. Reaching the end finishes the sync with FILEX.
            newrecsIndex = newrecsIndex + 1

            If newrecsIndex >= new_recs.Length Then

                lblSyncStatus.Text = "Update Complete"
                serialPort.Write("PFR1955.FILEX")
                closeComm()
                Exit Sub

            End If

' Skips records marked "#SF", jumping back here until a record to send is found or the end is
' reached. At the end it replies FILEX instead of FILE1.
quick_loop: If new_recs(newrecsIndex).status.IndexOf("#SF") > -1 Then
                newrecsIndex = newrecsIndex + 1

                If newrecsIndex >= new_recs.Length Then
                    serialPort.Write("PFR1955.FILEX")
                    closeComm()
                    lblSyncStatus.Text = "Update Complete"

                    Exit Sub
                End If

                GoTo quick_loop
            End If

            ' FILE1 asks the phone to continue. The phone is expected to request the next record's
            ' fields with NEXT1, after which FILE1 comes back here.
            serialPort.Write("PFR1955.FILE1")

        ElseIf receivedText = "PFR1955.COMMX" Then

            closeComm()

        End If

    End Sub

    ''' <summary>
    ''' Returns True when target resolves to a path strictly inside baseDir. Both paths are made
    ''' absolute first, so ".." segments are resolved, and the comparison ignores case. For example,
    ''' with baseDir "C:\nc\", the target "C:\nc\show\a.mp3" gives True, while "C:\nc\..\a.mp3"
    ''' resolves to "C:\a.mp3" and gives False.
    ''' </summary>
    Private Function IsInsideFolder(ByVal baseDir As String, ByVal target As String) As Boolean
        Dim root As String
        If String.IsNullOrEmpty(baseDir) Then
            ' An empty baseDir means the current directory, with exactly one trailing separator
            ' added so that a sibling folder whose name merely starts with the same text does not
            ' match.
            root = Directory.GetCurrentDirectory().TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        Else
            root = Path.GetFullPath(baseDir)
        End If
        Dim full As String = Path.GetFullPath(target)
        ' The length test excludes the folder itself, so a target that resolves to root alone
        ' returns False.
        Return full.StartsWith(root, StringComparison.OrdinalIgnoreCase) AndAlso full.Length > root.Length
    End Function

#End Region

End Class
