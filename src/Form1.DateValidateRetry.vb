Partial Public Class Form1

#Region "fix date"
    ''' <summary>
    ''' Turns a feed's date text into a DateTime and never throws. Text from the first digit on is
    ''' handed to CDate; if that fails, the day, month, year and time are picked out and rebuilt as
    ''' "d MMM yyyy HH:MM:SS" for a second CDate. If anything else throws, including null input,
    ''' text with no digit, or the second CDate, the result is three days before now.
    ''' </summary>
    Function FixDate(ByVal rawDate As String) As DateTime
        Dim cnt As Integer
        Dim currDate, fixedDate As DateTime
        Dim tempDate, MMM, dayText, fromMonth, Time1, dd, year_str As String
        Dim letter As String
        Dim HH_str, MM_str, SS_str As String
        currDate = Now
        ' Default result, returned whenever parsing gives up, so callers always get a date.
        fixedDate = currDate.AddDays(-3)

        ' Digits used to skip the leading weekday name, e.g. "Wed, 5 Mar 2007 10:30:00" becomes "5
        ' Mar 2007 10:30:00". With no digit, IndexOfAny gives -1, Remove throws, and the outer
        ' Catch returns the default.
        Dim numbers() As Char = {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}
        cnt = 0

        Try

            'Find the first occurance of a number
            cnt = rawDate.IndexOfAny(numbers)
            'Remove any characters before cnt
            tempDate = rawDate.Remove(0, cnt)

            'hack to get rid of broken "EST" strings
            If tempDate.IndexOf("EST") > -1 Then tempDate = tempDate.Substring(0, tempDate.IndexOf("EST")) & "-0500"
            ' A trailing "EST" or "CDT" and everything after it is replaced by the offset "-0500".
            If tempDate.IndexOf("CDT") > -1 Then tempDate = tempDate.Substring(0, tempDate.IndexOf("CDT")) & "-0500"

            Try 'to pass the date string to CDate function
                ' The first attempt goes through CDate as is. The hand-built rebuild below runs
                ' only when CDate throws.
                fixedDate = CDate(tempDate)
            Catch ex As Exception
                'if the date could not be passed, then fix it

                'get the substrings - first is the day - second the year time zone etc.
                dayText = ""
                fromMonth = ""
                MMM = ""
                dd = ""
                year_str = ""
                Time1 = ""
                letter = ""
                HH_str = ""
                MM_str = ""
                SS_str = ""
                ' Each month is checked in Jan to Dec order, and a later match overwrites an
                ' earlier one, so the last month in that order found anywhere in the text wins.
                ' dayText is the text before the match and fromMonth the text from it on. Example:
                ' "5 Mar 2007 10:30:00 XYZ" gives dayText "5 " and fromMonth "Mar 2007 10:30:00
                ' XYZ".
                cnt = tempDate.IndexOf("jan", 0, tempDate.Length, StringComparison.InvariantCultureIgnoreCase)
                If cnt > -1 Then
                    dayText = tempDate.Substring(0, cnt)
                    fromMonth = tempDate.Substring(cnt, tempDate.Length - cnt)
                    MMM = "Jan"
                End If
                cnt = tempDate.IndexOf("feb", 0, tempDate.Length, StringComparison.InvariantCultureIgnoreCase)
                If cnt > -1 Then
                    dayText = tempDate.Substring(0, cnt)
                    fromMonth = tempDate.Substring(cnt, tempDate.Length - cnt)
                    MMM = "Feb"
                End If
                cnt = tempDate.IndexOf("mar", 0, tempDate.Length, StringComparison.InvariantCultureIgnoreCase)
                If cnt > -1 Then
                    dayText = tempDate.Substring(0, cnt)
                    fromMonth = tempDate.Substring(cnt, tempDate.Length - cnt)
                    MMM = "Mar"
                End If
                cnt = tempDate.IndexOf("apr", 0, tempDate.Length, StringComparison.InvariantCultureIgnoreCase)
                If cnt > -1 Then
                    dayText = tempDate.Substring(0, cnt)
                    fromMonth = tempDate.Substring(cnt, tempDate.Length - cnt)
                    MMM = "Apr"
                End If
                cnt = tempDate.IndexOf("may", 0, tempDate.Length, StringComparison.InvariantCultureIgnoreCase)
                If cnt > -1 Then
                    dayText = tempDate.Substring(0, cnt)
                    fromMonth = tempDate.Substring(cnt, tempDate.Length - cnt)
                    MMM = "May"
                End If
                cnt = tempDate.IndexOf("jun", 0, tempDate.Length, StringComparison.InvariantCultureIgnoreCase)
                If cnt > -1 Then
                    dayText = tempDate.Substring(0, cnt)
                    fromMonth = tempDate.Substring(cnt, tempDate.Length - cnt)
                    MMM = "Jun"
                End If
                cnt = tempDate.IndexOf("jul", 0, tempDate.Length, StringComparison.InvariantCultureIgnoreCase)
                If cnt > -1 Then
                    dayText = tempDate.Substring(0, cnt)
                    fromMonth = tempDate.Substring(cnt, tempDate.Length - cnt)
                    MMM = "Jul"
                End If
                cnt = tempDate.IndexOf("aug", 0, tempDate.Length, StringComparison.InvariantCultureIgnoreCase)
                If cnt > -1 Then
                    dayText = tempDate.Substring(0, cnt)
                    fromMonth = tempDate.Substring(cnt, tempDate.Length - cnt)
                    MMM = "Aug"
                End If
                cnt = tempDate.IndexOf("sep", 0, tempDate.Length, StringComparison.InvariantCultureIgnoreCase)
                If cnt > -1 Then
                    dayText = tempDate.Substring(0, cnt)
                    fromMonth = tempDate.Substring(cnt, tempDate.Length - cnt)
                    MMM = "Sep"
                End If
                cnt = tempDate.IndexOf("oct", 0, tempDate.Length, StringComparison.InvariantCultureIgnoreCase)
                If cnt > -1 Then
                    dayText = tempDate.Substring(0, cnt)
                    fromMonth = tempDate.Substring(cnt, tempDate.Length - cnt)
                    MMM = "Oct"
                End If
                cnt = tempDate.IndexOf("nov", 0, tempDate.Length, StringComparison.InvariantCultureIgnoreCase)
                If cnt > -1 Then
                    dayText = tempDate.Substring(0, cnt)
                    fromMonth = tempDate.Substring(cnt, tempDate.Length - cnt)
                    MMM = "Nov"
                End If
                cnt = tempDate.IndexOf("dec", 0, tempDate.Length, StringComparison.InvariantCultureIgnoreCase)
                If cnt > -1 Then
                    dayText = tempDate.Substring(0, cnt)
                    fromMonth = tempDate.Substring(cnt, tempDate.Length - cnt)
                    MMM = "Dec"
                End If

                'if invalid date then assign today's date
                If MMM.Length = 0 Then
                    ' With no month name, dayText and fromMonth stay empty, so the day falls back
                    ' to 1, the year to the current one and the time to 00:00:01. The month is
                    ' this month's number.
                    currDate = Now
                    MMM = currDate.Month
                End If

                dayText = dayText.Trim
                fromMonth = fromMonth.Trim

                'Grab the first two characters that are numeric (day)
                For cnt = 0 To dayText.Length - 1
                    ' Only the leading digits after trimming count as the day, so "05 " gives
                    ' "05". An empty or out-of-range day becomes 1 on the next check.
                    letter = dayText.Substring(cnt, 1)
                    If IsNumeric(letter) Then
                        dd = dd & letter
                    Else
                        Exit For
                    End If
                Next
                'check if the day is between 1 and 31
                If Val(dd) < 1 Or Val(dd) > 31 Then dd = 1

                'Find the first numeric location and save it as (cnt)
                For cnt = 0 To fromMonth.Length - 1
                    ' Skips to the first digit after the month name. The next loop continues from
                    ' that cnt and collects the run of digits as the year, e.g. "2007".
                    If IsNumeric(fromMonth.Substring(cnt, 1)) Then Exit For
                Next
                For cnt = cnt To fromMonth.Length - 1
                    letter = fromMonth.Substring(cnt, 1)
                    If IsNumeric(letter) Then
                        'assign the year to year_str
                        year_str = year_str & letter
                    Else
                        Exit For
                    End If
                Next
                ' A two-digit year is taken as 20xx, so "07" becomes "2007". Years outside 1990 to
                ' 3000 inclusive, and an empty year, fall back to the current year.
                If year_str.Length = 2 Then year_str = "20" & year_str
                'check if the year is between 1990 and 3000
                If Val(year_str) < 1990 Or Val(year_str) > 3000 Then
                    currDate = Now
                    year_str = currDate.Year
                End If

                ' The time is read from five characters before the last colon. In "Mar 2007
                ' 10:30:00 XYZ" the last colon is at 14, so the text from 9 gives "10:30:00". If
                ' the colon sits within the first five characters, Substring throws and the
                ' default date is returned.
                cnt = fromMonth.LastIndexOf(":")
                If cnt > -1 Then
                    letter = fromMonth.Substring(cnt - 5)
                    If letter.Length >= 8 Then
                        HH_str = letter.Substring(0, 2)
                        MM_str = letter.Substring(3, 2)
                        SS_str = letter.Substring(6, 2)
                        ' Hours 0 to 24 and minutes and seconds 0 to 59 are accepted. Anything
                        ' else, or fewer than eight characters from the start point, gives
                        ' 00:00:01.
                        If (Val(HH_str) >= 0 And Val(HH_str) < 25) And (Val(MM_str) >= 0 And Val(MM_str) < 60) And (Val(SS_str) >= 0 And Val(SS_str) < 60) Then
                            Time1 = HH_str & ":" & MM_str & ":" & SS_str
                        Else
                            'return a valid time
                            Time1 = "00:00:01"
                        End If
                    Else
                        Time1 = "00:00:01"
                    End If
                Else
                    Time1 = "00:00:01"
                End If

                ' For the example above this builds "5 Mar 2007 10:30:00". If this second CDate
                ' also throws, the outer Catch leaves the default date.
                tempDate = dd & " " & MMM & " " & year_str & " " & Time1

                fixedDate = CDate(tempDate)
            End Try
        Catch
            'do nothing
        End Try
        Return fixedDate
    End Function
#End Region

#Region "Security"
    ''' <summary>
    ''' Derives three values from the computer name. "set" stores them in the settings and returns
    ''' True. "check" returns True only when all three stored values match. Any other val_type, or
    ''' any exception (for example an empty name, where Substring(0, 1) throws), reaches the warning
    ''' and returns False.
    ''' </summary>
    Function nxValidate(ByVal val_type As String) As Boolean

        Dim bt_type, pr_type, asc_type As Integer
        Dim computation As Integer
        Dim check_val As Boolean
        Dim myName As String
        check_val = False
        bt_type = 1
        pr_type = 1
        computation = 0
        asc_type = 0
        myName = My.Computer.Name
        Try
            ' Takes the character at the middle of the name. Length / 2 is a Double rounded to
            ' even when converted, so a 5-character name uses index 2 and a 7-character name uses
            ' index 4.
            computation = Asc(myName.ToString.Substring(myName.ToString.Length / 2, 1))
            asc_type = (computation / 2)
            ' asc_type is the half rounded to even, so doubling it gives back the code only for
            ' even codes. For example, 66 gives 33 and matches, while 67 gives 34 and does not.
            ' check_val is therefore True exactly when the middle character's code is even.
            If computation = asc_type * 2 Then
                check_val = True
            End If
            ' The first character's code times 78 over 9, rounded to an Integer. A code of 80
            ' gives 6240 / 9 = 693.33, stored as 693. The last character's code times 32 over 4 is
            ' always a whole number, the code times 8.
            bt_type = (Asc(myName.ToString.Substring(0, 1)) * 78) / 9
            pr_type = (Asc(myName.ToString.Substring(myName.ToString.Length - 1, 1)) * 32) / 4
            ' Saving the settings right away keeps the stored values in place for later "check"
            ' calls.
            If val_type = "set" Then
                My.Settings.nx_validate = check_val
                My.Settings.nx_bt_type = bt_type
                My.Settings.nx_pr_type = pr_type
                My.Settings.Save()
                Return True
            ElseIf val_type = "check" Then
                If My.Settings.nx_validate = check_val And My.Settings.nx_bt_type = bt_type And My.Settings.nx_pr_type = pr_type Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch
        End Try
        ' Reached by "check" only when it throws; a mismatch returns False before this point
        ' without the message.
        MsgBox("Warning! The unlock keys appear to be corrupted. You will need to unlock this copy again.", MsgBoxStyle.Exclamation, Nothing)
        Return False
    End Function
#End Region

#Region "retry Failed"
    ''' <summary>
    ''' Retries download of every item whose status holds "#SF". For each, it finds its subscription
    ''' by title, rereads the feed, matches the episode by cleaned title and exact pubDate,
    ''' downloads the enclosure into the subscription's folder, and updates the status. After each
    ''' retried item, the items not marked "#SFX" are written to the new netcasts data file and the
    ''' list is redrawn. It returns that filtered list, or the input list when nothing had "#SF".
    ''' </summary>
    Function retryFailed(ByVal alNetcast As ArrayList) As ArrayList
        Dim alRetry As New ArrayList
        Dim cBytes As Integer
        Dim cBuffer(0 To 20480) As System.Byte
        Dim xNode As Xml.XmlNode
        Dim str_scan As String
        Dim lv_index As Integer
        Dim any_failed As Object
        Dim cnt As Integer
        Dim webRq As Net.WebRequest
        Dim webRp As Net.WebResponse = Nothing
        Dim IOS As IO.Stream
        Dim foundProxy As System.Net.WebProxy
        Dim fixPubDate, fixTitle As String
        Dim expected_length, total_read As Long
        Dim attCol As Xml.XmlAttributeCollection
        Dim tNode As Xml.XmlNode
        Dim xReader As Xml.XmlDocument
        Dim xNodes As Xml.XmlNodeList

        Dim retry As New Netcast_header
        Dim nc_card As New Netcast_items
        Dim sFilestream As IO.FileStream
        Dim fsNetcasts As IO.StreamWriter
        Dim file_ext As String
        Dim fail_count As Integer
        Dim just_downloaded As Boolean
        Dim feed_read As Boolean
        cBytes = 0
        str_scan = ""
        fixTitle = ""
        fixPubDate = ""
        cnt = 0
        just_downloaded = False
        any_failed = False
        expected_length = 0
        total_read = 0
        fail_count = 0
        file_ext = ""
        lv_index = 0
        lblScanNext.Text = "Retrying Failed Items"
        ' An empty list is returned as it is, before any work.
        If alNetcast.Count = 0 Then
            Return alNetcast
        End If
        ' The starting copy is returned if a cancel (cancel_scan at 20 or above) comes before any
        ' item is retried.
        For Each nc_card In alNetcast
            alRetry.Add(nc_card)
        Next
        For cnt = 0 To alNetcast.Count - 1
            nc_card = alNetcast.Item(cnt)
            ' Only items with "#SF" in their status are retried; others pass through untouched
            ' except for the cancel check at the end of each pass.
            If nc_card.status.IndexOf("#SF") > -1 Then
                any_failed = True
                str_scan = ""
                just_downloaded = False
                feed_read = False
                ' When no header matches, the loop ends with retry holding the last header. This
                ' is why the title is compared again below before scanning.
                For Each retry In galHeader
                    If retry.title.Equals(nc_card.netcast) Then
                        str_scan = retry.netcast_url
                        Exit For
                    End If
                Next

                'if REMOVE was set, or no header is this netcast's, then don't scan
                If retry.title.Equals(nc_card.netcast) And retry.activity_type.IndexOf("REMOVE") = -1 Then
                    Try 'to get the xml file and read its contents

                        ' The proxy is used unless proxy_port is "No Proxy", with the address and
                        ' port joined as "addr:port" plus the stored credentials. The same setup
                        ' is repeated for the enclosure download.
                        webRq = Net.WebRequest.Create(str_scan)

                        If proxy_port.Equals("No Proxy") = False Then
                            foundProxy = New System.Net.WebProxy(proxy_addr & ":" & proxy_port, True)
                            foundProxy.Credentials = New System.Net.NetworkCredential(proxy_uid, proxy_pwd)
                            webRq.Proxy = foundProxy
                        End If

                        webRp = webRq.GetResponse
                        IOS = webRp.GetResponseStream

                        xReader = New Xml.XmlDocument
                        ' With no resolver, the loaded feed cannot pull in external DTDs or
                        ' entities.
                        xReader.XmlResolver = Nothing
                        xReader.Load(IOS)
                        sleep_do(500)

                        xNodes = xReader.SelectNodes("rss/channel/item")

                        For Each xNode In xNodes
                            tNode = xNode.SelectSingleNode("title")
                            ' Titles are matched after dropping newlines and every character
                            ' except word characters, spaces, '.', '@' and '-'. The stored title
                            ' must have been cleaned the same way for the match to hold.
                            fixTitle = System.Text.RegularExpressions.Regex.Replace(tNode.InnerText, "[\n]", "")
                            fixTitle = System.Text.RegularExpressions.Regex.Replace(fixTitle, "[^\w\x20\.@-]", "")

                            tNode = xNode.SelectSingleNode("pubDate")
                            fixPubDate = tNode.InnerText

                            ' The first item matching both title and the exact pubDate text is
                            ' used; the Exit For ignores later duplicates.
                            If fixTitle.Equals(nc_card.title) And fixPubDate.Equals(nc_card.pub_date) Then
                                tNode = xNode.SelectSingleNode("enclosure")
                                attCol = tNode.Attributes
                                tNode = attCol.ItemOf("url")
                                nc_card.file_name = tNode.Value
                                ' A URL with ".mp3" followed by more text is cut just after the
                                ' last ".mp3", so a name ending "a.mp3?id=7" becomes "a.mp3".
                                If nc_card.file_name.ToLower.IndexOf(".mp3") <> -1 Then
                                    If nc_card.file_name.ToLower.EndsWith(".mp3") = False Then
                                        nc_card.file_name = nc_card.file_name.Substring(0, nc_card.file_name.ToLower.LastIndexOf(".mp3") + 4)
                                    End If
                                End If
                                tNode = attCol.ItemOf("length")
                                If tNode.Value = "" Then
                                    expected_length = 0
                                Else
                                    expected_length = tNode.Value
                                End If
                                ' A missing or small length, under 1000, is replaced by 3,000,000.
                                ' This value only scales the progress bar.
                                If expected_length < 1000 Then expected_length = 3000000
                                just_downloaded = True
                                Exit For
                            End If
                        Next
                        feed_read = True
                        IOS.Close()
                        webRp.Close()
                    Catch ex As Exception
                        str_scan = ex.ToString
                        If webRp IsNot Nothing Then webRp.Close()
                    End Try

                    ' Three outcomes: a matched episode is downloaded; a feed read with no match
                    ' marks the item "#P0#SFX"; a feed that could not be read leaves the status
                    ' unchanged.
                    If just_downloaded = True Then

                        Try
                            str_scan = nc_card.file_name

                            ' The local name is the text after the last '/', '"' or '\'. The regex
                            ' then removes newlines and the characters \ / : * ? " < |, which
                            ' Windows does not allow in file names.
                            nc_card.file_name = nc_card.file_name.Substring(nc_card.file_name.LastIndexOfAny("/""\") + 1)
                            nc_card.file_name = System.Text.RegularExpressions.Regex.Replace(nc_card.file_name, "[\n\x5c\x2f\x3a\x2a\x3f\x22\x3c\x3f\x7c]", "")
                            If nc_card.file_name.ToLower.EndsWith(".mp3") = True Then
                                file_ext = ".mp3"
                            End If

                            ' An existing file of that name is not overwritten. The name becomes
                            ' the current date and time as text with the same characters removed,
                            ' plus ".mp3" when the URL name ended so. CreateNew below would
                            ' otherwise throw.
                            If IO.File.Exists(path_netcasts & retry.title & "\" & nc_card.file_name) Then
                                nc_card.file_name = Now()
                                nc_card.file_name = System.Text.RegularExpressions.Regex.Replace(nc_card.file_name, "[\n\x5c\x2f\x3a\x2a\x3f\x22\x3c\x3f\x7c]", "")
                                nc_card.file_name = nc_card.file_name & file_ext
                            End If

                            'lock the list before using it
                            set_columns()

                            ' lock_list is a shared flag that serialises list view updates with
                            ' other code. It is polled every 100 ms and released after the panel
                            ' is placed.
                            Do While lock_list = True
                                sleep_do(100)
                            Loop
                            lock_list = True

                            'scroll list to show the current netcast
                            getncItem = lv1.FindItemWithText("     " & nc_card.title)
                            ' Rows are found by their text, which is five spaces plus the episode
                            ' title. If no row matches, the following line throws and the whole
                            ' positioning block is skipped by its Catch.
                            lv_index = lv1.Items.IndexOf(getncItem)
                            getncItem.EnsureVisible()

                            ledger_lines()
                            ListScroll.Value = lv1.TopItem.Index

                            getncItem_pos_y = getncItem.Position.Y
                            progPanel.Top = lv1.GetItemRect(lv_index).Location.Y + lv1.Location.Y
                            ' The progress panel is placed on the item's row, just right of the
                            ' first four columns.
                            progPanel.Left = lv1.Location.X + lv1.Columns(0).Width + lv1.Columns(1).Width + lv1.Columns(2).Width + lv1.Columns(3).Width

                            ProgressBar1.Value = 0
                            lblProgress.Text = ""
                            lv1.Update()

                            'unlock the list
                            lock_list = False
                            Application.DoEvents()
                        Catch
                        End Try

                        Try
                            webRq = Net.WebRequest.Create(str_scan)

                            If proxy_port.Equals("No Proxy") = False Then
                                foundProxy = New System.Net.WebProxy(proxy_addr & ":" & proxy_port, True)
                                foundProxy.Credentials = New System.Net.NetworkCredential(proxy_uid, proxy_pwd)
                                webRq.Proxy = foundProxy
                            End If

                            webRp = webRq.GetResponse
                            IOS = webRp.GetResponseStream

                            ' CreateNew fails if the file exists. The Catch below then deletes
                            ' that path, which is the reason for the rename above.
                            sFilestream = New IO.FileStream(path_netcasts & retry.title & "\" & nc_card.file_name, IO.FileMode.CreateNew, IO.FileAccess.Write)

                            total_read = 0
                            cBuffer.Initialize()
                            progPanel.Visible = True
                            Application.DoEvents()
                            Do
                                ' The stream is read in chunks of up to 20480 bytes, and only the
                                ' bytes actually read are written. The loop ends when Read returns
                                ' 0.
                                cBytes = IOS.Read(cBuffer, 0, 20480)
                                If cBytes > 0 Then
                                    sFilestream.Write(cBuffer, 0, cBytes)
                                End If

                                total_read = total_read + cBytes
                                ' Raising the expected size to the bytes read keeps the percentage
                                ' at or below 100 when the feed's length was too small. Exactly
                                ' 100 shows as 99 until the loop ends. Example: 1,500,000 of
                                ' 3,000,000 bytes shows 50.
                                If total_read > expected_length Then expected_length = total_read
                                If (total_read / expected_length) * 100 = 100 Then
                                    ProgressBar1.Value = 99
                                Else
                                    ProgressBar1.Value = CInt((total_read / expected_length) * 100)
                                End If
                                ' Shown in units of 1,000,000 bytes, so 1,500,000 bytes reads "
                                ' Received: 1.500 mb".
                                lblProgress.Text = " Received: " & Format((total_read / 1000000), "##0.000") & " mb"

                                ' A cancel of 30 or more stops mid-download. The partial file is
                                ' deleted, the item's status is left as it was, and the current
                                ' retry list is returned without the file write below.
                                If cancel_scan >= 30 Then
                                    Application.DoEvents()
                                    'clean out files and memory - leave status as P0#SFX
                                    IOS.Close()
                                    webRp.Close()
                                    If Not sFilestream Is Nothing Then sFilestream.Close()
                                    If IO.File.Exists(path_netcasts & retry.title & "\" & nc_card.file_name) Then IO.File.Delete(path_netcasts & retry.title & "\" & nc_card.file_name)

                                    progPanel.Visible = False
                                    ProgressBar1.Value = 0
                                    lblProgress.Text = ""
                                    dispList("Full", alNetcast)
                                    lv1.Refresh()
                                    Return alRetry
                                End If
                                Application.DoEvents()
                            Loop While cBytes > 0

                            ProgressBar1.Value = 100
                            lblProgress.Text = " Checking ..."
                            Application.DoEvents()
                            Try
                                IOS.Close()
                                webRp.Close()
                                sFilestream.Close()
                            Catch ex As Exception
                                'Do Nothing
                            End Try
                        Catch ex As Exception
                            ' On any download error, the streams are closed and any partial file
                            ' is deleted. The missing file then counts as a failure in the next
                            ' step.
                            Application.DoEvents()
                            Try
                                IOS.Close()
                                webRp.Close()
                                sFilestream.Close()
                            Catch ex3 As Exception
                                'Do Nothing
                            End Try
                            Try
                                If IO.File.Exists(path_netcasts & retry.title & "\" & nc_card.file_name) Then IO.File.Delete(path_netcasts & retry.title & "\" & nc_card.file_name)
                            Catch
                            End Try
                        End Try

                        Try
                            ' Success is judged only by the file existing. The item then gets
                            ' "#P0#SX" and its duration is read from the file.
                            If IO.File.Exists(path_netcasts & retry.title & "\" & nc_card.file_name) Then
                                If expected_length - 500 > FileLen(path_netcasts & retry.title & "\" & nc_card.file_name) Then
                                End If

                                'If file is good, then
                                'Update status - all good
                                'Add duration
                                nc_card.status = "#P0#SX"
                                nc_card.duration = getDuration(path_netcasts & retry.title & "\" & nc_card.file_name)

                            Else

                                ' The two digits after "#SF" are the failure count. "#P0#SF02"
                                ' gives 2, then 3, and the status becomes "#P0#SF03". If those two
                                ' characters are not digits, Parse throws and the status stays
                                ' unchanged.
                                fail_count = Integer.Parse(nc_card.status.Substring(nc_card.status.IndexOf("#SF") + 3, 2))
                                fail_count = fail_count + 1

                                ' A fourth failure, a count above 3, gives "#P0#SFX". The netcast,
                                ' title and file name are then appended to the old netcasts data
                                ' file under the lock_nc_archive flag.
                                If fail_count > 3 Then
                                    'did it fail 3 times?
                                    'If yes then change status to #sfx and archive the netcast
                                    nc_card.status = "#P0#SFX"
                                    'archive status of #SFX
                                    Do While lock_nc_archive = True
                                        sleep_do(100)
                                    Loop
                                    lock_nc_archive = True
                                    fsNetcasts = IO.File.AppendText(path_data & old_netcasts)
                                    fsNetcasts.WriteLine(nc_card.netcast)
                                    fsNetcasts.WriteLine(nc_card.title)
                                    fsNetcasts.WriteLine(nc_card.file_name)
                                    fsNetcasts.Close()
                                    lock_nc_archive = False

                                ElseIf fail_count < 10 Then
                                    ' Counts below 10 are zero-padded to two digits, so the
                                    ' Substring(…, 2) parse above keeps working.
                                    nc_card.status = "#P0#SF" & "0" & fail_count.ToString()
                                Else
                                    nc_card.status = "#P0#SF" & fail_count.ToString()
                                End If

                            End If

                        Catch
                        End Try

                    ElseIf feed_read = True Then
                        'File could not be found in the xml file - mark the netcast as #SFX
                        'A feed that could not be read leaves the item for the next retry
                        nc_card.status = "#P0#SFX"
                    End If
                    ' Stores the updated item back at its index before the list is filtered and
                    ' saved.
                    alNetcast(cnt) = nc_card
                    'save the netcasts that are not marked #SFX to file
                    If any_failed = True Then
                        'rewrite new_netcasts.dat file using array list
                        alRetry.Clear()
                        ' Items marked "#SFX" are dropped, so exhausted retries leave the saved
                        ' list. The outer loop reassigns nc_card from the index, so reusing it
                        ' here is harmless.
                        For Each nc_card In alNetcast
                            If nc_card.status.IndexOf("#SFX") = -1 Then alRetry.Add(nc_card)
                        Next

                        Do While lock_new_nc = True
                            sleep_do(100)
                        Loop
                        lock_new_nc = True
                        Try
                            ' The file is rewritten in full with six lines per item: netcast,
                            ' title, file name, pubDate, status and duration. Any order change
                            ' must match whatever reads this file. lock_new_nc guards it against
                            ' concurrent writers.
                            fsNetcasts = IO.File.CreateText(path_data & new_netcasts)
                            For Each nc_card In alRetry
                                fsNetcasts.WriteLine(nc_card.netcast)
                                fsNetcasts.WriteLine(nc_card.title)
                                fsNetcasts.WriteLine(nc_card.file_name)
                                fsNetcasts.WriteLine(nc_card.pub_date)
                                fsNetcasts.WriteLine(nc_card.status)
                                fsNetcasts.WriteLine(nc_card.duration)
                            Next
                            fsNetcasts.Close()
                        Catch ex As Exception
                            MsgBox("Retry Funct - cannot write netcasts to file", MsgBoxStyle.Critical, Nothing)
                        End Try
                        lock_new_nc = False
                    End If
                    dispList("Full", alNetcast)
                End If
            End If
            ' A cancel of 20 or more, checked after every item, hides the progress panel and
            ' returns the list as built so far.
            If cancel_scan >= 20 Then
                progPanel.Visible = False
                ProgressBar1.Value = 0
                lblProgress.Text = ""
                Application.DoEvents()
                Return alRetry
            End If
        Next
        ' The filtered list, without "#SFX" items, is returned only when some item was retried;
        ' otherwise the input list comes back unchanged.
        If any_failed = True Then
            Return alRetry
        End If
        Return alNetcast
    End Function
#End Region

End Class
