' Runs as a Windows service that, once a settings file and a registration code pass its checks,
' sets the local clock from the time of day reported by a named server and repeats that on a fixed
' interval. OnStart confirms the settings file exists and calls Check_Vars, which loads CompName,
' TimeInterval and RegCode into public fields through Load_PreSettings_File and then validates
' them and the license. Only when Check_Vars succeeds does OnStart sync once and start a
' Threading.Timer, whose ticks run OnTimedEvent to repeat the same GetNetRemoteTOD call and
' TimeOfDay assignment. GetNetRemoteTOD queries the server through netapi32 and returns the
' current local time when the query fails, so a failure leaves the clock unchanged. Outcomes are
' written to the service's event log, and many entries are prefixed with the trial notice held in
' myTrial.
Imports System.ServiceProcess
Imports System.Threading.Thread
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Configuration.Install
''' <summary>
''' Only one instance is created, in Main, and the service control manager drives it through OnStart
''' and OnStop.
''' </summary>
Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

#Region " Component Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'UserService overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base class is disposed even if disposing the component
        ' container throws.
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one NT Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Service1}

        ' Run blocks and hands the service objects to the service control manager until every
        ' service in the array has stopped.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        ' Service1
        Me.ServiceName = "Local Time Sync"

    End Sub

#End Region

    ''' <summary>
    ''' Holding the timer in a field keeps it referenced for the service's lifetime, because a
    ''' Threading.Timer with no live reference can be collected and stop firing.
    ''' </summary>
    Private oTimer As Timer

    ''' <summary>
    ''' Server name passed to NetRemoteTOD, loaded from the CompName setting; Check_Vars rejects an
    ''' empty value.
    ''' </summary>
    Public myCompName As String = ""
    ''' <summary>
    ''' Interval in milliseconds, used both as the timer's first delay and as its period; Check_Vars
    ''' requires it to be greater than zero.
    ''' </summary>
    Public myTimeInt As Long = 0
    ''' <summary>
    ''' Registration code loaded from the RegCode setting, with hyphens allowed because Check_Vars
    ''' strips them before checking.
    ''' </summary>
    Public myRegCode As String = ""
    ''' <summary>
    ''' Reason text set by Check_Vars when a check fails, read by OnStart for the failure log entry;
    ''' cleared to empty on success.
    ''' </summary>
    Public myFailMsg As String = ""
    ''' <summary>
    ''' Prefix placed before many event log messages; it stays empty unless Check_Vars accepts a
    ''' trial license.
    ''' </summary>
    Public myTrial As String = ""

    ''' <summary>
    ''' Control returns to the service control manager after this method in every branch, so a
    ''' failed check logs an error but leaves the service running with no timer and no syncing.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)

        ' This check only chooses between the two error messages; Load_PreSettings_File tests for
        ' the same file again before reading it.
        If System.IO.File.Exists(Environment.SystemDirectory & "\H1T5_7\ENG\MainVars.lts7") = True Then
            ' Check_Vars is outside the Try below, so an exception thrown while loading settings
            ' or reading the trial file escapes OnStart.
            If Me.Check_Vars = True Then

                Dim oEventMsg As String = "The Local Time Sync service has been started."
                Dim oEventType As System.Diagnostics.EventLogEntryType = System.Diagnostics.EventLogEntryType.Information

                ' On a trial license myTrial carries the days-left notice, so it shows up in front
                ' of the start message.
                EventLog.WriteEntry(myTrial & oEventMsg, oEventType)

                Try

                    'Read the REMOTE time of the specified server
                    TimeOfDay = Me.GetNetRemoteTOD(myCompName)

                    Dim oState As New TimerCallback(AddressOf OnTimedEvent)
                    ' The first timed sync fires one full interval after start, because the due
                    ' time equals the period; for example, 60000 gives syncs at start, then at 60
                    ' s, 120 s and so on. Threading.Timer callbacks run on pool threads and can
                    ' overlap if a query outlasts the interval.
                    oTimer = New Timer(oState, Nothing, myTimeInt, myTimeInt)

                Catch ex As Exception

                    ' Because GetNetRemoteTOD catches its own errors, this mainly reports failures
                    ' of the TimeOfDay assignment or of the timer's creation.
                    EventLog.WriteEntry(ex.Message, System.Diagnostics.EventLogEntryType.Error)

                End Try
            Else

                ' myFailMsg holds the specific reason from Check_Vars, such as an invalid
                ' registration code or a bad time interval.
                Dim oEventMsg As String = "The Local Time Sync service failed - " & myFailMsg & " - Please reinstall the service."
                Dim oEventType As System.Diagnostics.EventLogEntryType = System.Diagnostics.EventLogEntryType.Error

                EventLog.WriteEntry(myTrial & oEventMsg, oEventType)

            End If

        Else

            ' Reached when the settings file is missing, before any setting is loaded, so myTrial
            ' is still empty here.
            Dim oEventMsg As String = "The Local Time Sync service cannot locate the system variables file."
            Dim oEventType As System.Diagnostics.EventLogEntryType = System.Diagnostics.EventLogEntryType.Error

            EventLog.WriteEntry(myTrial & oEventMsg, oEventType)

        End If

    End Sub

    ''' <summary>
    ''' Logs only; nothing here stops the timer.
    ''' </summary>
    Protected Overrides Sub OnStop()

        Dim oEventMsg As String = "The Local Time Sync service has been stopped."
        Dim oEventType As System.Diagnostics.EventLogEntryType = System.Diagnostics.EventLogEntryType.Information

        EventLog.WriteEntry(myTrial & oEventMsg, oEventType)

    End Sub

    ''' <summary>
    ''' Sequential layout with twelve Integer fields in this order lets Marshal.PtrToStructure copy
    ''' the buffer returned by NetRemoteTOD field by field.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure TIME_OF_DAY_INFO
        Public tod_elapsedt As Integer
        Public tod_msecs As Integer
        Public tod_hours As Integer
        Public tod_mins As Integer
        Public tod_secs As Integer
        Public tod_hunds As Integer
        ''' <summary>
        ''' Minutes the server is offset from UTC; GetNetRemoteTOD subtracts it from the minutes to
        ''' move the reported UTC time to the server's local time.
        ''' </summary>
        Public tod_timezone As Integer
        Public tod_tinterval As Integer
        Public tod_day As Integer
        Public tod_month As Integer
        Public tod_year As Integer
        Public tod_weekday As Integer
    End Structure
    ''' <summary>
    ''' Unicode with LPWStr passes the server name as a wide string; on success the call allocates a
    ''' buffer for the time-of-day data and writes its address into BufferPtr.
    ''' </summary>
    Private Declare Unicode Function NetRemoteTOD Lib "netapi32" (<MarshalAs(UnmanagedType.LPWStr)> _
   ByVal ServerName As String, ByRef BufferPtr As IntPtr) As Integer

    ''' <summary>
    ''' Releases the buffer that NetRemoteTOD allocated; it must only be called after the data has
    ''' been copied out.
    ''' </summary>
    Private Declare Function NetApiBufferFree Lib "netapi32" (ByVal Buffer As IntPtr) As Integer
    ''' <summary>
    ''' Returns a Date whose time part is what callers assign to TimeOfDay. On any failure it
    ''' returns Date.Now, so the assignment keeps the current time.
    ''' </summary>
    Public Function GetNetRemoteTOD(ByVal strServerName As String) As Date
        Dim ptrTOD_Info As IntPtr
        Dim todinfo As New TIME_OF_DAY_INFO
        Try

            'Append a terminating null to the ServerName
            strServerName = strServerName & vbNullChar
            Dim iRet As Integer
            ' A return value of zero means success; any other value is an error code, and the code
            ' below handles all of them the same way.
            iRet = NetRemoteTOD(strServerName, ptrTOD_Info)

            If iRet = 0 Then
                ' The structure is copied into managed memory first, so freeing the native buffer
                ' on the next line does not invalidate todinfo.
                todinfo = DirectCast(Marshal.PtrToStructure(ptrTOD_Info, GetType(TIME_OF_DAY_INFO)), TIME_OF_DAY_INFO)

                NetApiBufferFree(ptrTOD_Info)
                ' Hours and minutes are UTC, and the offset is taken from the minutes, which
                ' TimeSerial then normalises. For example, hours 14, minutes 30, seconds 5 and
                ' timezone 300 give TimeSerial(14, -270, 5), which is 09:30:05. The date and time
                ' are joined as text and parsed back with CDate, so the current culture's formats
                ' are used on both sides.
                GetNetRemoteTOD = CDate(DateSerial(todinfo.tod_year, todinfo.tod_month, todinfo.tod_day) _
                    & " " & TimeSerial(todinfo.tod_hours, todinfo.tod_mins - todinfo.tod_timezone, todinfo.tod_secs))

                EventLog.WriteEntry(myTrial & "The Local Time Sync service has updated the local time.", System.Diagnostics.EventLogEntryType.Information)
            Else
                ' Returning Date.Now as it is after the call, which can block until its timeout,
                ' means the caller's assignment leaves the clock where it already is.
                GetNetRemoteTOD = Date.Now
                ' This error entry is written on every failed query, including each timer tick
                ' when the server stays unreachable.
                EventLog.WriteEntry(myTrial & "ERROR: Local Time Sync service - Error retrieving time...", System.Diagnostics.EventLogEntryType.Error)
            End If

        Catch
            ' Catches any exception in the marshalling or date building, and still hands back the
            ' current time so the caller does not fail.
            GetNetRemoteTOD = Date.Now
            EventLog.WriteEntry(myTrial & "ERROR: Local Time Sync service - Error in internal function..." & Err.Description, System.Diagnostics.EventLogEntryType.Error)
        End Try
    End Function

    ' The method called when the Timer is invoked.
    Private Sub OnTimedEvent(ByVal state As Object)
        ' Runs on a thread-pool thread for each timer tick and repeats the same sync that OnStart
        ' performs.
        Try
            'Read the REMOTE time of the specified server
            TimeOfDay = Me.GetNetRemoteTOD(myCompName)

        Catch ex As Exception
            ' Written with the default entry type and without the myTrial prefix, unlike the other
            ' messages.
            EventLog.WriteEntry(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when every check passes. Exit Function returns the function's own implicit
    ''' value, which is never assigned, so each early exit returns False with myFailMsg set. The
    ''' checks run in order: computer name, interval, code present, code length, then either the
    ''' trial path or the per-position character rules.
    ''' </summary>
    Public Function Check_Vars() As Boolean

        ' Fills the public fields from the settings file; any setting missing from the file keeps
        ' its earlier value, which at first is empty or zero and so fails the checks below.
        Load_PreSettings_File()

        Dim oLicCheck As Boolean = False

        If myCompName <> "" Then
            If myTimeInt > 0 Then
                If myRegCode <> "" Then

                    Dim oRegCodeCheck As String = ""
                    oRegCodeCheck = myRegCode
                    ' Removing hyphens allows the code to be entered in dashed groups; only the 24
                    ' remaining characters are checked.
                    oRegCodeCheck = Replace(oRegCodeCheck, "-", "")

                    ' The position checks below index characters 0 to 23, so this length test also
                    ' keeps them within range.
                    If oRegCodeCheck.Length = 24 Then

                        ' One fixed code selects the trial path instead of the per-position rules,
                        ' and it is compared after lowercasing the input, so letter case in the
                        ' entered code makes no difference here.
                        If LCase(oRegCodeCheck) Like "zazxp05vpv1xg0w9j5770ypf" Then
                            ' The trial path depends on a file in the system directory that stores
                            ' the trial start date. Without that file, the trial code is treated
                            ' as invalid.
                            If System.IO.File.Exists(System.Environment.SystemDirectory & "\m4yt2_uu2.txt") = True Then
                                Dim sR As New System.IO.StreamReader(System.Environment.SystemDirectory & "\m4yt2_uu2.txt")
                                Dim sTmp As String = ""
                                Dim sLine As String = ""
                                Dim iC As Integer = 0
                                Dim bR As Byte = 0
                                Dim dbl As Double = 0.0
                                Dim iL As Integer = 0
                                Dim oCounter As Integer = 1
                                Dim oThresholdTS As New TimeSpan(15, 0, 0, 0)

                                Dim oItem1 As String = ""
                                Dim oItem2 As String = ""
                                Dim oItem3 As String = ""
                                Dim oItem4 As String = ""
                                Dim oItem5 As String = ""
                                Dim oItem6 As String = ""

                                Dim oREMind_Value1 As String = ""
                                Dim oREMind_Value2 As String = ""
                                Dim oREMind_Value3 As String = ""
                                Dim oREMind_Value4 As String = ""
                                Dim oREMind_Value5 As String = ""
                                Dim oREMind_Value6 As String = ""
                                Dim oREMind_Item As String = ""
                                Dim oREMind_Display As String = ""

                                ' Only the first eight lines are kept, each in its own variable;
                                ' any extra lines are read and ignored, and missing lines leave
                                ' their variable empty.
                                While Not sR.EndOfStream
                                    sLine = sR.ReadLine()

                                    If oCounter = 1 Then
                                        oREMind_Value1 = sLine
                                    ElseIf oCounter = 2 Then
                                        oREMind_Value2 = sLine
                                    ElseIf oCounter = 3 Then
                                        oREMind_Value3 = sLine
                                    ElseIf oCounter = 4 Then
                                        oREMind_Value4 = sLine
                                    ElseIf oCounter = 5 Then
                                        oREMind_Value5 = sLine
                                    ElseIf oCounter = 6 Then
                                        oREMind_Value6 = sLine
                                    ElseIf oCounter = 7 Then
                                        oREMind_Item = sLine
                                    ElseIf oCounter = 8 Then
                                        oREMind_Display = sLine
                                    End If

                                    oCounter += 1
                                End While

                                sR.Close()

                                ' Six single characters taken from fixed places in the stored
                                ' lines are put together into a date string. Indexing with (n)
                                ' throws if a line is shorter than n + 1 characters, and nothing
                                ' in this method catches it.
                                oItem1 = Strings.Right(oREMind_Value6, 1)
                                oItem2 = Left(oREMind_Value4, 1)
                                oItem3 = oREMind_Value4(6)
                                oItem4 = oREMind_Item(12)
                                oItem5 = Left(oREMind_Value3, 1)
                                oItem6 = oREMind_Value5(2)

                                Dim oTrialDate As Date
                                ' The string takes the form "ab-cd-20ef", and the culture decides
                                ' whether the first pair is the day or the month. If the parse
                                ' fails, oTrialDate stays at Date.MinValue, so the expiry falls in
                                ' year 1 and the trial is reported as expired.
                                Date.TryParse(oItem1 & oItem2 & "-" & oItem3 & oItem4 & "-20" & oItem5 & oItem6, oTrialDate)

                                Dim oExpiresDate As Date
                                ' The trial runs for fifteen days from the parsed start date.
                                oExpiresDate = oTrialDate.AddDays(15.0)

                                ' oExpiresDate carries the parsed time of day (midnight for a
                                ' date-only string), so the trial ends as that moment passes
                                ' rather than at the end of the expiry day.
                                If oExpiresDate >= Date.Now Then
                                    oLicCheck = True

                                    ' DateDiff counts calendar days from today to the expiry date.
                                    ' For example, with today the 10th and expiry the 13th, the
                                    ' prefix reads "Only 3 Days Left".
                                    myTrial = "(Trial License - Only " & DateDiff(DateInterval.Day, Date.Today, oExpiresDate) & " Days Left) "
                                    myFailMsg = ""
                                Else
                                    myFailMsg = "Your trial license has expired.  Please visit www.timesync-vendor.example to purchase the required licenses.  Thank you."
                                    Exit Function
                                End If

                            Else
                                ' The trial code is accepted only if its date file exists.
                                myFailMsg = "The registration code is not valid."
                                Exit Function
                            End If

                        Else

                            ' For a non-trial code, each of the 24 positions must match its own
                            ' bracketed character list; on the first mismatch the method exits
                            ' through the Else branch matching that test, returning False with the
                            ' invalid-code message.
                            If oRegCodeCheck(0) Like "[C,H,K,4]" Then
                                If oRegCodeCheck(1) Like "[1,5,8,9]" Then
                                    If oRegCodeCheck(2) Like "[4,7,0,N]" Then
                                        If oRegCodeCheck(3) Like "[A,E,T,Y]" Then
                                            If oRegCodeCheck(4) Like "[J,K,L,M]" Then
                                                If oRegCodeCheck(5) Like "[4,6,7,9]" Then
                                                    If oRegCodeCheck(6) Like "[2,3,4,5]" Then
                                                        If oRegCodeCheck(7) Like "[A,C,Q,U]" Then
                                                            If oRegCodeCheck(8) Like "[J,K,L,M]" Then
                                                                If oRegCodeCheck(9) Like "[Q,R,T,V]" Then
                                                                    If oRegCodeCheck(10) Like "[1,2,C,D]" Then
                                                                        If oRegCodeCheck(11) Like "[T,U,V,W]" Then
                                                                            If oRegCodeCheck(12) Like "[A,G,K,M]" Then
                                                                                If oRegCodeCheck(13) Like "[5,6,7,8]" Then
                                                                                    If oRegCodeCheck(14) Like "[P,Q,S,U]" Then
                                                                                        If oRegCodeCheck(15) Like "[3,4,8,9]" Then
                                                                                            If oRegCodeCheck(16) Like "[A,C,3,G]" Then
                                                                                                If oRegCodeCheck(17) Like "[L,N,P,Q]" Then
                                                                                                    If oRegCodeCheck(18) Like "[1,2,7,8]" Then
                                                                                                        If oRegCodeCheck(19) Like "[1,2,3,4]" Then
                                                                                                            If oRegCodeCheck(20) Like "[3,4,7,8]" Then
                                                                                                                If oRegCodeCheck(21) Like "[R,S,1,U]" Then
                                                                                                                    If oRegCodeCheck(22) Like "[P,Q,R,V]" Then
                                                                                                                        ' An empty Then means all 24 positions passed, and
                                                                                                                        ' control continues to the success assignment after
                                                                                                                        ' the outer If.
                                                                                                                        If oRegCodeCheck(23) Like "[A,C,D,E]" Then

                                                                                                                        Else
                                                                                                                            myFailMsg = "The registration code is not valid."
                                                                                                                            Exit Function
                                                                                                                        End If
                                                                                                                    Else
                                                                                                                        myFailMsg = "The registration code is not valid."
                                                                                                                        Exit Function
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    myFailMsg = "The registration code is not valid."
                                                                                                                    Exit Function
                                                                                                                End If
                                                                                                            Else
                                                                                                                myFailMsg = "The registration code is not valid."
                                                                                                                Exit Function
                                                                                                            End If
                                                                                                        Else
                                                                                                            myFailMsg = "The registration code is not valid."
                                                                                                            Exit Function
                                                                                                        End If
                                                                                                    Else
                                                                                                        myFailMsg = "The registration code is not valid."
                                                                                                        Exit Function
                                                                                                    End If
                                                                                                Else
                                                                                                    myFailMsg = "The registration code is not valid."
                                                                                                    Exit Function
                                                                                                End If
                                                                                            Else
                                                                                                myFailMsg = "The registration code is not valid."
                                                                                                Exit Function
                                                                                            End If
                                                                                        Else
                                                                                            myFailMsg = "The registration code is not valid."
                                                                                            Exit Function
                                                                                        End If
                                                                                    Else
                                                                                        myFailMsg = "The registration code is not valid."
                                                                                        Exit Function
                                                                                    End If
                                                                                Else
                                                                                    myFailMsg = "The registration code is not valid."
                                                                                    Exit Function
                                                                                End If
                                                                            Else
                                                                                myFailMsg = "The registration code is not valid."
                                                                                Exit Function
                                                                            End If
                                                                        Else
                                                                            myFailMsg = "The registration code is not valid."
                                                                            Exit Function
                                                                        End If
                                                                    Else
                                                                        myFailMsg = "The registration code is not valid."
                                                                        Exit Function
                                                                    End If
                                                                Else
                                                                    myFailMsg = "The registration code is not valid."
                                                                    Exit Function
                                                                End If
                                                            Else
                                                                myFailMsg = "The registration code is not valid."
                                                                Exit Function
                                                            End If
                                                        Else
                                                            myFailMsg = "The registration code is not valid."
                                                            Exit Function
                                                        End If
                                                    Else
                                                        myFailMsg = "The registration code is not valid."
                                                        Exit Function
                                                    End If
                                                Else
                                                    myFailMsg = "The registration code is not valid."
                                                    Exit Function
                                                End If
                                            Else
                                                myFailMsg = "The registration code is not valid."
                                                Exit Function
                                            End If
                                        Else
                                            myFailMsg = "The registration code is not valid."
                                            Exit Function
                                        End If
                                    Else
                                        myFailMsg = "The registration code is not valid."
                                        Exit Function
                                    End If
                                Else
                                    myFailMsg = "The registration code is not valid."
                                    Exit Function
                                End If
                            Else
                                myFailMsg = "The registration code is not valid."
                                Exit Function
                            End If

                        End If

                        ' Reached after either the per-position rules pass or the trial check
                        ' succeeds; the trial path has already set these values, so setting them
                        ' again changes nothing.
                        oLicCheck = True
                        myFailMsg = ""

                    Else
                        ' Code length is not 24 after hyphen removal; no Exit Function is needed
                        ' because oLicCheck is still False at the Return.
                        myFailMsg = "The registration code is not valid."
                    End If
                Else
                    myFailMsg = "The registration code is not valid."
                End If
            Else
                ' A TimeInterval of zero or below, including a setting that is missing from the
                ' file, ends up here.
                myFailMsg = "The time interval is not set correctly."
            End If
        Else
            ' An empty CompName, meaning the setting is missing or has no text after its tilde,
            ' ends up here.
            myFailMsg = "Did not recognize the computer name."
        End If

        ' A False result from this Return always comes with myFailMsg set by one of the branches
        ' above.
        Return oLicCheck
    End Function

    ''' <summary>
    ''' The Boolean result is never assigned, so callers use the fields it fills instead. Lines that
    ''' match no known key, or lack the caret-and-tilde form, are skipped.
    ''' </summary>
    Public Function Load_PreSettings_File() As Boolean

        ' If the file is missing, nothing is read and the fields keep whatever values they already
        ' hold.
        If System.IO.File.Exists(Environment.SystemDirectory & "\H1T5_7\ENG\MainVars.lts7") = True Then
            Using sR As New System.IO.StreamReader(Environment.SystemDirectory & "\H1T5_7\ENG\MainVars.lts7")
            Dim sTmp As String = ""
            Dim iL As Integer = 0
            Dim svTmp As String = ""
            While Not sR.EndOfStream
                sTmp = sR.ReadLine()

                ' In Like, the caret is a literal character, so only lines that start with "^" and
                ' contain a "~" somewhere are looked at.
                If sTmp Like "^*~*" Then

                    ' Keys are matched by prefix, and a later matching line overwrites the value
                    ' from an earlier one.
                    If sTmp Like "^CompName*" Then
                        iL = InStr(sTmp, "~")
                        ' InStr is 1-based, so this keeps everything after the first tilde. For
                        ' "^TimeInterval~60000" the length is 19 and the tilde is at 14, leaving
                        ' Right(..., 5) = "60000".
                        svTmp = Strings.Right(sTmp, Len(sTmp) - iL)
                        myCompName = svTmp
                    ElseIf sTmp Like "^TimeInterval*" Then
                        iL = InStr(sTmp, "~")
                        svTmp = Strings.Right(sTmp, Len(sTmp) - iL)
                        ' A non-numeric value makes CLng throw, and nothing here catches it; Using
                        ' still closes the file.
                        myTimeInt = CLng(svTmp)
                    ElseIf sTmp Like "^RegCode*" Then
                        iL = InStr(sTmp, "~")
                        svTmp = Strings.Right(sTmp, Len(sTmp) - iL)
                        ' The code is stored exactly as written, hyphens included; Check_Vars
                        ' strips them later.
                        myRegCode = svTmp
                    End If

                End If
            End While
            End Using
        End If

    End Function

End Class
