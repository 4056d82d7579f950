''' <summary>
''' A dialog that edits one state in OpHist and the procedures linked to it. On load it snapshots
''' the trigger name, description and listed procedures. The user adds procedures from the combo or
''' removes them by double-clicking the list. On OK the current fields are compared with that
''' snapshot: a changed trigger name adds a new state, otherwise the description and removal flag go
''' to the entry at stateIndex. Procedures are then linked to or unlinked from the trigger name.
''' </summary>
Public Class statesEditor

    Private initialState As String
    Private initialDesc As String
    Private initialIndex As Integer
    Private initialProcs As List(Of String)
    Private initialNumProcs As Integer
    Public stateIndex As Integer

    Private Function makeValidName(ByVal name As String)
        ' Only spaces are replaced, so "low oil" becomes "low_oil" and all other characters are
        ' kept.
        Dim name_valid = name.Replace(" ", "_")
        makeValidName = name_valid
    End Function

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        Dim createNewState As Boolean
        Dim procIndex As Integer
        Dim newProc As Proc
        Dim newState As State

        ' The comparison is exact and case-sensitive, so any change to the name, even of case,
        ' adds a new state and leaves the old one untouched.
        If triggerBox.Text = initialState Then
            createNewState = False
        Else
            createNewState = True
        End If

        '1. deal with changes to states
        If createNewState Then

            ' -1 tells the caller that no existing index was edited.
            stateIndex = -1
            newState = New State

            ' The cleaned name is written back to the box so the procedure links below use the
            ' same name as the new state.
            triggerBox.Text = makeValidName(triggerBox.Text)
            newState.name = triggerBox.Text
            newState.tag = descriptionBox.Text
            newState.machine = 1
            newState.isEdited = True

            OpHist.addNewState(newState)
            ' With the snapshot empty, every listed procedure counts as newly added and none is
            ' unlinked.
            initialProcs.Clear()

        Else

            If descriptionBox.Text <> initialDesc Then
                OpHist.states(stateIndex).isEdited = True
                OpHist.states(stateIndex).tag = descriptionBox.Text
            End If

            If removeStateBox.Checked Then
                OpHist.states(stateIndex).isEdited = True
                OpHist.states(stateIndex).isRemoved = True
            End If

        End If

        '2. deal with changes to procedures in state/creating new procedures
        For i = 0 To procList.Items.Count - 1
            ' Procedures present both before and now are struck from the snapshot, so after the
            ' loop it holds only those the user removed.
            If initialProcs.Contains(procList.Items(i)) Then
                initialProcs.Remove(procList.Items(i))
            Else
                ' The position found in ProcList is used directly as an index into OpHist.procs,
                ' so the code relies on the two lining up.
                procIndex = OpHist.ProcList.FindStringExact(procList.Items(i))
                If procIndex >= 0 Then
                    OpHist.procs(procIndex).isEdited = True
                    OpHist.procs(procIndex).states.Add(triggerBox.Text)
                    OpHist.procs(procIndex).nstates = OpHist.procs(procIndex).nstates + 1
                Else
                    newProc = New Proc
                    newProc.name = procList.Items(i)
                    newProc.nstates = 1
                    newProc.states = New List(Of String)
                    newProc.states.Add(triggerBox.Text)
                    newProc.machine = 1
                    newProc.isEdited = True
                    OpHist.addNewProc(newProc)
                End If
            End If
        Next i

        If initialProcs.Count > 0 Then
            For i = 0 To initialProcs.Count - 1
                procIndex = OpHist.ProcList.FindStringExact(initialProcs(i))
                If procIndex >= 0 Then
                    ' A procedure is unlinked only if it lists this state, so nstates moves only
                    ' together with states.
                    If OpHist.procs(procIndex).states.Contains(triggerBox.Text) Then
                        OpHist.procs(procIndex).isEdited = True
                        OpHist.procs(procIndex).states.Remove(triggerBox.Text)
                        OpHist.procs(procIndex).nstates = OpHist.procs(procIndex).nstates - 1
                    End If
                End If
            Next i
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub statesEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        initialState = triggerBox.Text
        initialDesc = descriptionBox.Text
        initialIndex = stateIndex
        initialNumProcs = procList.Items.Count

        ' Copied item by item so later edits to procList do not change the snapshot.
        initialProcs = New List(Of String)
        For i = 0 To initialNumProcs - 1
            initialProcs.Add(procList.Items(i))
        Next i

    End Sub

    Private Sub procList_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles procList.MouseDoubleClick

        ' A double-click with nothing selected does nothing.
        If procList.SelectedIndex >= 0 Then
            procList.Items.RemoveAt(procList.SelectedIndex)
        End If

    End Sub

    Private Sub addProcButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles addProcButton.Click

        Dim newName As String

        ' For example, "low oil" is stored as "Plow_oil"; a name already stored is not added again.
        newName = procCombo.Text
        ' The check is case-sensitive, so "pump" becomes "Ppump".
        If Not newName.StartsWith("P") Then
            newName = "P" + newName
        End If
        ' Emptiness is tested on the raw combo text, while the duplicate test uses the cleaned
        ' name.
        If Len(procCombo.Text) > 0 And (Not procList.Items.Contains(makeValidName(newName))) Then
            procList.Items.Add(makeValidName(newName))
        End If

    End Sub
End Class
