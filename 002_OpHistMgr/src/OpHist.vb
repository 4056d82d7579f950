' A Windows form for viewing and editing the states, procedures, viewer configurations and
' profiles that a STATE server holds in a chosen context, reading and writing them through TLink
' calls. Load registers the fixed structure buffers and fills the context combo. Choosing a
' context reads the state, procedure and configuration lists and the ARCHIVER tag names. List
' selections then chain: a state selects its procedure, a configuration loads its parameters and
' profiles, and a profile shows its slices. Context menus open editor forms seeded from the shared
' states, procs and configs arrays, whose indexes must match the list boxes. The update button
' writes edited entries back, may re-register archive records on HISTORY and reload HISTORY and
' ARCHIVER, and then restarts the state server.
Imports tine
Imports System.Runtime.InteropServices

Public Class OpHist

    'record attributes
    Private tnull As TDataType

    ''' <summary>
    ''' Set only by addNewProc. updateButton_Click reads it to decide whether the HISTORY archive
    ''' records are checked, re-registered and reloaded.
    ''' </summary>
    Private needToUpdatedArchiver As Boolean


    'types that need to be aligned
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi, Pack:=1)> _
    Public Structure DAQPrm
        ''' <summary>
        ''' DAQPrm is the keyword description that updateButton_Click reads and writes through
        ''' KEYWORD.INFO. Sequential layout, Pack 1 and ANSI chars marshal each char as one byte
        ''' with no padding. That gives 304 bytes of text plus eight four-byte numbers, 336 bytes in
        ''' all, so field order and array sizes fix the layout.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=64)> Public key() As Char    'proceed parameter name
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=16)> Public units() As Char   'physical units
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=64)> Public desc() As Char      'description
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=16)> Public plot() As Char      'ROOT-file plot option
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=64)> Public boundTo() As Char   'external binding
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=16)> Public subs() As Char      'subscript list; formatted as "i1=n,i2=n,...,ik=n" where i1, ..., ik are index names and n denotes a range or explicit set of values; ranges are formatted as first:last; value sets are comma-separated lists within angle brackets; if n is empty then "i1",...,"ik" is taken to be the actual list of subscripts
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=64)> Public assoc() As Char   'associated devices or variables, formatted as "rec1=dev1&prp1,rec2=dev2&prp2,..." where rec1, rec2, ... are record names such as "A", "B", ...

        Public fmt As Integer                'i32 number representation within file     TDataType
        Public size As Integer            'u32 number of samples per hour
        Public scaleFactor As Single
        Public scaleOffset As Single
        Public maximum As Single
        Public minimum As Single
        Public aTolerance As Single
        Public pTolerance As Single
    End Structure


    ''' <summary>
    ''' Archive record exchanged through RECORD.INFO. Its text fields total 352 bytes and its nine
    ''' Integers add 36, so 388 bytes are marshaled. updateButton_Click rewrites fn_key, len, active
    ''' and rec when it re-registers a set.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure DAQRec
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=80)> Public fn_key() As Char   'name pattern for automatic output file name generation 
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=80)> Public fn_inp() As Char   'input file name; read only if fn_key contains wildcard symbols 
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=32)> Public ctx() As Char    'source context, if empty then current 
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=32)> Public srv() As Char    'source server, if empty then ARCHIVE server 
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=64)> Public dev() As Char 'source device device, if empty then current 
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=64)> Public prp() As Char 'source device property
        Public len As Integer 'u32 Nr. of samples per hour 
        Public fmt As Integer 'i32 target data representation and optional space packing amount 
        Public hbt As Integer 'u32 monitoring interval Nr. of seconds
        Public tmr As Integer 'time rounding mode: tmrApprox (tmrExact, tmrBefore, tmrAfter, tmrAverage)
        Public infmt As Integer 'i32 input file data fmt 
        Public inlen As Integer 'u32 Nr. of samples per hour within input file 
        Public opt As Integer 'u32 acquisition options flags: optAppend (optReplace)  
        Public active As Integer 'u32 acquisition active flag 
        Public rec As Integer 'u32 runtime attribute: file record to write next
    End Structure


    'macros
    Private Const STATE_BUFFER_SIZE As Integer = 100
    ''' <summary>
    ''' These sizes cap how many entries one server reply can deliver into the matching receive
    ''' array below.
    ''' </summary>
    Private Const PROC_BUFFER_SIZE As Integer = 50
    Private Const CONFIGS_BUFFER_SIZE As Integer = 20
    Private Const PROFILES_BUFFER_SIZE As Integer = 50
    Private Const DAQ_BUFFER_SIZE As Integer = 100
    ''' <summary>
    ''' Most archive record sets that are deactivated and rewritten on a re-registration.
    ''' </summary>
    Private Const DAQ_SET_SIZE As Integer = 6

    'declared classes
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure DclProc
        ''' <summary>
        ''' DclProc is a procedure entry read from and written to PROCLIST, 136 bytes marshaled.
        ''' When sending, updateButton_Click fills structfile from the procedure name.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=64)> Public devname() As Char 'name of device on server
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=64)> Public structfile() As Char 'name of configuration file; definitions are looked up in proc# directory on server
        Public machine As Integer 'group designator code
        Public nstates As Integer
    End Structure


    ''' <summary>
    ''' State entry exchanged through STATELIST. devname becomes State.name and statetag becomes
    ''' State.tag; 136 bytes marshaled.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure DclState
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=64)> Public devname() As Char 'name of device on server
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=64)> Public statetag() As Char 'short tag to be displayed in status displays
        Public machine As Integer 'group designator code
        Public reserved As Integer
    End Structure


    ''' <summary>
    ''' One parameter of a viewer configuration, exchanged through CONFIGURATION. desc is the text
    ''' ParamList shows, and tag is searched for "deleted" before sending. 596 bytes are marshaled.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure McaCfg
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=32)> Public ctx() As Char
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=32)> Public srv() As Char
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=64)> Public dev() As Char
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=64)> Public prp() As Char
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=16)> Public tag() As Char
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=64)> Public desc() As Char
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=64)> Public shell() As Char
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=64)> Public prpAlias() As Char
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=64)> Public partner() As Char
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=128)> Public reserved() As Char
        Public append As Integer
    End Structure


    ''' <summary>
    ''' Profile of a configuration, exchanged through PROFILE. states holds the comma-separated
    ''' slices that ProfileClick splits, color holds a name or "r,g,b" for getColor, and type is
    ''' tested for "deleted" before sending.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure PrfCfg
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=64)> Public name() As Char
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=16)> Public type() As Char
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=512)> Public states() As Char
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=16)> Public color() As Char
    End Structure

    ''' <summary>
    ''' Receive buffers: each server read fills one of these fixed arrays, and the caller copies out
    ''' the first GetDataArrayLength() entries.
    ''' </summary>
    Private declProcs(PROC_BUFFER_SIZE - 1) As DclProc
    Private nDeclProcs As Integer
    Private declStates(STATE_BUFFER_SIZE - 1) As DclState
    Private nDeclStates As Integer
    ''' <summary>
    ''' One entry per name shown in CfgList, in the same order, so CfgList index k selects
    ''' configs(k). nConfigs counts the entries.
    ''' </summary>
    Public configs(CONFIGS_BUFFER_SIZE - 1) As CFG
    Private mcaCfgs(CONFIGS_BUFFER_SIZE - 1) As McaCfg
    Private nConfigs As Integer

    Private profiles(PROFILES_BUFFER_SIZE - 1) As String
    Private prfCfgs(PROFILES_BUFFER_SIZE - 1) As PrfCfg
    Private nProfiles As Integer
    Private daqRecs(DAQ_BUFFER_SIZE - 1) As DAQRec
    ''' <summary>
    ''' Set of at most DAQ_SET_SIZE records that GetDaqRecordsFromServer picks from daqRecs and
    ''' updateButton_Click deactivates and rewrites.
    ''' </summary>
    Private daqRecsActive(DAQ_SET_SIZE - 1) As DAQRec
    ''' <summary>
    ''' Number of daqRecsActive entries that GetDaqRecordsFromServer filled.
    ''' </summary>
    Private nDaqRecsActive As Integer
    ''' <summary>
    ''' Single-entry buffer for a KEYWORD.INFO read. The value read is written back to the new file
    ''' with only size changed.
    ''' </summary>
    Private daqParams(0) As DAQPrm

    'the protected arrays of states and procedures
    Public procs() As Proc
    ''' <summary>
    ''' procs indexes match ProcList items and states indexes match StatesList items. Handlers use a
    ''' list box index directly on these arrays, so each array and its list must change together.
    ''' </summary>
    Public states() As State
    Public paramPrp As List(Of String)

    'TTsObjects declared in namespace scope
    Dim ttsDclProc As TTaggedStruct
    Dim ttsDclState As TTaggedStruct
    Dim ttsMcaCfg As TTaggedStruct
    Dim ttsPrfCfg As TTaggedStruct

    'utility variables
    Dim stateServerContexts() As String
    Dim nStateServerContexts As Integer
    ''' <summary>
    ''' Re-read from contextCombo by each method before it builds an address of the form
    ''' "/&lt;context&gt;/&lt;server&gt;".
    ''' </summary>
    Dim defaultContext As String

    ''' <summary>
    ''' Adds a state unless one with the same name already exists; names are compared after
    ''' GetTrimmedString strips whitespace and NUL padding. A duplicate is dropped silently. Unlike
    ''' addNewProc, this does not mark the archiver for update.
    ''' </summary>
    Public Sub addNewState(ByVal newState As State)

        Dim i, nStates As Integer
        ' UBound is the last index, so an array of 3 states (UBound 2) grows to 4 with the new
        ' state at index 3.
        nStates = UBound(states)
        For i = 0 To nStates
            If GetTrimmedString(newState.name) = GetTrimmedString(states(i).name) Then
                Exit Sub
            End If
        Next i
        ReDim Preserve states(nStates + 1)
        states(nStates + 1) = newState
        Me.StatesList.Items.Add(newState.name)
    End Sub

    ''' <summary>
    ''' Adds a procedure whose name differs from every existing one by plain string equality. It
    ''' then marks the archive registration stale, so the next update compares STATECNT with the
    ''' procedure count.
    ''' </summary>
    Public Sub addNewProc(ByVal newProc As Proc)

        Dim i, ubnd As Integer
        ubnd = UBound(procs)
        For i = 0 To ubnd
            If newProc.name = procs(i).name Then
                Exit Sub
            End If
        Next i
        ReDim Preserve procs(ubnd + 1)
        procs(ubnd + 1) = newProc
        Me.ProcList.Items.Add(newProc.name)

        needToUpdatedArchiver = True
    End Sub


    ''' <summary>
    ''' Registers each structure array with TDataType, then fills contextCombo. Selecting the first
    ''' context there fires contextCombo_SelectedIndexChanged, which makes the first server reads.
    ''' </summary>
    Private Sub OpHist_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer

        ' Empty data object over IntPtr.Zero, passed as the input or output side of any link that
        ' carries nothing in that direction.
        Me.tnull = New TDataType(IntPtr.Zero)
       
        Me.paramPrp = New List(Of String)

        TDataType.RegisterStructure(declProcs)
        TDataType.RegisterStructure(declStates)

        TDataType.RegisterStructure(mcaCfgs)
        TDataType.RegisterStructure(Me.prfCfgs)
        TDataType.RegisterStructure(Me.daqRecs)
        TDataType.RegisterStructure(Me.daqParams)

        GetStateServerContexts()

        ' Give each receive-buffer entry a 64-char array for devname, statetag and structfile, the
        ' size its MarshalAs attribute declares.
        For i = 0 To STATE_BUFFER_SIZE - 1
            declStates(i).devname = New Char(63) {}
            declStates(i).statetag = New Char(63) {}
        Next i

        For i = 0 To PROC_BUFFER_SIZE - 1
            declProcs(i).devname = New Char(63) {}
            declProcs(i).structfile = New Char(63) {}
        Next i


    End Sub

    ''' <summary>
    ''' Asks for the contexts in which a STATE server runs. On failure a message is shown and the
    ''' combo stays empty. On success, choosing index 0 starts loading that context.
    ''' </summary>
    Sub GetStateServerContexts()

        Dim n, status As Integer
        status = GetEquipmentDeviceContextsForServer("STATE", Me.stateServerContexts, Me.nStateServerContexts)
        If status <> 0 Then
            MsgBox("Cannot acquire alarm server context information!" + vbCrLf + ErrorToString(status), , "GetStateServerContexts")
        Else
            For n = 0 To Me.nStateServerContexts - 1
                contextCombo.Items.Add(Me.stateServerContexts(n))
            Next
            Me.contextCombo.SelectedIndex = 0
        End If

    End Sub


    ''' <summary>
    ''' Reads the name list of property &lt;devPrp&gt;.NAM from the STATE server of the selected
    ''' context into a 26-entry buffer. cfgs gets one slot more than the returned count.
    ''' </summary>
    Function GetConfigNamesFromServer(ByVal devPrp As String, ByRef cfgs() As String, ByRef listsize As Integer) As Integer

        Dim devSrv As String
        Dim tgts(0) As NAME64

        Dim i, cnt, status, j As Integer


        defaultContext = CStr(contextCombo.SelectedItem)
        devSrv = "/" + defaultContext + "/STATE"

        Dim nmlst(25) As NAME64
        Dim type As New TDataType(nmlst)
        Dim a As New TLink(devSrv, devPrp + ".NAM", type, Me.tnull, LinkCode.LNK_PASSIVE)

        ' The Do runs at most once, because both outcomes leave it: a failed Execute (300 ms
        ' timeout) exits with listsize 0, and a success returns right away.
        Do
            status = a.Execute(300)
            If status <> 0 Then
                Exit Do
            End If

            cnt = CInt(type.GetDataArrayLength())
            ReDim cfgs(cnt)

            For j = 0 To cnt - 1
                cfgs(j) = nmlst(j).GetName()
                If Len(cfgs(j)) = 0 Then
                    Exit For
                End If
            Next

            ' After a full pass the For variable equals cnt; an early exit leaves it at the first
            ' empty name. So 3 names with the second empty give listsize 1.
            listsize = j
            Return status
        Loop
        listsize = j
        Return status
    End Function

    ''' <summary>
    ''' Reads RECORD.INFO from the HISTORY server into daqRecs and chooses the set to re-register
    ''' into daqRecsActive, setting nDaqRecsActive. A failed read offers Retry; Cancel returns the
    ''' failing status.
    ''' </summary>
    Function GetDaqRecordsFromServer() As Integer
        Dim steprec, status As Integer
        Dim j As Integer
        Dim devSrv As String

        defaultContext = CStr(contextCombo.SelectedItem)
        devSrv = "/" + defaultContext + "/HISTORY/"

        Dim daqid As Integer
        Dim retdaq As New TDataType(Me.daqRecs)
        Dim tgtl As New TDataType("*.Procedure*".ToCharArray())
        Do
            ' The link is rebuilt for each retry.
            Dim a As New TLink(devSrv, "RECORD.INFO", retdaq, tgtl, LinkCode.LNK_PASSIVE)
            status = a.Execute(300)
            If status <> 0 Then
                If MsgBox("error retrieving archive record information : " + Str(a.GetStatus()), MsgBoxStyle.RetryCancel) <> MsgBoxResult.Retry Then
                    Exit Do
                End If
            Else
                daqid = CInt(retdaq.GetDataArrayLength())
                For j = 0 To daqid - 1
                    ' Active records are taken in server order, up to DAQ_SET_SIZE. A seventh
                    ' active record stops with a message, leaving six in the set and returning 0.
                    If Me.daqRecs(j).active <> 0 Then
                        If steprec >= DAQ_SET_SIZE Then
                            MsgBox("received more active DAQ sets than expected !")
                            nDaqRecsActive = steprec
                            Exit Function
                        Else
                            daqRecsActive(steprec) = daqRecs(j)
                            steprec += 1
                        End If
                    End If
                Next

                ' If nothing is active and fewer than DAQ_SET_SIZE records arrive, no set is taken.
                If steprec = 0 And daqid >= DAQ_SET_SIZE Then
                    ' With no active record, the last DAQ_SET_SIZE records are taken: 10 records
                    ' give indexes 4 to 9.
                    For j = daqid - DAQ_SET_SIZE To daqid - 1
                        daqRecsActive(steprec) = daqRecs(j)
                        steprec += 1
                    Next
                End If

                nDaqRecsActive = steprec
                Exit Do
            End If
        Loop

        Return status

    End Function

    ''' <summary>
    ''' Writes the kept profiles of configs(index) to PROFILE on /&lt;context&gt;/STATE/&lt;config
    ''' name&gt;. Kept entries are packed to the front of a buffer sized like prfCfgs. prfEdited is
    ''' cleared only after a successful write. Cancel in the retry dialog returns the failing status
    ''' and leaves the flag set, so a later update sends the list again.
    ''' </summary>
    Public Function SendProfileListToServer(ByVal index As Integer) As Integer

        Dim PrfList(prfCfgs.Length - 1) As PrfCfg
        Dim i, listsize As Integer
        Dim devSrv As String
        Dim status As Integer
        Dim [ctype] As String

        For i = 0 To configs(index).prfList.Length - 1
            [ctype] = GetTrimmedString(New String(configs(index).prfList(i).type))
            ' The type is trimmed and cut at its first NUL before the test, so a type made only of
            ' padding counts as empty and the entry is dropped.
            If [ctype].Length > 0 And Not [ctype].Contains("deleted") Then
                PrfList(listsize) = New PrfCfg()
                PrfList(listsize) = configs(index).prfList(i)
                listsize += 1
            End If
        Next

        defaultContext = CStr(contextCombo.SelectedItem)
        devSrv = "/" + defaultContext + "/STATE/" + configs(index).name

        Dim do_prfs As New TDataType(PrfList)
        ' Only this many leading entries are sent: 5 kept profiles send 5 records, whatever the
        ' buffer length.
        do_prfs.SetDataArrayLength(CUInt(listsize))
        Do
            ' Retried until the write succeeds or the user picks Cancel; the timeout is 300 ms.
            Dim l As New TLink(devSrv, "PROFILE", tnull, do_prfs, LinkCode.LNK_IMMEDIATE)


            status = l.Execute(300)

            If status = 0 Then
                Exit Do
            End If

            If MsgBox("could not send profile configurations to server : " + Str(l.GetStatus()), _
                      MsgBoxStyle.RetryCancel) <> MsgBoxResult.Retry Then

                SendProfileListToServer = status
                Exit Function
            End If

        Loop

        configs(index).prfEdited = False

        SendProfileListToServer = status

    End Function

    ''' <summary>
    ''' Reads PROFILE of the configuration into the shared prfCfgs buffer. It then copies the
    ''' returned entries into configs(index).prfList, sized to match, and sets prfListSize. On
    ''' failure the cached list is left as it was.
    ''' </summary>
    Public Function GetProfileListFromServer(ByVal index As Integer) As Integer

        Dim devSrv As String
        Dim type As TDataType
        Dim a As TLink
        Dim status, listsize, i As Integer

        defaultContext = CStr(contextCombo.SelectedItem)
        devSrv = "/" + defaultContext + "/STATE/" + configs(index).name

        type = New TDataType(prfCfgs)
        a = New TLink(devSrv, "PROFILE", type, tnull, LinkCode.LNK_PASSIVE)

        status = a.Execute(300)
        If status <> 0 Then
            GetProfileListFromServer = status
            Exit Function
        End If

        listsize = CInt(type.GetDataArrayLength())
        ' A count of 0 gives ReDim to -1, which is a zero-length array.
        ReDim configs(index).prfList(listsize - 1)
        configs(index).prfListSize = listsize

        For i = 0 To listsize - 1
            configs(index).prfList(i) = Me.prfCfgs(i)
        Next

        GetProfileListFromServer = status

    End Function

    ''' <summary>
    ''' Counterpart of SendProfileListToServer for the CONFIGURATION property, with a 1000 ms
    ''' timeout. It clears cfgEdited only after success.
    ''' </summary>
    Public Function SendConfigListToServer(ByVal index As Integer) As Integer

        Dim i, listsize As Integer
        Dim McaList(mcaCfgs.Length - 1) As McaCfg
        Dim devSrv As String
        Dim status As Integer
        Dim [ctype] As String
        Dim cname As String

        For i = 0 To configs(index).cfgList.Length - 1
            [ctype] = New String(configs(index).cfgList(i).tag)
            ' Neither string is cut at its first NUL. New String keeps the whole char buffer, so
            ' the length test drops only entries whose prp has no array, such as the spare last
            ' slot that GetConfigListFromServer allocates.
            cname = New String(configs(index).cfgList(i).prp)
            If cname.Length > 0 And Not [ctype].Contains("deleted") Then
                McaList(listsize) = New McaCfg()
                McaList(listsize) = configs(index).cfgList(i)
                listsize += 1
            End If
        Next

        defaultContext = CStr(contextCombo.SelectedItem)
        devSrv = "/" + defaultContext + "/STATE/" + configs(index).name

        Dim l As TLink
        Dim do_tt As New TDataType(McaList)
        do_tt.SetDataArrayLength(CUInt(listsize))
        Do
            l = New TLink(devSrv, "CONFIGURATION", tnull, do_tt, LinkCode.LNK_DELAYED)
            status = l.Execute(1000)
            If status = 0 Then
                Exit Do
            End If
            If MsgBox("could not send profile configurations to server : " + Str(l.GetStatus()), _
                  MsgBoxStyle.RetryCancel) <> MsgBoxResult.Retry Then
                SendConfigListToServer = status
                Exit Function
            End If
        Loop

        configs(index).cfgEdited = False
        SendConfigListToServer = status

    End Function

    ''' <summary>
    ''' Reads CONFIGURATION into mcaCfgs and copies the returned entries into
    ''' configs(index).cfgList. On failure the cached list stays.
    ''' </summary>
    Public Function GetConfigListFromServer(ByVal index As Integer) As Integer

        Dim devSrv As String
        Dim ttmca As TDataType
        Dim a As TLink
        Dim status, listsize, i As Integer

        defaultContext = CStr(contextCombo.SelectedItem)
        devSrv = "/" + defaultContext + "/STATE/" + configs(index).name
        ttmca = New TDataType(mcaCfgs)
        a = New TLink(devSrv, "CONFIGURATION", ttmca, tnull, LinkCode.LNK_PASSIVE)

        status = a.Execute(1000)
        If status <> 0 Then
            GetConfigListFromServer = status
            Exit Function
        End If

        listsize = CInt(ttmca.GetDataArrayLength())
        ' ReDim to listsize gives listsize + 1 slots. cfgListSize holds the real count, and
        ' CfgItemChanged loops on it.
        ReDim configs(index).cfgList(listsize)
        configs(index).cfgListSize = listsize

        For i = 0 To listsize - 1
            configs(index).cfgList(i) = mcaCfgs(i)
        Next

        GetConfigListFromServer = status

    End Function

    ''' <summary>
    ''' Reads STATELIST into declStates (at most 100 entries) and builds a new State per entry in
    ''' the caller's array; the parameter shadows the states field. Names and tags keep the NUL
    ''' padding of their 64-char buffers, so comparisons elsewhere pass them through
    ''' GetTrimmedString. On failure listsize is 0 and the array is untouched.
    ''' </summary>
    Public Function GetStateListFromServer(ByRef states() As State, ByRef listsize As Integer) As Integer

        Dim devSrv As String
        Dim ttmca As TDataType
        Dim a As TLink
        Dim status, i As Integer

        defaultContext = CStr(contextCombo.SelectedItem)
        devSrv = "/" + defaultContext + "/STATE"
        ttmca = New TDataType(declStates)
        a = New TLink(devSrv, "STATELIST", ttmca, tnull, LinkCode.LNK_PASSIVE)

        status = a.Execute(1000)
        If status <> 0 Then
            listsize = 0
            GetStateListFromServer = status
            Exit Function
        End If

        listsize = CInt(ttmca.GetDataArrayLength())
        ' A count of 0 gives a zero-length array.
        ReDim states(listsize - 1)

        For i = 0 To listsize - 1
            states(i) = New State
            states(i).name = New String(declStates(i).devname)
            states(i).machine = declStates(i).machine
            states(i).tag = New String(declStates(i).statetag)
        Next

        GetStateListFromServer = status

    End Function

    ''' <summary>
    ''' Same pattern as GetStateListFromServer, for PROCLIST into declProcs (at most 50 entries).
    ''' </summary>
    Public Function GetProcListFromServer(ByRef procs() As Proc, ByRef listsize As Integer) As Integer

        Dim devSrv As String
        Dim ttmca As TDataType
        Dim a As TLink
        Dim status, i As Integer

        defaultContext = CStr(contextCombo.SelectedItem)
        devSrv = "/" + defaultContext + "/STATE"
        ttmca = New TDataType(declProcs)
        a = New TLink(devSrv, "PROCLIST", ttmca, tnull, LinkCode.LNK_PASSIVE)

        status = a.Execute(1000)
        If status <> 0 Then
            listsize = 0
            GetProcListFromServer = status
            Exit Function
        End If

        listsize = CInt(ttmca.GetDataArrayLength())
        ReDim procs(listsize - 1)

        For i = 0 To listsize - 1
            procs(i) = New Proc
            procs(i).name = New String(declProcs(i).devname)
            procs(i).machine = declProcs(i).machine
            procs(i).nstates = declProcs(i).nstates
            ' Each procedure starts with an empty state list. getStatesForProc and
            ' ProcList_SelectedIndexChanged fill it later, when its Count is 0.
            procs(i).states = New List(Of String)
        Next

        GetProcListFromServer = status

    End Function

    ''' <summary>
    ''' General name-list read used for contexts, procedure states and archiver tags. The loop runs
    ''' at most once, and listsize follows the same rule as in GetConfigNamesFromServer.
    ''' </summary>
    Function GetNameListFromServer(ByVal devSrv As String, _
                               ByVal devPrp As String, _
                               ByVal tgt As String, _
                               ByRef names() As String, _
                               ByRef listsize As Integer) As Integer

        Dim tintype As TDataType

        Dim tgts(0) As NAME64

        Dim i, cnt, status, j As Integer

        ' An empty server or property returns 20 with no call made, and listsize is left as
        ' passed.
        If Len(devSrv) = 0 Or Len(devPrp) = 0 Then
            Return 20
        End If


        ' A non-empty tgt is sent as a one-entry NAME64 input; otherwise tnull is sent.
        If Len(tgt) > 0 Then
            tgts(0) = New NAME64
            tgts(0).SetName(tgt)
            tintype = New TDataType(tgts)
        Else
            tintype = tnull
        End If

        ' At most 1001 names per reply.
        Dim nmlst(1000) As NAME64
        Dim type As New TDataType(nmlst)
        Dim a As New TLink(devSrv, devPrp, type, tintype, LinkCode.LNK_PASSIVE)

        Do
            status = a.Execute(1000)
            If status <> 0 Then
                Exit Do
            End If

            cnt = CInt(type.GetDataArrayLength())
            ReDim names(cnt)

            For j = 0 To cnt - 1
                names(j) = nmlst(j).GetName()
                If Len(names(j)) = 0 Then
                    Exit For
                End If
            Next

            listsize = j
            Return status
        Loop
        listsize = j
        Return status

    End Function


    ''' <summary>
    ''' Queries CONTEXTS at /SITE/ENS, passing the server name as the link input, and returns that
    ''' call's status.
    ''' </summary>
    Function GetEquipmentDeviceContextsForServer(ByVal devServer As String, _
                                           ByRef contexts() As String, _
                                           ByRef ncontexts As Integer) As Integer

        Dim status As Integer


        status = GetNameListFromServer("/SITE/ENS", _
                                      "CONTEXTS", _
                                      devServer, _
                                      contexts, _
                                      ncontexts)

        Return status

    End Function

    ''' <summary>
    ''' Also runs for the initial selection made in GetStateServerContexts. The state selection
    ''' below is made only after every procedure has its state list, because StatesListChanged
    ''' searches those lists.
    ''' </summary>
    Private Sub contextCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles contextCombo.SelectedIndexChanged

        Dim i, status, listsize As Integer

        Dim devPrp As String
        Dim devSrv As String

        '-----------------
        'Get a list of registered states from the server
        Dim tstates() As State
        ' If this read fails, states and StatesList keep the previous context's content.
        status = GetStateListFromServer(tstates, listsize)
        If status = 0 Then
            StatesList.Items.Clear()
            ReDim states(listsize - 1)
            For i = 0 To listsize - 1
                states(i) = tstates(i)
                StatesList.Items.Add(states(i).name)
            Next
        End If

        '------------
        'Get list of procedures from the server
        Dim tprocs() As Proc
        status = GetProcListFromServer(tprocs, listsize)
        If status = 0 Then
            ProcList.Items.Clear()
            ReDim procs(listsize - 1)
            For i = 0 To listsize - 1
                procs(i) = tprocs(i)
                ProcList.Items.Add(procs(i).name)
                ' Loads each procedure's state list now, before any selection below, so
                ' StatesListChanged can search it.
                getStatesForProc(i)
            Next

            ' Selecting a state fires StatesListChanged, which then selects the procedure holding
            ' it. With no states, the first procedure is selected directly.
            If listsize > 0 Then
                If StatesList.Items.Count > 0 Then
                    StatesList.SelectedIndex = 0
                Else
                    ProcList.SelectedIndex = 0
                End If
            End If
        End If


        '--------------
        'get list of configurations from CONFIGURATION device
        Dim cfgNames() As String
        status = GetConfigNamesFromServer("CONFIGURATION", cfgNames, listsize)
        If status = 0 Then
            CfgList.Items.Clear()
            nConfigs = listsize
            ' configs is rebuilt with new CFG objects, so lists cached for the previous context
            ' are dropped. Selecting index 0 below fires CfgItemChanged, which loads the first
            ' configuration's lists.
            ReDim configs(listsize - 1)
            For i = 0 To listsize - 1
                configs(i) = New CFG
                configs(i).name = cfgNames(i)
                CfgList.Items.Add(configs(i).name)
            Next

            If listsize > 0 Then
                CfgList.SelectedIndex = 0
            End If
        End If


        'get list of parameters that are available for history trends
        defaultContext = CStr(contextCombo.SelectedItem)
        ' paramPrp keeps its previous names if this read fails.
        devSrv = "/" + defaultContext + "/ARCHIVER"
        devPrp = "TAGS"
        Dim prpList() As String
        status = GetNameListFromServer(devSrv, devPrp, "", prpList, listsize)
        If status = 0 Then
            'Load the parameters into the form
            paramPrp.Clear()
            For i = 0 To listsize - 1
                ' Names ending in ".NAM" are skipped.
                If Not prpList(i).EndsWith(".NAM") Then
                    paramPrp.Add(prpList(i))
                End If
            Next
        End If


    End Sub

    ''' <summary>
    ''' Fetches PROCSTATES for procedure idx only while its state list is empty, so a loaded list is
    ''' never re-read. A failed read leaves the list empty, and a later call tries again.
    ''' </summary>
    Private Sub getStatesForProc(ByVal idx As Integer)

        If Me.procs(idx).states.Count = 0 Then
            Dim status, nst As Integer
            Dim stateNames() As String
            Dim devSrv As String
            defaultContext = CStr(contextCombo.SelectedItem)
            devSrv = "/" + defaultContext + "/STATE/" + Me.procs(idx).name
            status = GetNameListFromServer(devSrv, "PROCSTATES", "", stateNames, nst)
            If status <> 0 Then
                Exit Sub
            End If
            ' A count that differs from the nstates that PROCLIST gave shows a warning, but the
            ' retrieved count replaces nstates.
            If nst <> Me.procs(idx).nstates Then
                MsgBox("consistency check failed!" & vbCrLf & _
                       "retrieved state list has " & Val(nst) & _
                       " elements vs " & Me.procs(idx).nstates)
            End If
            Me.procs(idx).nstates = nst

            For j = 0 To nst - 1
                Me.procs(idx).states.Add(stateNames(j).Trim())
            Next
        End If
    End Sub

    ''' <summary>
    ''' Shows the states of the selected procedure in StateList, fetching them first if they are not
    ''' loaded. This fetch addresses the device by the list box text and makes no count check.
    ''' </summary>
    Private Sub ProcList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProcList.SelectedIndexChanged


        Dim i As Integer
        i = Me.ProcList.SelectedIndex

        If i < 0 Then
            Exit Sub
        End If

        If Me.procs(i).states.Count = 0 Then
            Dim status, nst As Integer
            Dim stateNames() As String
            Dim devSrv As String
            defaultContext = CStr(contextCombo.SelectedItem)
            devSrv = "/" + defaultContext + "/STATE/" + Me.ProcList.Text
            status = GetNameListFromServer(devSrv, "PROCSTATES", "", stateNames, nst)
            If status <> 0 Then
                Exit Sub
            End If
            Me.procs(i).nstates = nst

            For j = 0 To nst - 1
                Me.procs(i).states.Add(stateNames(j).Trim())
            Next
        End If

        Me.StateList.Items.Clear()
        ' nstates is cut to the states actually loaded: nstates 5 with 3 loaded shows 3 and sets
        ' nstates to 3.
        For j = 0 To Me.procs(i).nstates - 1
            If (j < Me.procs(i).states.Count) Then
                Me.StateList.Items.Add(Me.procs(i).states(j))
            Else
                Me.procs(i).nstates = j
                Exit For
            End If
        Next

        If (Me.procs(i).nstates) > 0 Then
            Me.StateList.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Maps a color name, matched case-insensitively after GetTrimmedString, to a Color. Any other
    ''' non-empty text is read as "r,g,b" with Val on each part. Empty text, or a part count other
    ''' than three, gives black. Color.FromArgb throws for a component outside 0 to 255. Example:
    ''' "0,128,255" gives that RGB; "12,34" gives black.
    ''' </summary>
    Private Function getColor(ByVal colorString As String) As Color

        Dim col As Color = Color.Black

        Dim str As String = UCase(Me.GetTrimmedString(colorString))

        Select Case str
            Case "RED"
                col = Color.Red
            Case "BLUE"
                col = Color.Blue
            Case "DARKGREY", "DARKGRAY"
                col = Color.DarkGray
            Case "GREEN"
                col = Color.Green
            Case "YELLOW"
                col = Color.Yellow
            Case "GRAY", "GREY"
                col = Color.Gray
            Case Else
                If Len(str) > 0 Then
                    ' Split runs on the untrimmed argument, not on str.
                    Dim sa() As String = Split(colorString, ",")
                    Dim rr, gg, bb As Integer
                    If UBound(sa) = 2 Then
                        rr = CInt(Val(sa(0)))
                        gg = CInt(Val(sa(1)))
                        bb = CInt(Val(sa(2)))
                        col = Color.FromArgb(rr, gg, bb)
                    End If
                End If
        End Select

        Return col

    End Function

    ''' <summary>
    ''' Shows the parameters and profiles of the selected configuration. Each list is fetched from
    ''' the server only when its size is 0, so a cached list is shown without a read.
    ''' </summary>
    Private Sub CfgItemChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CfgList.SelectedIndexChanged

        Dim i, k, cnt As Integer
        Dim status As Integer

        k = CfgList.SelectedIndex
        If k < 0 Then
            Exit Sub
        End If

        'get the list of parameters; currentIndex already points to the selected index
        If configs(k).cfgListSize = 0 Then

            status = Me.GetConfigListFromServer(CfgList.SelectedIndex)
        End If

        Me.ParamList.Items.Clear()

        ' status is still 0 when no fetch was made, so cached entries are listed.
        If status = 0 Then
            cnt = configs(k).cfgListSize

            For i = 0 To cnt - 1
                Me.ParamList.Items.Add(New String(configs(k).cfgList(i).desc))
            Next
            If cnt > 0 Then
                Me.ParamList.SelectedIndex = 0
            End If
        End If

        'get the list of profiles
        If configs(k).prfListSize = 0 Then
            status = Me.GetProfileListFromServer(CfgList.SelectedIndex)
        End If

        ' SliceList is cleared here and refilled only by ProfileClick, which runs when
        ' ProfileList.SelectedIndex is set below. With no profiles it stays empty.
        Me.ProfileList.Items.Clear()
        Me.SliceList.Items.Clear()

        ' When the profile list was cached, status here still holds the result of the
        ' configuration fetch above.
        If status = 0 Then
            cnt = configs(k).prfListSize

            For i = 0 To cnt - 1
                ProfileList.Items.Add(New String(configs(k).prfList(i).name))
            Next
            If cnt > 0 Then
                ProfileList.SelectedIndex = 0
            End If
        End If

    End Sub


    ''' <summary>
    ''' Fills SliceList from the selected profile's comma-separated states and shows its color, type
    ''' and name.
    ''' </summary>
    Private Sub ProfileClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProfileList.SelectedIndexChanged
        Dim i, k As Integer
        Dim profileStates() As String
        Dim cfg As Integer


        'this code assumes that the configurations have been fully loaded
        cfg = CfgList.SelectedIndex
        If cfg < 0 Then
            Exit Sub
        End If

        k = ProfileList.SelectedIndex


        If k < 0 Then
            Exit Sub
        End If

        profileStates = Split(New String(configs(cfg).prfList(k).states), ",")
        Me.SliceList.Items.Clear()

        ' VB Split returns at least one element, so even an empty states field yields one slice
        ' and a selection.
        Dim nItems = UBound(profileStates) + 1

        For i = 0 To nItems - 1
            Me.SliceList.Items.Add(profileStates(i))
        Next

        If nItems > 0 Then
            Me.SliceList.SelectedIndex = 0
        End If

        ' getColor gives black for an unknown or empty color.
        colorLabel.BackColor = Me.getColor(New String(configs(cfg).prfList(k).color))
        typeLabel.Text = New String(configs(cfg).prfList(k).type)
        textLabel.Text = New String(configs(cfg).prfList(k).name)

    End Sub

    ''' <summary>
    ''' Trims whitespace, then cuts at the first NUL, which turns a fixed char buffer into its text.
    ''' "  AB" followed by NULs and a space trims to "AB" plus NULs, because String.Trim stops at
    ''' the NUL; the cut then gives "AB".
    ''' </summary>
    Public Function GetTrimmedString(ByVal str As String) As String

        Dim i As Integer
        Dim tstr As String

        tstr = str.Trim()
        For i = 0 To Len(tstr) - 1
            If tstr.Chars(i) = ChrW(0) Then
                Exit For
            End If
        Next

        ' With no NUL, the For falls through with i = Len(tstr), so the whole trimmed string is
        ' returned.
        Return tstr.Substring(0, i)

    End Function

    ''' <summary>
    ''' Returns the index of the first procedure, in ProcList order, whose state list holds the
    ''' trimmed state name, or -1 if none does.
    ''' </summary>
    Public Function GetProcListIndexFromState(ByVal stateString As String) As Integer
        Dim i, j As Integer
        'get the index to the procedures list

        Dim tstring As String = GetTrimmedString(stateString)
        ' Loops over the ProcList item count but indexes procs, so the list box and the array must
        ' have the same length.
        For j = 0 To ProcList.Items.Count - 1
            If (Me.procs(j).states.Contains(tstring)) Then
                i = j
                Return i
            End If
        Next
        Return -1

    End Function
    ''' <summary>
    ''' Counts the procedures whose state list holds the trimmed name; the result is 0 when none
    ''' does.
    ''' </summary>
    Public Function GetNumberOfProcsFromState(ByVal stateString As String) As Integer
        Dim i, j As Integer
        Dim n As Integer = 0

        Dim tstring As String = GetTrimmedString(stateString)
        For j = 0 To ProcList.Items.Count - 1
            If (Me.procs(j).states.Contains(tstring)) Then
                n += 1
            End If
        Next

        Return n

    End Function
    ''' <summary>
    ''' Collects the trimmed names of procedures that hold the state and returns their count. The
    ''' temporary buffer has PROC_BUFFER_SIZE + 1 slots.
    ''' </summary>
    Public Function GetAllProcsForState(ByVal stateString As String, ByRef procStrings() As String) As Integer
        Dim i, j As Integer
        Dim tpstr(PROC_BUFFER_SIZE) As String

        'array to store the state indeces
        j = 0

        Dim tstring As String = GetTrimmedString(stateString)
        For i = 0 To ProcList.Items.Count - 1
            If (Me.procs(i).states.Contains(tstring)) Then
                tpstr(j) = GetTrimmedString(Me.procs(i).name)
                j += 1
            End If
        Next

        'resize the index array so only the procs=matched are returned to the user
        ReDim procStrings(j)
        ' procStrings was sized count + 1, so its last slot stays Nothing; callers go by the
        ' returned count.
        For i = 0 To j - 1
            procStrings(i) = tpstr(i)
        Next
        Return j
    End Function

    ''' <summary>
    ''' Shows the tag and procedure count of the selected state, then selects the first procedure
    ''' that holds it, which fires ProcList_SelectedIndexChanged.
    ''' </summary>
    Private Sub StatesListChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles StatesList.SelectedIndexChanged

        Dim i As Integer

        i = StatesList.SelectedIndex
        If i < 0 Then
            Exit Sub
        End If
        Me.stateDescriptionLabel.Text = Me.states(i).tag
        ' Val turns the count into a Double, whose text goes to the label.
        Me.stateNumProcsLabel.Text = Val(GetNumberOfProcsFromState(CStr(StatesList.SelectedItem)))

        'set the currentIndex for the proc list
        i = Me.GetProcListIndexFromState(CStr(StatesList.SelectedItem))
        ' When no procedure holds the state, the procedure list and the state list are both
        ' deselected.
        If i < 0 Then
            Me.ProcList.ClearSelected()
            Me.StateList.ClearSelected()
        Else
            Me.ProcList.SelectedIndex = i
        End If

    End Sub

    ''' <summary>
    ''' A right-click opens the state menu at the click point.
    ''' </summary>
    Private Sub StatesList_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles StatesList.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ContextMenuStrip2.Show(StatesList, New Point(e.X, e.Y))
        End If
    End Sub

    Private Sub ContextMenuStrip2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContextMenuStrip2.Click
        'find matching procedure names from the state: need to search through the ProcList and find
        'procs that contain this state; their names need to be shipped to the procCombobox and routed through
        'the state viewer to the stateEditor

        Dim i As Integer
        Dim procStrings() As String

        i = StatesList.SelectedIndex
        ' stateIndex is -1 when no state is selected.
        statesEditor.stateIndex = i
        ' With no state selected the editor opens empty, for a new state.
        If i >= 0 Then
            statesEditor.triggerBox.Text = Me.states(i).name
            statesEditor.descriptionBox.Text = Me.states(i).tag
        End If

        'fill the prodedures combo with the list of all procedures
        statesEditor.procCombo.Items.Clear()
        For n As Integer = 0 To UBound(Me.procs)
            statesEditor.procCombo.Items.Add(Me.procs(n).name)
        Next

        'get all procedures that contain the state in the procList box of the stateEditor
        Dim npros As Integer = Me.GetAllProcsForState(statesEditor.triggerBox.Text, procStrings)

        ' The search uses the editor's trigger text, so with no state selected it matches whatever
        ' that box already holds. When nothing matches, the editor's procList keeps its earlier
        ' content.
        If npros > 0 Then
            statesEditor.procList.Items.Clear()

            For n As Integer = 0 To npros - 1
                statesEditor.procList.Items.Add(procStrings(n))
            Next

            ' The editor combo starts on the first matching procedure; FindStringExact gives -1 if
            ' that name is not in the combo.
            i = statesEditor.procCombo.FindStringExact(procStrings(0))
            If i >= 0 Then
                statesEditor.procCombo.SelectedIndex = i
            End If
        End If

        statesEditor.Show()
    End Sub


    ''' <summary>
    ''' Opens slicesEditor for the selected profile, seeded with every procedure name, the current
    ''' slices, and the color, type, profile index and configuration index shown by ProfileClick.
    ''' </summary>
    Private Sub ContextMenuStrip1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContextMenuStrip1.Click

        slicesEditor.procCombo.Items.Clear()
        For n As Integer = 0 To UBound(Me.procs)
            slicesEditor.procCombo.Items.Add(Me.procs(n).name)
        Next

        ' With no slices, the editor's procList keeps its previous content.
        Dim sliceIndex As Integer = Me.SliceList.Items.Count
        If sliceIndex > 0 Then
            slicesEditor.procList.Items.Clear()
            For n As Integer = 0 To sliceIndex - 1

                slicesEditor.procList.Items.Add(Me.SliceList.Items(n))
            Next
        End If

        'load profile information, use the color used in historybrowser
        slicesEditor.sliceBox.Text = Me.ProfileList.Text

        slicesEditor.initialColor = Me.colorLabel.BackColor
        slicesEditor.initialType = Me.typeLabel.Text
        slicesEditor.initialProfileIndex = Me.ProfileList.SelectedIndex
        slicesEditor.initialConfigIndex = Me.CfgList.SelectedIndex
        slicesEditor.Show()


    End Sub

    ''' <summary>
    ''' A right-click opens the profile menu at the click point.
    ''' </summary>
    Private Sub ProfileList_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ProfileList.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ContextMenuStrip1.Show(ProfileList, New Point(e.X, e.Y))
        End If
    End Sub

    ''' <summary>
    ''' Copies the displayed parameter descriptions into paramsEditor and shows it.
    ''' </summary>
    Private Sub ContextMenuStrip3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContextMenuStrip3.Click

        paramsEditor.ParamList.Items.Clear()
        Dim cnt As Integer = Me.ParamList.Items.Count
        For i As Integer = 0 To cnt - 1
            paramsEditor.ParamList.Items.Add(Me.ParamList.Items(i))
        Next

        paramsEditor.Show()

    End Sub

    ''' <summary>
    ''' A right-click opens the parameter menu at the click point.
    ''' </summary>
    Private Sub ParamList_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ParamList.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ContextMenuStrip3.Show(ParamList, New Point(e.X, e.Y))
        End If
    End Sub

    ''' <summary>
    ''' Adds a configuration under a name the user types. Nothing is sent to the server here; only
    ''' configs, nConfigs and CfgList change.
    ''' </summary>
    Private Sub ContextMenuStrip4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContextMenuStrip4.Click

        Dim name As String

        name = InputBox("Enter the new viewer configuration name")
        ' The duplicate check is exact: case-sensitive and untrimmed.
        For i As Integer = 0 To Me.nConfigs - 1
            If Me.configs(i).name = name Then
                MsgBox("configuration already exists!")
                Exit Sub
            End If
        Next

        ' ReDim Preserve to nConfigs gives nConfigs + 1 slots, so with 3 configurations the new
        ' one lands at index 3.
        ReDim Preserve configs(Me.nConfigs)
        configs(nConfigs) = New CFG()
        configs(nConfigs).name = name

        'allocate lists
        configs(nConfigs).cfgListSize = Me.configs(0).cfgListSize
        ' The parameter list of configs(0) is copied as the template for the new configuration.
        ReDim configs(nConfigs).cfgList(Me.configs(0).cfgListSize - 1)
        ' An upper bound of -1 makes a zero-length profile list.
        ReDim configs(nConfigs).prfList(-1)

        For i As Integer = 0 To Me.configs(0).cfgListSize - 1
            configs(nConfigs).cfgList(i) = Me.configs(0).cfgList(i)
        Next

        nConfigs += 1
        CfgList.Items.Add(name)
    End Sub

    ''' <summary>
    ''' A right-click opens the configuration menu at the click point.
    ''' </summary>
    Private Sub CfgList_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles CfgList.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ContextMenuStrip4.Show(CfgList, New Point(e.X, e.Y))
        End If
    End Sub

    ''' <summary>
    ''' Returns exactly strlen chars: the string's first strlen characters, with the rest left as
    ''' NUL, the Char default. "P1.csv" with 64 gives 6 chars and 58 NULs, and a 70-char string is
    ''' cut to 64.
    ''' </summary>
    Public Function GetFilledCharArray(ByVal strval As String, ByVal strlen As Integer) As Char()

        Dim cval(strlen - 1) As Char

        Dim [cstr] = strval.ToCharArray()
        If [cstr].Length < strlen Then strlen = [cstr].Length

        For i As Integer = 0 To strlen - 1
            cval(i) = [cstr](i)
        Next
        GetFilledCharArray = cval
    End Function

    ''' <summary>
    ''' Pushes local edits to the servers in a fixed order. Cancel in one of this handler's own
    ''' retry dialogs leaves the handler, so later steps, the restart included, are skipped.
    ''' </summary>
    Private Sub updateButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles updateButton.Click

        Dim i, n, status As Integer
        Dim data As TDataType
        Dim link As TLink
        Dim devSrv As String
        Dim descriptionChanged As Boolean

        defaultContext = CStr(contextCombo.SelectedItem)
        devSrv = "/" + defaultContext + "/STATE"


        '----routine to update the State list (i.e. to change state descriptions)---
        Dim mstates(UBound(states)) As NAME64
        ' n counts the edited states, which are packed to the front of tstates.
        ' SetDataArrayLength(n) sends only those.
        n = 0
        Dim tstates(UBound(states)) As DclState
        For i = 0 To UBound(states)

            If states(i).isEdited Then
                tstates(n) = New DclState()
                tstates(n).devname = GetFilledCharArray(states(i).name, 64)
                tstates(n).machine = states(i).machine
                tstates(n).statetag = GetFilledCharArray(states(i).tag, 64)
                n += 1
            End If
        Next
        If n > 0 Then
            descriptionChanged = True
            data = New TDataType(tstates)
            data.SetDataArrayLength(CUInt(n))
            Do
                link = New TLink(devSrv, "STATELIST", tnull, data, LinkCode.LNK_IMMEDIATE)

                status = link.Execute(1000)
                If status = 0 Then
                    Exit Do
                End If
                If MsgBox("update states list failed : " + Str(link.GetStatus()), MsgBoxStyle.RetryCancel) <> MsgBoxResult.Retry Then
                    Exit Sub
                End If
            Loop
        End If

        '----routine to update the procedure list definitions---


        Dim procA(UBound(procs)) As DclProc
        n = 0
        Dim tstructureFile As String
        For i = 0 To UBound(procs)

            If procs(i).isEdited Then
                procA(n) = New DclProc()
                procA(n).devname = GetFilledCharArray(procs(i).name, 64)
                procA(n).machine = procs(i).machine
                procA(n).nstates = procs(i).nstates
                ' The structure file is the trimmed procedure name plus ".csv", so procedure "P1"
                ' gets "P1.csv".
                tstructureFile = GetTrimmedString(procs(i).name) + ".csv"
                procA(n).structfile = GetFilledCharArray(tstructureFile, 64)
                n += 1
            End If
        Next
        If n > 0 Then
            descriptionChanged = True
            data = New TDataType(procA)
            data.SetDataArrayLength(CUInt(n))
            Do
                link = New TLink(devSrv, "PROCLIST", tnull, data, LinkCode.LNK_IMMEDIATE)

                status = link.Execute(1000)
                If status = 0 Then
                    Exit Do
                End If
                If MsgBox("update procedures list failed : " + Str(link.GetStatus()), MsgBoxStyle.RetryCancel) <> MsgBoxResult.Retry Then
                    Exit Sub
                End If
            Loop
        End If


        '----routine to update the procedure state lists---
        n = UBound(procs) + 1
        ' From here on, n is the number of procedures. The archive block below uses it as the
        ' sample count and compares it with STATECNT.
        For i = 0 To n - 1
            If procs(i).isEdited Then
                descriptionChanged = True
                For j As Integer = 0 To procs(i).states.Count - 1
                    ' mstates is reused for each procedure. The length set below limits each send
                    ' to that procedure's own states, whatever was left from an earlier one.
                    mstates(j).SetName(procs(i).states(j))
                Next

                data = New TDataType(mstates)
                data.SetDataArrayLength(CUInt(procs(i).states.Count))
                Do
                    link = New TLink(devSrv & "/" & procs(i).name, "PROCSTATES", tnull, data, LinkCode.LNK_IMMEDIATE)

                    status = link.Execute(1000)
                    If status = 0 Then
                        Exit Do
                    End If
                    If MsgBox("update procedures list failed : " + Str(link.GetStatus()), MsgBoxStyle.RetryCancel) <> MsgBoxResult.Retry Then
                        Exit Sub
                    End If
                Loop
            End If
        Next

        ' A link without a target, used through the Execute overload that takes address, property,
        ' data and timeout on each call.
        link = New TLink()

        'update the archiver source registration file if necessary
        If needToUpdatedArchiver Then

            Dim scores As Integer
            Dim devContext As String
            Dim fstr As String
            Dim archSrv As String
            Dim fileNumber As Integer

            ' The archive block runs only when addNewProc has set the flag.
            archSrv = "/" + defaultContext + "/HISTORY"
            Dim scoreProp(1) As PrpQueryStruct
            Dim scorePropListSize As Integer = 1

            ' Asks for the size of the STATECNT property on HISTORY; if the query fails, scores
            ' stays 0.
            status = TQuery.GetPropertyInformation(archSrv, "STATECNT", scoreProp, scorePropListSize)
            If status = 0 Then
                scores = scoreProp(0).prpSize
            End If

            ' Re-registration runs only when that size differs from the procedure count, for
            ' example a STATECNT size of 12 with 13 procedures.
            If scores <> n Then

                status = Me.GetDaqRecordsFromServer()
                If status = 0 Then
                    ' The current set is first written back with active set to 0.
                    For i = 0 To nDaqRecsActive - 1
                        daqRecsActive(i).active = 0
                    Next

                    data = New TDataType(daqRecsActive)
                    data.SetDataArrayLength(CUInt(nDaqRecsActive))
                    Do
                        status = link.Execute(archSrv, "RECORD.INFO", tnull, data, LinkCode.LNK_IMMEDIATE, 500)


                        If status = 0 Then
                            Exit Do
                        End If

                        If MsgBox("deactivate record info failed : " + Str(link.GetStatus()), MsgBoxStyle.RetryCancel) <> MsgBoxResult.Retry Then
                            Exit Sub
                        End If
                    Loop

                    'get the name of the file to be created from the output source records
                    Dim ttdap = New TDataType(daqParams)
                    ' For each record, read the keyword description of its current file, then
                    ' register a new file with the same description except for size.
                    For i = 0 To nDaqRecsActive - 1
                        fstr = New String(daqRecsActive(i).fn_key)
                        Do
                            status = link.Execute(archSrv + "/" + fstr, "KEYWORD.INFO", ttdap, tnull, LinkCode.LNK_READ, 500)


                            If status = 0 Then
                                Exit Do
                            End If

                            If MsgBox("get keyword info failed : " + Str(link.GetStatus()), MsgBoxStyle.RetryCancel) <> MsgBoxResult.Retry Then
                                Exit Sub
                            End If
                        Loop

                        devContext = GetTrimmedString(New String(daqRecsActive(i).dev))

                        ' The new name is the trimmed dev text followed by the number after it in
                        ' fn_key, plus one. dev "PROC" with fn_key "PROC3.csv" gives Val("3.csv")
                        ' = 3, so "PROC4.csv". Str puts a space before positive numbers, hence the
                        ' Trim.
                        fileNumber = CInt(Val(fstr.Substring(Len(devContext))) + 1)
                        fstr = devContext + Str(fileNumber).Trim() + ".csv"

                        ' daqParams(0) still holds the description just read, so only size differs
                        ' from the old file's keyword.
                        daqParams(0).size = n
                        data = New TDataType(daqParams)

                        Do
                            status = link.Execute(archSrv + "/" + fstr, "KEYWORD.INFO", tnull, data, LinkCode.LNK_IMMEDIATE, 500)

                            If status = 0 Then
                                Exit Do
                            End If

                            If MsgBox("get keyword info failed : " + Str(link.GetStatus()), MsgBoxStyle.RetryCancel) <> MsgBoxResult.Retry Then
                                Exit Sub
                            End If
                        Loop
                        ' The record now points at the new file, with len equal to the procedure
                        ' count; it is set active, and rec is set to -1.
                        daqRecsActive(i).fn_key = GetFilledCharArray(fstr, 80)
                        daqRecsActive(i).len = n
                        daqRecsActive(i).active = 1
                        daqRecsActive(i).rec = -1
                    Next

                    ' Write the rewritten set back to RECORD.INFO.
                    Do
                        data = New TDataType(daqRecsActive)
                        data.SetDataArrayLength(CUInt(nDaqRecsActive))
                        status = link.Execute(archSrv, "RECORD.INFO", tnull, data, LinkCode.LNK_IMMEDIATE, 500)


                        Select Case status
                            Case 0
                                Exit Do
                            Case Else
                                If MsgBox("update procedures list failed : " + Str(link.GetStatus()), _
                                MsgBoxStyle.RetryCancel) <> MsgBoxResult.Retry Then
                                    Exit Sub

                                End If
                        End Select
                    Loop
                End If ' get daq records

                ' The HISTORY reload runs whenever the counts differ, even if reading the records
                ' failed or was cancelled. It uses a 3000 ms timeout.
                Do
                    status = link.Execute(archSrv, "DB.RELOAD", tnull, tnull, LinkCode.LNK_IMMEDIATE, 3000)

                    Select Case status
                        Case 0
                            Exit Do
                        Case Else
                            If MsgBox("restart " + archSrv + " : " + Str(link.GetStatus()), _
                            MsgBoxStyle.RetryCancel) <> MsgBoxResult.Retry Then
                                Exit Sub
                            End If
                    End Select
                Loop


                'load the new history records to the archiver
                archSrv = "/" + defaultContext + "/ARCHIVER"
                ' ARCHIVER is then reloaded the same way to load the new history records.
                Do
                    status = link.Execute(archSrv, "DB.RELOAD", tnull, tnull, LinkCode.LNK_IMMEDIATE, 3000)

                    Select Case status
                        Case 0
                            Exit Do
                        Case Else
                            If MsgBox("restart " + archSrv + " : " + Str(link.GetStatus()), _
                            MsgBoxStyle.RetryCancel) <> MsgBoxResult.Retry Then
                                Exit Sub
                            End If
                    End Select
                Loop


            End If
        End If ' if needtoupdateDAQrecs


        '----routine to update the configuration files----
        For j As Integer = 0 To UBound(configs)

            ' Both lists of a configuration are sent when either flag is set. Each sender runs its
            ' own retry dialog, and its status is not checked here.
            If configs(j).cfgEdited Or configs(j).prfEdited Then
                descriptionChanged = True
                SendConfigListToServer(j)

                SendProfileListToServer(j)
            End If
        Next


        'restart the state server if necessary
        If descriptionChanged Then
            ' The restart is tried once; a failure is reported and not retried.
            link = New TLink(devSrv, "RESTART", tnull, tnull, LinkCode.LNK_IMMEDIATE)
            status = link.Execute(1000)
            If status <> 0 Then
                MsgBox("restart " + devSrv + " : " + Str(link.GetStatus()))
            End If
        End If

    End Sub

End Class
