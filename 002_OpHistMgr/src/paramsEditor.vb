''' <summary>
''' A dialog that edits the parameter entries of the configuration selected in OpHist.CfgList,
''' changing OpHist.configs in place. On load it fills the property choices from OpHist.paramPrp and
''' selects the first list entry, which fills the property, device and tag fields. Picking a
''' property asks the server for matching devices. Adding appends an entry or renames an existing
''' one, and double-clicking marks one deleted. Every change is mirrored by index into both this
''' ParamList and OpHist.ParamList, so both lists must stay in cfgList order.
''' </summary>
Public Class paramsEditor

    ''' <summary>
    ''' Only the add and delete handlers set this flag, and only OK reads it.
    ''' </summary>
    Dim paramListChanged As Boolean
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If paramListChanged Then
            ' Entries were already changed in place, so Cancel does not undo them; it only skips
            ' setting cfgEdited.
            Dim cfgIdx As Integer = OpHist.CfgList.SelectedIndex
            OpHist.configs(cfgIdx).cfgEdited = True
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub paramPrpBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles paramPrpBox.SelectedIndexChanged
        'update the list of devices for all machines that have the corresponding parameter:
        Dim context As String = "/" + OpHist.contextCombo.SelectedItem + "/ARCHIVER"
        Dim filter As String = paramPrpBox.SelectedItem + ".NAM"
        Dim devices() As String
        Dim nDev As Integer
        Dim ret As Integer
        Dim idev As Integer
        ret = OpHist.GetNameListFromServer(context, filter, "", devices, nDev)
        ' Only a return of 0 refreshes the device box; any other value leaves its previous items
        ' in place.
        If (ret = 0) Then
            paramDevBox.Items.Clear()

            For idev = 0 To nDev - 1
                ' Names ending in ".NAM" are dropped, so only device names are offered.
                If Not devices(idev).EndsWith(".NAM") Then
                    paramDevBox.Items.Add(devices(idev))
                End If
            Next idev
            ' With no device left after filtering, none is selected.
            If paramDevBox.Items.Count > 0 Then paramDevBox.SelectedIndex = 0
        End If

        ' Choosing a property overwrites any typed tag with the property name.
        paramTagBox.Text = paramPrpBox.SelectedItem
    End Sub

    Private Sub ParamList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ParamList.SelectedIndexChanged
        ' Clearing or replacing items can leave no selection (-1), which would index cfgList out
        ' of range.
        If ParamList.SelectedIndex < 0 Then Exit Sub
        Dim iCfg As Integer = OpHist.CfgList.SelectedIndex
        Dim device As String
        Dim foundIndex As Integer
        ' The list position is used directly as the cfgList index.
        Dim idevice As Integer = ParamList.SelectedIndex

        device = OpHist.GetTrimmedString(OpHist.configs(iCfg).cfgList(idevice).dev)
        Dim prp As String = OpHist.GetTrimmedString(OpHist.configs(iCfg).cfgList(idevice).prp)
        Dim desc As String = OpHist.GetTrimmedString(OpHist.configs(iCfg).cfgList(idevice).desc)

        ' Selecting the property fires paramPrpBox_SelectedIndexChanged, which reloads the devices
        ' and overwrites the tag, so the device lookup and the tag assignment must come after it.
        foundIndex = paramPrpBox.FindStringExact(prp)
        If foundIndex >= 0 Then
            paramPrpBox.SelectedIndex = foundIndex
        End If

        ' A device missing from the refreshed list leaves the current device selection unchanged.
        foundIndex = paramDevBox.FindStringExact(device)
        If foundIndex >= 0 Then
            paramDevBox.SelectedIndex = foundIndex
        End If

        paramTagBox.Text = desc

    End Sub

    Private Sub paramsEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' fill the Property list with the content of the Param control list
        ' this is the list that contain the existing properties that can be monitored
        paramPrpBox.Items.Clear()
        Dim idev As Integer
        ' addButton adds new properties to the shared paramPrp list, so they appear here the next
        ' time the dialog loads.
        For idev = 0 To OpHist.paramPrp.Count - 1
            paramPrpBox.Items.Add(OpHist.paramPrp(idev))
        Next
        ' Fills the fields from the first entry; an empty ParamList leaves them empty.
        If ParamList.Items.Count > 0 Then ParamList.SelectedIndex = 0

    End Sub


    Private Sub ParamList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ParamList.DoubleClick
        ' remove the double clicked parameters
        If ParamList.SelectedIndex < 0 Then Exit Sub
        Dim iCfg As Integer = OpHist.CfgList.SelectedIndex
        Dim idevice As Integer = ParamList.SelectedIndex
        ' keep the information of the deleting items in case they might be added later
        OpHist.configs(iCfg).cfgList(idevice).tag = OpHist.GetFilledCharArray("deleted", 16)
        Dim device As String = OpHist.GetTrimmedString(ParamList.Items(idevice).ToString)
        ParamList.Items(idevice) = device + "(deleted)"
        OpHist.ParamList.Items(idevice) = device + "(deleted)"
        paramListChanged = True
    End Sub

    Private Sub addButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles addButton.Click
        ' An empty tag is rejected before anything changes.
        If Len(paramTagBox.Text) = 0 Then
            MsgBox("Please provide a descriptive tag for this parameter")
            Exit Sub
        End If
        ' Determine if the config file contains this parameter and if it is a new parameter
        Dim newParam As Boolean = True
        Dim iCfg As Integer = OpHist.CfgList.SelectedIndex
        Dim nDev As Integer = OpHist.configs(iCfg).cfgListSize
        Dim idevice As Integer
        Dim device, prp As String
        For idevice = 0 To nDev - 1
            device = OpHist.GetTrimmedString(OpHist.configs(iCfg).cfgList(idevice).dev)
            prp = OpHist.GetTrimmedString(OpHist.configs(iCfg).cfgList(idevice).prp)
            If (prp = paramPrpBox.Text And device = paramDevBox.Text) Then
                Dim desc As String = OpHist.GetTrimmedString(OpHist.configs(iCfg).cfgList(idevice).desc)
                ' An identical property, device and description means nothing changes, so the
                ' method exits without setting the changed flag.
                If (desc = paramTagBox.Text) Then
                    Exit Sub
                End If
                ' After Exit For, idevice still holds the matching index that the rename branch
                ' uses.
                newParam = False
                Exit For
            End If
        Next idevice

        If newParam Then
            Dim newDevice As New OpHist.McaCfg
            newDevice.ctx = OpHist.GetFilledCharArray(OpHist.contextCombo.SelectedItem.ToString, 32)
            newDevice.srv = OpHist.GetFilledCharArray("ARCHIVER", 32)
            newDevice.prp = OpHist.GetFilledCharArray(paramPrpBox.Text, 64)
            newDevice.dev = OpHist.GetFilledCharArray(paramDevBox.Text, 64)
            newDevice.desc = OpHist.GetFilledCharArray(paramTagBox.Text, 64)
            ' For a cfgListSize of 3, this gives indexes 0 to 3, and the new entry is stored at
            ' index 3 with size 4.
            ReDim Preserve OpHist.configs(iCfg).cfgList(nDev)
            OpHist.configs(iCfg).cfgList(nDev) = newDevice
            OpHist.configs(iCfg).cfgListSize = nDev + 1
            ParamList.Items.Add(paramTagBox.Text)
            paramListChanged = True
            ' The Contains check keeps the shared property list free of duplicates.
            If Not OpHist.paramPrp.Contains(paramPrpBox.Text) Then OpHist.paramPrp.Add(paramPrpBox.Text)

            OpHist.ParamList.Items.Add(paramTagBox.Text)
        Else
            ' Only desc is rewritten; ctx, srv, prp, dev and tag are kept.
            OpHist.configs(iCfg).cfgList(idevice).desc = OpHist.GetFilledCharArray(paramTagBox.Text, 64)
            ParamList.Items(idevice) = paramTagBox.Text
            OpHist.ParamList.Items(idevice) = paramTagBox.Text
        End If
        ' This is reached on both the add and the rename paths, so OK will mark the configuration
        ' edited.
        paramListChanged = True

    End Sub

End Class
