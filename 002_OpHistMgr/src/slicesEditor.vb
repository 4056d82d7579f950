''' <summary>
''' Dialog that edits one profile entry, a slice, beam or error, inside
''' OpHist.configs(initialConfigIndex).prfList and mirrors the change in OpHist's list boxes. Before
''' showing it, the caller sets the public initial fields and fills sliceBox and procList. Load then
''' records the starting name and process list. OK compares the current controls with those starting
''' values and then does one of three things: renames an entry marked deleted, appends a new entry,
''' or edits the entry at initialProfileIndex. Every change it makes sets prfEdited.
''' </summary>
Public Class slicesEditor
    Dim initialSlice As String
    Public initialType As String
    Dim initialIndex As Integer
    Dim initialProcs As List(Of String)
    Dim initialNumProcs As Integer
    Public initialProfileIndex As Integer
    Public initialConfigIndex As Integer
    Public initialColor As Drawing.Color
    ''' <summary>
    ''' Set by adding or double-click removing a process, so that OK rewrites the stored states
    ''' string only when the list was actually edited.
    ''' </summary>
    Dim procListChanged As Boolean

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        'check for changes
        Dim itmIndex As Integer
        Dim changed As Boolean
        Dim alreadyListed As Boolean
        Dim strColor As String
        Dim newProfile As OpHist.PrfCfg
        Dim len As Integer
        Dim concatProcs As String
        Dim index As Integer
        Dim tmpStr As String
        If sliceBox.Text <> initialSlice Then
            ' Renaming a "(deleted)" entry revives it in place, and changed stays False. The Else
            ' branch below therefore also applies type, color and process edits to that same
            ' entry.
            If initialSlice.Contains("deleted") Then
                'if initial slice name is marked as deleted and we want to add it
                'again, no need to duplicate the config entries, we just need to
                'rename it: it's listed in the selected list box in OpHist window
                'as "slicename(deleted) and we will change it to "slicename"
                OpHist.configs(initialConfigIndex).prfList(initialProfileIndex).name = OpHist.GetFilledCharArray(sliceBox.Text, 64)
                itmIndex = OpHist.ProfileList.FindStringExact(initialSlice)
                If itmIndex >= 0 Then
                    OpHist.ProfileList.Items.Item(itmIndex) = sliceBox.Text
                End If
            Else
                ' A new name on an entry that is not deleted adds a separate profile and leaves
                ' the original entry untouched.
                changed = True
            End If
        End If
        If changed Then
            'for adding a new slice or the name of the slice has been changed and is
            'not found in the list, add new slices and change the name 
            If OpHist.configs(initialConfigIndex).prfList Is Nothing Then
                len = 0
            Else
                ' UBound is the last index, so three entries give len 3 and the new profile goes
                ' at index 3.
                len = UBound(OpHist.configs(initialConfigIndex).prfList) + 1
            End If
            ' If the name already exists, nothing is added, yet the dialog still closes with OK.
            For index = 0 To len - 1
                If OpHist.GetTrimmedString(New String(OpHist.configs(initialConfigIndex).prfList(index).name)) = sliceBox.Text Then
                    alreadyListed = True
                    Exit For
                End If
            Next
            If Not alreadyListed Then
                OpHist.configs(initialConfigIndex).prfEdited = True
                ' Color is stored as text of the form "R,G,B" built with Str.
                strColor = Str(colorLabel.BackColor.R) + "," + Str(colorLabel.BackColor.G) + "," + Str(colorLabel.BackColor.B)
                newProfile = New OpHist.PrfCfg
                ' Each text is converted to a char array of fixed width: 64 for the name, 16 for
                ' the type and color, and 512 for the states.
                newProfile.name = OpHist.GetFilledCharArray(sliceBox.Text, 64)
                newProfile.type = OpHist.GetFilledCharArray(typeCombo.Text, 16)
                newProfile.color = OpHist.GetFilledCharArray(strColor, 16)
                OpHist.colorLabel.BackColor = colorLabel.BackColor
                'list all the processes
                concatProcs = ""
                ' Loops through all items.
                For index = 0 To procList.Items.Count - 1
                    If index > 0 Then
                        concatProcs = concatProcs + ","
                    End If
                    concatProcs += OpHist.GetTrimmedString(procList.Items.Item(index))

                    OpHist.SliceList.Items.Add(procList.Items.Item(index))
                Next
                newProfile.states = OpHist.GetFilledCharArray(concatProcs, 512)
                ' ReDim Preserve grows the array by one while keeping the existing entries. The
                ' same step creates a one-element array when prfList was Nothing.
                ReDim Preserve OpHist.configs(initialConfigIndex).prfList(len)
                OpHist.configs(initialConfigIndex).prfList(len) = newProfile
                ' prfListSize is kept equal to the element count.
                OpHist.configs(initialConfigIndex).prfListSize = len + 1

                OpHist.ProfileList.Items.Add(New String(newProfile.name))
                OpHist.configs(initialConfigIndex).prfEdited = True
            End If
        Else

            ' Only fields that differ from their starting values are written back, each to the
            ' entry at initialProfileIndex.
            If typeCombo.Text <> initialType Then
                OpHist.configs(initialConfigIndex).prfEdited = True
                OpHist.configs(initialConfigIndex).prfList(initialProfileIndex).type = OpHist.GetFilledCharArray(typeCombo.Text, 16)
            End If
            If colorLabel.BackColor <> initialColor Then
                OpHist.configs(initialConfigIndex).prfEdited = True
                ' Trim drops the leading space that Str puts on non-negative numbers, so red gives
                ' "255,0,0".
                strColor = Str(colorLabel.BackColor.R).Trim + "," + Str(colorLabel.BackColor.G).Trim + _
                    "," + Str(colorLabel.BackColor.B).Trim
                OpHist.configs(initialConfigIndex).prfList(initialProfileIndex).color = OpHist.GetFilledCharArray(strColor, 16)
                OpHist.colorLabel.BackColor = colorLabel.BackColor
            End If
            If removeStateBox.Checked Then
                OpHist.configs(initialConfigIndex).prfEdited = True
                ' Removal never shrinks the array. It marks the type as "deleted" and appends
                ' "(deleted)" to the visible item, which is the marker checked in initialSlice
                ' when the dialog is opened again.
                OpHist.configs(initialConfigIndex).prfList(initialProfileIndex).type = "deleted".ToCharArray()
                itmIndex = OpHist.ProfileList.FindStringExact(sliceBox.Text)
                If itmIndex >= 0 Then
                    tmpStr = OpHist.GetTrimmedString(OpHist.ProfileList.Items.Item(itmIndex))
                    OpHist.ProfileList.Items.Item(itmIndex) = tmpStr + "(deleted)"
                End If

            End If
            If procListChanged Then
                OpHist.configs(initialConfigIndex).prfEdited = True
                concatProcs = "" 'concatenated list
                For index = 0 To procList.Items.Count - 1
                    If index > 0 Then
                        concatProcs += ","
                    End If
                    concatProcs += OpHist.GetTrimmedString(procList.Items(index))
                Next
                ' The whole states string is rebuilt from the current list, in the same comma
                ' format used when adding.
                OpHist.configs(initialConfigIndex).prfList(initialProfileIndex).states = OpHist.GetFilledCharArray(concatProcs, 512)
            End If

        End If
        'check for changes:
        'remove, change name, add new slice to the table and existing BEAM or ERROR
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Offers the three profile types, preselects initialType if it matches one of them, and
    ''' snapshots the name and processes that were filled in before the dialog was shown.
    ''' </summary>
    Private Sub slicesEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim index As Integer
        typeCombo.Items.Add("slice")
        typeCombo.Items.Add("beam")
        typeCombo.Items.Add("error")
        index = typeCombo.FindStringExact(initialType)
        If index >= 0 Then
            typeCombo.SelectedIndex = index
        End If
        initialSlice = sliceBox.Text
        initialNumProcs = procList.Items.Count()
        initialProcs = New List(Of String)()
        For index = 0 To initialNumProcs - 1
            initialProcs.Add(procList.Items(index))
        Next
        If initialNumProcs > 0 Then
            ' Preselects the first listed process in procCombo. If that process is not found,
            ' FindStringExact returns -1, which clears the selection.
            index = procCombo.FindStringExact(procList.Items(0))
        Else
            index = 0
        End If
        ' With no procedure offered, none is selected.
        If index < procCombo.Items.Count Then procCombo.SelectedIndex = index
        ' initialColor is also the baseline that OK compares against to detect a color change.
        colorLabel.BackColor = initialColor
    End Sub

    Private Sub colorButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles colorButton.Click
        If ColorDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            colorLabel.BackColor = ColorDialog1.Color
        End If

    End Sub

    Private Sub procList_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles procList.DoubleClick
        ' Deletes the procedure if selected by double-clicking it.
        If procList.SelectedIndex >= 0 Then
            procList.Items.RemoveAt(procList.SelectedIndex)
            procListChanged = True
        End If
    End Sub

    Private Sub addProcButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles addProcButton.Click
        ' And evaluates both sides. A blank entry or a process already in the list is skipped.
        If Len(procCombo.Text) > 0 And Not procList.Items.Contains(procCombo.Text) Then
            procList.Items.Add(procCombo.Text)
            procListChanged = True
        End If
    End Sub

    Private Sub typeCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles typeCombo.SelectedIndexChanged

    End Sub

End Class
