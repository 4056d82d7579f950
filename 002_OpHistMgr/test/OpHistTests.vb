Imports System.IO
Imports System.Diagnostics
Imports System.Reflection
Imports System.Text
Imports OpHistMgr

''' <summary>
''' Drives OpHist and its editors through the forms' default instances, as the program joins
''' them, each test on its own copy of the store that stubs/tine/seed.py writes for the tine
''' stand-in.
''' </summary>
Public Class OpHistTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh GUID gives each test instance its own store, since xUnit builds a new class instance
    ''' for every test.
    ''' </summary>
    Private ReadOnly store As String = Path.Combine(Path.GetTempPath(), "ophisttest" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Collects the caption of every modal form answered, so tests can count the message and input
    ''' boxes shown.
    ''' </summary>
    Private ReadOnly dialogs As New List(Of String)
    ''' <summary>
    ''' Typed into every text box of a modal dialog; Nothing until a test sets it.
    ''' </summary>
    Private answer As String
    ''' <summary>
    ''' A Windows Forms timer ticks through the message loop, including a modal dialog's own loop,
    ''' so it can close dialogs that block the test's call.
    ''' </summary>
    Private ReadOnly answerer As New Timer() With {.Interval = 50}

    Public Sub New()
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        While Not Directory.Exists(Path.Combine(root, "stubs"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        End While
        ' WaitForExit makes sure the seeded store is complete before anything reads it.
        Process.Start(New ProcessStartInfo("python3", Path.Combine(root, "stubs/tine/seed.py") & " " & store) With {.UseShellExecute = False}).WaitForExit()
        Environment.SetEnvironmentVariable("TINE_STORE", store)
        AddHandler answerer.Tick, AddressOf AnswerDialogs
        ' Started before any form loads, so dialogs raised during OpHist's load are answered too.
        answerer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The timer goes first, so no tick touches forms while they are being released.
        answerer.Dispose()
        With Forms
            ' Assigning Nothing to a default instance disposes that form, so the next test's
            ' access builds a fresh one that loads from its own store.
            .statesEditor = Nothing
            .slicesEditor = Nothing
            .paramsEditor = Nothing
            .OpHist = Nothing
        End With
        Directory.Delete(store, True)
    End Sub

    ''' <summary>Answers an open InputBox with the answer and OK, a MsgBox with its cancel button.</summary>
    Private Sub AnswerDialogs(ByVal sender As Object, ByVal e As EventArgs)
        ' Only modal forms are answered, and ToList snapshots them, because clicking a button
        ' closes the form and changes OpenForms during the loop.
        For Each d As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
            dialogs.Add(d.Text)
            Dim all As New List(Of Control)(d.Controls.Cast(Of Control)())
            ' A breadth-first walk over all nested controls: the list grows as children are
            ' appended, and the loop ends when the index catches up with the count.
            For i As Integer = 0 To Integer.MaxValue
                If i >= all.Count Then Exit For
                all.AddRange(all(i).Controls.Cast(Of Control)())
            Next
            For Each box As TextBox In all.OfType(Of TextBox)()
                box.Text = answer
            Next
            ' If(a, b) takes the first value that is not Nothing, so a message box without a
            ' CancelButton is closed with its AcceptButton instead.
            CType(If(all.OfType(Of TextBox)().Any(), d.AcceptButton, If(d.CancelButton, d.AcceptButton)), Button).PerformClick()
        Next
    End Sub

    ''' <summary>The program's default form instances, which the editors reach as OpHist.</summary>
    Private ReadOnly Property Forms As Global.OpHistMgr.My.MyProject.MyForms
        Get
            Return Global.OpHistMgr.My.MyProject.Forms
        End Get
    End Property

    Private Function Main() As OpHist
        ' The first access creates the default instance, and Show raises its Load, which fills the
        ' lists from the store.
        Dim f As OpHist = Forms.OpHist
        f.Show()
        Return f
    End Function

    ''' <summary>Calls a form's private event handler, as its control's event does.</summary>
    Private Shared Function Handler(ByVal form As Form, ByVal name As String, Optional ByVal e As EventArgs = Nothing) As Object
        ' The form is passed as sender, and EventArgs.Empty stands in when no arguments are given,
        ' matching the (sender, e) shape of the handlers.
        Return form.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {form, If(e, EventArgs.Empty)})
    End Function

    Private Shared Function Items(ByVal list As IEnumerable) As String()
        ' Each item is cut at its first NUL, so fixed-width padded names compare as plain text:
        ' "DEMO" followed by NULs becomes "DEMO".
        Return list.Cast(Of Object)().Select(Function(o) CStr(o).Split(ChrW(0))(0)).ToArray()
    End Function

    ''' <summary>The records of a store entry, as text up to the first NUL of each field width.</summary>
    Private Function Entry(ByVal entryPath As String, ByVal recordSize As Integer, Optional ByVal fieldOffset As Integer = 0, Optional ByVal fieldSize As Integer = 64) As String()
        Dim bytes = File.ReadAllBytes(Path.Combine(store, entryPath))
        ' The record count is the Int32 at byte 4 of the header, and records begin at byte 28; for
        ' example record 2 of size 136 with offset 64 is read from byte 28 + 272 + 64 = 364.
        Dim n = BitConverter.ToInt32(bytes, 4)
        Return Enumerable.Range(0, n).Select(Function(i) Encoding.ASCII.GetString(bytes, 28 + i * recordSize + fieldOffset, fieldSize).Split(ChrW(0))(0)).ToArray()
    End Function

    ''' <summary>Leaves a store entry with its header and no records.</summary>
    Private Sub EmptyEntry(ByVal entryPath As String)
        Dim bytes = File.ReadAllBytes(Path.Combine(store, entryPath)).Take(28).ToArray()
        ' Only the header is kept and its count set to zero, so readers find the entry present but
        ' holding no records.
        BitConverter.GetBytes(0).CopyTo(bytes, 4)
        File.WriteAllBytes(Path.Combine(store, entryPath), bytes)
    End Sub

    <Fact>
    Public Sub StartFillsEveryListFromTheFirstContext()
        Dim f = Main()
        Assert.Equal({"DEMO", "TEST"}, Items(f.contextCombo.Items))
        Assert.Equal("DEMO", f.contextCombo.Text)
        Assert.Equal({"INJECTION", "RAMP", "LUMI", "DUMP"}, Items(f.StatesList.Items))
        Assert.Equal({"PINJ", "PRUN", "PEND"}, Items(f.ProcList.Items))
        Assert.Equal({"INJECTION", "RAMP"}, Items(f.StateList.Items))
        Assert.Equal({"DEFAULT", "EXPERT"}, Items(f.CfgList.Items))
        Assert.Equal({"magnet 1 current", "supply 1 voltage"}, Items(f.ParamList.Items))
        Assert.Equal({"Filling", "Physics", "Faults"}, Items(f.ProfileList.Items))
        Assert.Equal({"CURRENT", "VOLTAGE", "TEMPERATURE"}, f.paramPrp.ToArray())

        ' A state and a configuration list left with no selection, as emptying them does.
        f.StatesList.SelectedIndex = -1
        f.CfgList.SelectedIndex = -1
        f.contextCombo.SelectedIndex = 1
        ' Switching to the second context reloads the states, the configurations and the
        ' properties from that context's entries.
        Assert.Equal({"IDLE", "SETUP", "STUDY"}, Items(f.StatesList.Items))
        Assert.Equal({"SHIFT", "STUDIES"}, Items(f.CfgList.Items))
        Assert.Equal({"POSITION"}, f.paramPrp.ToArray())
    End Sub

    <Fact>
    Public Sub SelectingAStateShowsItsDescriptionAndFirstProcedure()
        Dim f = Main()
        ' Index 2 is LUMI.
        f.StatesList.SelectedIndex = 2
        Assert.Equal("luminosity run", f.GetTrimmedString(f.stateDescriptionLabel.Text))
        Assert.Equal("1", f.stateNumProcsLabel.Text)
        ' LUMI's first procedure is PRUN at index 1, whose states RAMP and LUMI then fill
        ' StateList.
        Assert.Equal(1, f.ProcList.SelectedIndex)
        Assert.Equal({"RAMP", "LUMI"}, Items(f.StateList.Items))
    End Sub

    <Fact>
    Public Sub SelectingAProcedureLoadsItsStatesOnDemand()
        Dim f = Main()
        ' Clearing the cached states forces the selection to read them back from the store.
        f.procs(2).states.Clear()
        f.ProcList.SelectedIndex = 2
        Assert.Equal({"DUMP"}, Items(f.StateList.Items))
        ' The reload refills the cache as well as the list.
        Assert.Equal(1, f.procs(2).states.Count)
    End Sub

    <Fact>
    Public Sub SelectingAConfigurationListsItsParametersAndProfiles()
        Dim f = Main()
        f.CfgList.SelectedIndex = 1
        Assert.Equal({"sensor 1 temperature"}, Items(f.ParamList.Items))
        Assert.Equal({"Ramp"}, Items(f.ProfileList.Items))
    End Sub

    <Fact>
    Public Sub SelectingAProfileShowsItsSlicesColourTypeAndText()
        Dim f = Main()
        f.ProfileList.SelectedIndex = 1
        Assert.Equal({"LUMI"}, Items(f.SliceList.Items))
        Assert.Equal(Color.FromArgb(0, 128, 255), f.colorLabel.BackColor)
        Assert.Equal("beam", f.GetTrimmedString(f.typeLabel.Text))
        Assert.Equal("Physics", f.GetTrimmedString(f.textLabel.Text))
        f.ProfileList.SelectedIndex = 2
        Assert.Equal(Color.DarkGray, f.colorLabel.BackColor)
    End Sub

    ''' <summary>Edits RAMP: new description, a new procedure, PRUN taken off.</summary>
    Private Sub EditRamp(ByVal f As OpHist)
        ' Index 1 is RAMP, which the editor opened below works on.
        f.StatesList.SelectedIndex = 1
        Handler(f, "ContextMenuStrip2_Click")
        Dim ed = Forms.statesEditor
        ' The editor opens showing the procedures that already hold RAMP.
        Assert.Equal({"PINJ", "PRUN"}, Items(ed.procList.Items))
        ed.descriptionBox.Text = "ramping up"
        ' As the list check below shows, "new proc" is stored with a leading P and its space
        ' turned into an underscore: Pnew_proc.
        ed.procCombo.Text = "new proc"
        ed.addProcButton.PerformClick()
        ' "INJ" is stored as PINJ, which is listed already.
        ed.procCombo.Text = "INJ"
        ed.addProcButton.PerformClick()
        Assert.Equal({"PINJ", "PRUN", "Pnew_proc"}, Items(ed.procList.Items))
        ed.procList.SelectedIndex = 1
        ' Double-clicking the selected PRUN takes it off RAMP.
        Handler(ed, "procList_MouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0))
        ed.OK_Button.PerformClick()
    End Sub

    <Fact>
    Public Sub EditStatesChangesTheDescriptionAndTheProcedures()
        Dim f = Main()
        EditRamp(f)
        ' The description is kept in tag, and isEdited marks the state for the next update.
        Assert.Equal("ramping up", f.states(1).tag)
        Assert.True(f.states(1).isEdited)
        Assert.Equal({"PINJ", "PRUN", "PEND", "Pnew_proc"}, Items(f.ProcList.Items))
        ' The new procedure at index 3 holds only RAMP, while PRUN keeps just LUMI and its count
        ' agrees.
        Assert.Equal({"RAMP"}, f.procs(3).states.ToArray())
        Assert.Equal({"LUMI"}, f.procs(1).states.ToArray())
        Assert.Equal(1, f.procs(1).nstates)
    End Sub

    <Fact>
    Public Sub EditStatesWithARenamedTriggerMakesANewState()
        Dim f = Main()
        ' Index 3 is DUMP.
        f.StatesList.SelectedIndex = 3
        Handler(f, "ContextMenuStrip2_Click")
        Dim ed = Forms.statesEditor
        ed.triggerBox.Text = "beam lost"
        ed.OK_Button.PerformClick()
        ' A changed trigger adds a fifth state under the new name, with the space turned into an
        ' underscore, and leaves DUMP as it was.
        Assert.Equal("beam_lost", f.states(4).name)
        Assert.Equal("DUMP", f.GetTrimmedString(f.states(3).name))
        ' The new state also joins procs(2), PEND, the procedure that listed DUMP.
        Assert.Contains("beam_lost", f.procs(2).states)
    End Sub

    <Fact>
    Public Sub UpdateWritesTheEditsAndReregistersTheArchive()
        Dim f = Main()
        EditRamp(f)
        f.updateButton.PerformClick()
        ' No dialog means the update raised no error message.
        Assert.Empty(dialogs)
        ' The state server merges the edited records into its lists; the others stay.
        Assert.Equal({"INJECTION", "RAMP", "LUMI", "DUMP"}, Entry("DEMO/STATE/STATELIST", 136))
        Assert.Equal({"filling the ring", "ramping up", "luminosity run", "beam dump"}, Entry("DEMO/STATE/STATELIST", 136, 64))
        Assert.Equal({"PINJ", "PRUN", "PEND", "Pnew_proc"}, Entry("DEMO/STATE/PROCLIST", 136))
        ' Of the second field, only the fourth, new record is checked: the procedure name with
        ' ".csv" added.
        Assert.Equal({"Pnew_proc.csv"}, Entry("DEMO/STATE/PROCLIST", 136, 64).Skip(3).ToArray())
        Assert.Equal({"LUMI"}, Entry("DEMO/STATE/PRUN/PROCSTATES", 64))
        Assert.Equal({"RAMP"}, Entry("DEMO/STATE/Pnew_proc/PROCSTATES", 64))
        ' Four procedures against a STATECNT of three: the six active records get the next files.
        Assert.Equal({"STATEA2.csv", "STATEB2.csv", "STATEC2.csv", "STATED2.csv", "STATEE2.csv", "STATEF2.csv"}, Entry("DEMO/HISTORY/RECORD.INFO", 388, 0, 80))
        Dim keyword = File.ReadAllBytes(Path.Combine(store, "DEMO/HISTORY/STATEA2.csv/KEYWORD.INFO"))
        Assert.Equal(4, BitConverter.ToInt32(keyword, 28 + 304 + 4))
        ' The update leaves these marker files behind for the history, archiver and state servers.
        Assert.True(File.Exists(Path.Combine(store, "DEMO/HISTORY/DB.RELOAD")))
        Assert.True(File.Exists(Path.Combine(store, "DEMO/ARCHIVER/DB.RELOAD")))
        Assert.True(File.Exists(Path.Combine(store, "DEMO/STATE/RESTART")))
    End Sub

    <Fact>
    Public Sub UpdateReregistersOnlyTheActiveArchiveRecords()
        Dim records = Path.Combine(store, "DEMO/HISTORY/RECORD.INFO")
        Dim bytes = File.ReadAllBytes(records)
        ' Records 2 to 5 get zero at byte 380 of their 388-byte record, and afterwards only
        ' records 0 and 1 are expected back, renamed.
        For i As Integer = 2 To 5
            BitConverter.GetBytes(0).CopyTo(bytes, 28 + i * 388 + 380)
        Next
        File.WriteAllBytes(records, bytes)
        Dim f = Main()
        EditRamp(f)
        f.updateButton.PerformClick()
        Assert.Empty(dialogs)
        Assert.Equal({"STATEA2.csv", "STATEB2.csv"}, Entry("DEMO/HISTORY/RECORD.INFO", 388, 0, 80))
    End Sub

    <Fact>
    Public Sub EditSliceAddsAndRemovesSlicesAndUpdateSendsTheProfile()
        Dim f = Main()
        ' Opens slicesEditor on the profile selected at start, Filling.
        Handler(f, "ContextMenuStrip1_Click")
        Dim ed = Forms.slicesEditor
        Assert.Equal("slice", ed.typeCombo.Text)
        ed.sliceBox.Text = "Extra"
        ' Index 1 of the type list gives "beam", as the later check shows.
        ed.typeCombo.SelectedIndex = 1
        ed.procCombo.SelectedIndex = 2
        ' Giving the open profile a new name adds a fourth profile instead of renaming Filling;
        ' its states keep the listed ones and add PEND, joined by commas.
        ed.addProcButton.PerformClick()
        ed.OK_Button.PerformClick()
        Assert.Equal({"Filling", "Physics", "Faults", "Extra"}, Items(f.ProfileList.Items))
        ' The profile fields are fixed-width char arrays, so they are turned into strings and cut
        ' at their NULs before comparing.
        Assert.Equal("beam", f.GetTrimmedString(New String(f.configs(0).prfList(3).type)))
        Assert.Equal("INJECTION,RAMP,PEND", f.GetTrimmedString(New String(f.configs(0).prfList(3).states)))

        ' A slice renamed to a name already listed adds nothing.
        Handler(f, "ContextMenuStrip1_Click")
        Forms.slicesEditor.sliceBox.Text = "Physics"
        Forms.slicesEditor.OK_Button.PerformClick()
        ' The profile count stays at four.
        Assert.Equal(4, f.configs(0).prfList.Length)

        f.ProfileList.SelectedIndex = 2
        Handler(f, "ContextMenuStrip1_Click")
        ed = Forms.slicesEditor
        ' The removal box only marks the profile; the list shows "(deleted)" until an update drops
        ' it.
        ed.removeStateBox.Checked = True
        ed.OK_Button.PerformClick()
        Assert.Equal("Faults(deleted)", f.ProfileList.Items(2))

        f.updateButton.PerformClick()
        ' The written entry holds only the profiles not marked as deleted, in 608-byte records.
        Assert.Equal({"Filling", "Physics", "Extra"}, Entry("DEMO/STATE/DEFAULT/PROFILE", 608))
        Assert.True(File.Exists(Path.Combine(store, "DEMO/STATE/RESTART")))
    End Sub

    <Fact>
    Public Sub EditorsOpenOnEmptyLists()
        ' These entries are emptied before the form loads, so both editors open on empty lists.
        EmptyEntry("DEMO/STATE/STATELIST")
        EmptyEntry("DEMO/STATE/PROCLIST")
        EmptyEntry("DEMO/STATE/DEFAULT/PROFILE")
        Dim f = Main()
        Handler(f, "ContextMenuStrip1_Click")
        Forms.slicesEditor.sliceBox.Text = "Extra"
        Forms.slicesEditor.OK_Button.PerformClick()
        Assert.Equal({"Extra"}, Items(f.ProfileList.Items))
        Handler(f, "ContextMenuStrip2_Click")
        Forms.statesEditor.triggerBox.Text = "FIRST"
        Forms.statesEditor.OK_Button.PerformClick()
        Assert.Equal({"FIRST"}, Items(f.StatesList.Items))
    End Sub

    <Fact>
    Public Sub EditTrendParametersAddsAndDeletesAndUpdateSendsTheConfiguration()
        Dim f = Main()
        Handler(f, "ContextMenuStrip3_Click")
        Dim ed = Forms.paramsEditor
        ' The device list follows the selected property, with CURRENT first.
        Assert.Equal({"MAGNET1", "MAGNET2"}, Items(ed.paramDevBox.Items))
        ed.paramPrpBox.SelectedIndex = ed.paramPrpBox.FindStringExact("VOLTAGE")
        ' Selecting a property by exact text reloads the device list for that property.
        Assert.Equal({"PSU1", "PSU2"}, Items(ed.paramDevBox.Items))
        ed.paramDevBox.SelectedIndex = 1
        ed.paramTagBox.Text = "supply 2 voltage"
        ed.addButton.PerformClick()
        ' A parameter already listed gets the new description.
        ed.paramDevBox.SelectedIndex = 0
        ed.paramTagBox.Text = "supply one voltage"
        ed.addButton.PerformClick()
        ' Adding parameters leaves the property list unchanged.
        Assert.Equal({"CURRENT", "VOLTAGE", "TEMPERATURE"}, f.paramPrp.ToArray())
        ' A property whose devices are all gone offers none.
        EmptyEntry("DEMO/ARCHIVER/TEMPERATURE.NAM")
        ed.paramPrpBox.SelectedIndex = ed.paramPrpBox.FindStringExact("TEMPERATURE")
        Assert.Empty(ed.paramDevBox.Items)
        ed.ParamList.SelectedIndex = 0
        ' Double-clicking the selected parameter marks it as deleted.
        Handler(ed, "ParamList_DoubleClick")
        ed.OK_Button.PerformClick()
        Assert.Equal({"magnet 1 current(deleted)", "supply one voltage", "supply 2 voltage"}, Items(f.ParamList.Items))

        f.updateButton.PerformClick()
        ' The parameter marked as deleted is dropped on write; descriptions are read at offset 208
        ' and devices at 64 of each 596-byte record.
        Assert.Equal({"supply one voltage", "supply 2 voltage"}, Entry("DEMO/STATE/DEFAULT/CONFIGURATION", 596, 208))
        Assert.Equal({"PSU1", "PSU2"}, Entry("DEMO/STATE/DEFAULT/CONFIGURATION", 596, 64))
    End Sub

    <Fact>
    Public Sub ATrendParameterNeedsADescription()
        Dim f = Main()
        Handler(f, "ContextMenuStrip3_Click")
        Dim ed = Forms.paramsEditor
        ed.paramTagBox.Text = ""
        ed.addButton.PerformClick()
        Assert.Single(dialogs)
        ' The refused add leaves configuration zero at two parameters.
        Assert.Equal(2, f.configs(0).cfgListSize)
    End Sub

    <Fact>
    Public Sub NewViewerConfigurationCopiesConfigurationZeroRefusesADuplicateAndIsSaved()
        Dim f = Main()
        ' The text the input box will be given.
        answer = "NIGHT"
        Handler(f, "ContextMenuStrip4_Click")
        Assert.Equal({"DEFAULT", "EXPERT", "NIGHT"}, Items(f.CfgList.Items))
        ' The new configuration starts with configuration zero's two parameters.
        Assert.Equal(2, f.configs(2).cfgListSize)
        Assert.Equal("supply 1 voltage", f.GetTrimmedString(New String(f.configs(2).cfgList(1).desc)))

        answer = "EXPERT"
        Handler(f, "ContextMenuStrip4_Click")
        Assert.Equal(3, f.CfgList.Items.Count)
        ' Three dialogs: the input box for NIGHT, the input box for EXPERT, and the message box
        ' refusing the duplicate.
        Assert.Equal(3, dialogs.Count)

        f.CfgList.SelectedIndex = 2
        Handler(f, "ContextMenuStrip3_Click")
        Dim ed = Forms.paramsEditor
        ed.ParamList.SelectedIndex = 0
        Handler(ed, "ParamList_DoubleClick")
        ed.OK_Button.PerformClick()
        f.updateButton.PerformClick()
        ' The update adds no dialog to the three already counted.
        Assert.Equal(3, dialogs.Count)
        ' After index 0 is deleted, NIGHT is written with only the parameter that remains, and
        ' with an empty profile entry.
        Assert.Equal({"supply 1 voltage"}, Entry("DEMO/STATE/NIGHT/CONFIGURATION", 596, 208))
        Assert.Empty(Entry("DEMO/STATE/NIGHT/PROFILE", 608))
        f.contextCombo.SelectedIndex = 1
        ' Switching away and back reloads the configurations from the store, so NIGHT is found
        ' there after the update.
        f.contextCombo.SelectedIndex = 0
        Assert.Equal({"DEFAULT", "EXPERT", "NIGHT"}, Items(f.CfgList.Items))
    End Sub

    <Fact>
    Public Sub NoContextsGivesTheCodesMessage()
        ' With the contexts entry gone, the message box's caption is the name of the call that
        ' failed.
        File.Delete(Path.Combine(store, "SITE/ENS/CONTEXTS"))
        Dim f = Main()
        Assert.Equal({"GetStateServerContexts"}, dialogs.ToArray())
        Assert.Empty(f.contextCombo.Items)
    End Sub

    <Fact>
    Public Sub TrimmedStringsAndFilledCharArrays()
        Dim f = Main()
        ' Leading spaces and trailing NULs go, but the space before the NULs stays.
        Assert.Equal("AB ", f.GetTrimmedString(" AB " & ChrW(0) & ChrW(0)))
        Assert.Equal("AB", f.GetTrimmedString("AB"))
        ' Shorter text is padded with NULs to the width, and longer text is cut to it.
        Assert.Equal({"A"c, "B"c, ChrW(0), ChrW(0)}, f.GetFilledCharArray("AB", 4))
        Assert.Equal("ABCD".ToCharArray(), f.GetFilledCharArray("ABCDEF", 4))
    End Sub

    <Fact>
    Public Sub ColoursAreNamedOrRedGreenBlue()
        Dim f = Main()
        ' getColor is private, so it is called by reflection.
        Dim getColor = Function(text As String) CType(GetType(OpHist).GetMethod("getColor", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {text}), Color)
        Assert.Equal(Color.Red, getColor("red"))
        ' Trailing NULs are ignored, and the name matches regardless of case.
        Assert.Equal(Color.Green, getColor("Green" & ChrW(0) & ChrW(0)))
        ' Three comma-separated numbers give red, green and blue.
        Assert.Equal(Color.FromArgb(255, 128, 0), getColor("255,128,0" & ChrW(0)))
        ' A name that is not recognised gives Black.
        Assert.Equal(Color.Black, getColor("purple"))
    End Sub

    <Fact>
    Public Sub DuplicateStatesAndProceduresAreIgnored()
        Dim f = Main()
        ' A state or procedure whose name is already listed adds nothing.
        f.addNewState(New State With {.name = f.states(0).name})
        f.addNewProc(New Proc With {.name = f.procs(0).name})
        Assert.Equal(4, f.StatesList.Items.Count)
        Assert.Equal(3, f.ProcList.Items.Count)
        f.addNewState(New State With {.name = "NEW"})
        Assert.Equal(5, f.StatesList.Items.Count)
    End Sub

    <Fact>
    Public Sub NameListStatusForAnEmptyAddressOrAMissingEntry()
        Dim f = Main()
        Dim names() As String = Nothing
        Dim n As Integer
        ' An empty address returns status 20 without contacting any server.
        Assert.Equal(20, f.GetNameListFromServer("", "CONTEXTS", "", names, n))
        Assert.NotEqual(0, f.GetNameListFromServer("/DEMO/NOSERVER", "NAMES", "", names, n))
        ' The failed lookup leaves the count at zero.
        Assert.Equal(0, n)
    End Sub
End Class
