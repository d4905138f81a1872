Imports System.Runtime.InteropServices

''' <summary>
''' Setup and options dialog. OK saves the settings, marks setup as done and hands the values to
''' Module1 as Form1_Load does; Install makes the program's folder on the chosen phone drive.
''' </summary>
Public Class config_form

    ''' <summary>
    ''' Loads the saved settings into the controls. A saved phone drive that is not in the drive
    ''' list falls back to the list's last entry.
    ''' </summary>
    Private Sub config_form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtRoot.Text = My.Settings.nx_root
        numDay.Value = My.Settings.nx_gap_day
        numHour.Value = My.Settings.nx_gap_hour
        txtPrAddr.Text = My.Settings.nx_pr_addr
        cmbPrPort.Text = My.Settings.nx_pr_port
        txtPrUid.Text = My.Settings.nx_pr_uid
        txtPrPwd.Text = My.Settings.nx_pr_pwd
        txtBtPort.Text = My.Settings.nx_bt_port
        chkPhUpdate.Checked = My.Settings.nx_ph_update
        lblDrive.Text = "Installed on: " & My.Settings.nx_ph_drive
        If cmbDrive.Items.Contains(My.Settings.nx_ph_drive) Then
            cmbDrive.SelectedItem = My.Settings.nx_ph_drive
        Else
            cmbDrive.SelectedIndex = cmbDrive.Items.Count - 1
        End If
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' A blank data folder is refused before anything is saved, so nx_init stays False and a
        ' first-run Form1_Load still ends after the dialog closes.
        If txtRoot.Text.Trim.Length = 0 Then
            MsgBox("Warning! You must enter a data folder for NetcastXpress", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        My.Settings.nx_root = txtRoot.Text.Trim
        My.Settings.nx_gap_day = CInt(numDay.Value)
        My.Settings.nx_gap_hour = CInt(numHour.Value)
        My.Settings.nx_pr_addr = txtPrAddr.Text
        My.Settings.nx_pr_port = cmbPrPort.Text
        My.Settings.nx_pr_uid = txtPrUid.Text
        My.Settings.nx_pr_pwd = txtPrPwd.Text
        My.Settings.nx_bt_port = txtBtPort.Text
        My.Settings.nx_ph_update = chkPhUpdate.Checked
        My.Settings.nx_ph_drive = My.Settings.nx_ph_drive ' Mono's Save writes a setting never assigned as empty
        ' Form1_Load checks this flag after ShowDialog returns. Without it, the first run exits.
        My.Settings.nx_init = True
        My.Settings.Save()

        ' Repeats Form1_Load's derivation, because on a first run Form1_Load assigned these before
        ' the dialog saved the new values.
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
        ' 2 days and 3 hours gives 172800 + 10800 = 183600 seconds. Unlike Form1_Load, there is no
        ' fallback to 4800 here.
        scan_gap_dbl = My.Settings.nx_gap_day * 86400 + My.Settings.nx_gap_hour * 3600
        ' Keeps Form1's phone checkbox in step with the saved choice.
        Form1.checkPhone.Checked = chkPhUpdate.Checked

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Finds the one connected phone, makes the phone_data_dir folder on the chosen drive and
    ''' keeps that drive as the phone drive.
    ''' </summary>
    Private Sub btnInstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInstall.Click
        ' hDM and hFS are handles filled in by the calls. rc keeps -1 unless CONACreateFolder
        ' runs, so only a create attempt can clear the warning.
        Dim hDM, count, hFS, deviceID As Integer
        Dim media As Integer = 1
        Dim rc As Integer = -1
        Dim buffer As IntPtr
        Dim device As CONADefinitions.CONAPI_DEVICE

        ConnAPI.CONAInitialize(11, "Nokia", Nothing)
        CONADeviceManagement.CONAOpenDM(hDM)
        CONADeviceManagement.CONAGetDeviceCount(hDM, count)
        ' Only exactly one connected device proceeds. With zero or several devices, folder
        ' creation is skipped.
        If count = 1 Then
            ' The buffer holds one device structure, matching the count of 1 passed to
            ' CONAGetDevices. It is freed as soon as the structure is copied out.
            buffer = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(CONADefinitions.CONAPI_DEVICE)))
            CONADeviceManagement.CONAGetDevices(hDM, 1, buffer)
            device = CType(Marshal.PtrToStructure(buffer, GetType(CONADefinitions.CONAPI_DEVICE)), CONADefinitions.CONAPI_DEVICE)
            Marshal.FreeHGlobal(buffer)
            If CONAFileSystem.CONAOpenFS(device.pstrSerialNumber, media, hFS, deviceID) = CONA_OK Then
                ' The folder is made under the drive chosen in cmbDrive, prefixed with two
                ' backslashes.
                rc = CONAFileSystem.CONACreateFolder(hFS, phone_data_dir, "\\" & cmbDrive.Text)
                CONAFileSystem.CONACloseFS(hFS)
            End If
        End If
        ' The device manager is closed and the library uninitialized on every path, whether or not
        ' a phone was found.
        CONADeviceManagement.CONACloseDM(hDM)
        ConnAPI.CONAUninitialize(0)

        ' Only a successful create changes the saved phone drive, phone_drive and the label.
        ' Form1_Load starts phone polling only when that drive is not "NONE".
        If rc = CONA_OK Then
            My.Settings.nx_ph_drive = cmbDrive.Text
            My.Settings.Save()
            phone_drive = cmbDrive.Text
            lblDrive.Text = "Installed on: " & cmbDrive.Text
        Else
            MsgBox("Warning! There is a problem with the phone link. Check that the phone is connected to Nokia PC Suite then restart and retry.", MsgBoxStyle.Exclamation)
        End If
    End Sub

End Class
