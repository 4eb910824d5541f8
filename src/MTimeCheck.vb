' Gates the add-in on a licence library and keeps per-user state under a registry key named after
' PROGRAM_ID: value 01 holds the time of the latest LicCheck call, 02 holds "Collection Kit" after
' a pass or "Colection Kit" after a failure, and 03 holds when the countdown dialog was last
' shown. LicCheck reads that state, initialises the library, checks the licence and shows the
' countdown at most once per calendar day. Lkcheck and Henkyaku are menu actions that call the
' library directly and report a failure in a message box.
Imports System.Runtime.InteropServices
Module MTimeCheck
    Public Const PROGRAM_ID As String = "BTKIT0010100SWCK2010"
    Public Const FLAG_TRIAL As String = "0"
    Public Const SW_TERGET_VERSION As String = "SW2023/SW2024/SW2025"
    ''' <summary>
    ''' Sent to the library as the usage-days argument, but also compared, after conversion to a
    ''' number, with elapsed seconds in LicCheck and ConnectToSW.
    ''' </summary>
    Public Const TRIAL_DURATION As String = "30"

    ''' <summary>
    ''' Fallback for missing registry times, so a first run counts as long overdue for the
    ''' countdown.
    ''' </summary>
    Public ReadOnly DefautDate As Date = "2010/03/01"

    Private Declare Function sShowCountDownDialog Lib "btm64si.dll" _
    (ByVal szProgramID As String, ByVal sMode As String) As Boolean

    Private Declare Function swRegularLicenseCheck2 Lib "btm64si.dll" _
    (ByVal szProgramID As String) As Boolean

    Private Declare Function sEnviromentInitialize Lib "btm64si.dll" _
    (ByVal szProgramID As String, ByVal szTrialOnly As String, ByVal szTarget As String, ByVal szUseDay As String) As Boolean

    Private Declare Function sReturnLicense Lib "btm64si.dll" _
    (ByVal szProgramID As String) As Boolean

    ''' <summary>
    ''' Returns True only when the library initialises and the licence check passes; when the
    ''' countdown is due, the dialog's result is returned instead. isBootSequence enables a shortcut
    ''' that fails at once after a recent failure.
    ''' </summary>
    Public Function LicCheck(ByVal isBootSequence As Boolean) As Boolean
        Try
            Dim sflav As String
            Dim saveDate As String
            Dim regKey As Microsoft.Win32.RegistryKey = _
            Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\CKIT\" & PROGRAM_ID, True)
            ' First run: all three values are seeded with now, while saveDate takes the fallback
            ' so the countdown is shown today.
            If regKey Is Nothing Then
                regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\CKIT\" & PROGRAM_ID)
                regKey.SetValue("01", Microsoft.VisualBasic.Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
                regKey.SetValue("02", "Collection Kit")
                regKey.SetValue("03", Microsoft.VisualBasic.Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
                saveDate = DefautDate
            Else
                Dim sval As String = regKey.GetValue("01", DefautDate)
                sflav = regKey.GetValue("02", "Colection Kit")
                saveDate = regKey.GetValue("03", DefautDate)

                Dim saveca As Date = sval
                Dim work As TimeSpan = CDate(Microsoft.VisualBasic.Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss")) - saveca

                ' Start-up only: if the last call ended in failure and happened 0 to
                ' TRIAL_DURATION seconds ago, fail again without calling the library. Finally
                ' rewrites 01 on each call, so a failure followed 12 seconds later by another boot
                ' check returns False straight away.
                If isBootSequence AndAlso sflav = "Colection Kit" AndAlso work.TotalSeconds >= 0 And work.TotalSeconds <= TRIAL_DURATION Then
                    Return False
                End If
            End If

            ' The suppression flag is written only when this key does not exist yet, so a value
            ' already stored there is left alone.
            If Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\BRAVINOR\" & PROGRAM_ID, True) Is Nothing Then
                Dim btkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\BRAVINOR\" & PROGRAM_ID)
                btkey.SetValue("SupressCountDownMessage", "1")
            End If

            ' Each failure from here on stores the failure marker in 02, which the boot shortcut
            ' reads on the next call.
            If sEnviromentInitialize(PROGRAM_ID, FLAG_TRIAL, SW_TERGET_VERSION, TRIAL_DURATION) = False Then
                regKey.SetValue("02", "Colection Kit")
                Return False
            End If

            If swRegularLicenseCheck2(PROGRAM_ID) = False Then
                regKey.SetValue("02", "Colection Kit")
                Return False
            End If

            My.Computer.FileSystem.CreateDirectory("c:\Pririmex_SWUtility")

            regKey.SetValue("02", "Collection Kit")

            ' The countdown is shown at most once per calendar day; otherwise the licence result
            ' alone is returned.
            If Not NeedShowCountDown(saveDate) Then Return True

            ' 03 is written before the dialog, so a dialog that returns False still counts as
            ' shown for today.
            regKey.SetValue("03", Microsoft.VisualBasic.Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))

            Return sShowCountDownDialog(PROGRAM_ID, FLAG_TRIAL)

        Catch
            ' regKey is scoped to the Try block, so the key is opened again here; it is Nothing if
            ' it was never created.
            Dim regKey As Microsoft.Win32.RegistryKey = _
            Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\CKIT\" & PROGRAM_ID, True)
            If Not regKey Is Nothing Then
                regKey.SetValue("02", "Colection Kit")
            End If
            Return False
        Finally
            ' Runs after every return, including the early ones, so 01 records the time of the
            ' latest call.
            Dim regKeyEnd As Microsoft.Win32.RegistryKey = _
            Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\CKIT\" & PROGRAM_ID, True)
            If Not regKeyEnd Is Nothing Then
                regKeyEnd.SetValue("01", Microsoft.VisualBasic.Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
            End If
        End Try
    End Function
    ''' <summary>
    ''' 残期間表示: shows the library's countdown dialog, and a message when the library fails.
    ''' </summary>
    Public Sub Lkcheck()
        Try
            ' A library exception is swallowed so that it ends in the same message as a False
            ' result.
            If sShowCountDownDialog(PROGRAM_ID, FLAG_TRIAL) Then Exit Sub
        Catch
        End Try
        MsgBox("ライセンスの残期間を表示できませんでした。", vbExclamation + vbOKOnly, "ＣＡＤ便利ツール")
    End Sub

    ''' <summary>
    ''' ライセンス返却: returns the licence through the library, and shows a message when it fails.
    ''' </summary>
    Public Sub Henkyaku()
        Try
            If sReturnLicense(PROGRAM_ID) Then Exit Sub
        Catch
        End Try
        MsgBox("ライセンスを返却できませんでした。", vbExclamation + vbOKOnly, "ＣＡＤ便利ツール")
    End Sub
    Private Function NeedShowCountDown(ByVal lastCheckdate As Date) As Boolean
        ' Now, cut to whole seconds, minus midnight of the last display day: a display yesterday
        ' at 23:00 checked today at 08:00 gives 32 hours, Days 1, so True; any time earlier today
        ' gives Days 0.
        Dim cnt As TimeSpan = CDate(Microsoft.VisualBasic.Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss")) - lastCheckdate.Date
        Return cnt.Days > 0
    End Function
End Module
