Imports SolidWorks.Interop.swconst

''' <summary>The add-in as the host drives it: registration, loading, unloading and its menu commands.</summary>
Public Class AddinTests
    Inherits PartTest

    Const Caption As String = "ＣＡＤ便利ツール"
    Const TopMenu As String = "コレクションキットR"
    Const CkitKey As String = "Software\CKIT\" & MTimeCheck.PROGRAM_ID
    Const BravinorKey As String = "Software\BRAVINOR\" & MTimeCheck.PROGRAM_ID
    Private ReadOnly addin As New SwAddin()

    ''' <summary>
    ''' Both keys are removed before each test, so no value stored by an earlier test steers the
    ''' add-in. The False argument keeps a missing key from throwing.
    ''' </summary>
    Public Sub New()
        Registry.CurrentUser.DeleteSubKeyTree(CkitKey, False)
        Registry.CurrentUser.DeleteSubKeyTree(BravinorKey, False)
    End Sub

    Private Shared Function Ckit(name As String) As Object
        ' The CKIT key must already exist for this read, and a value never written gives Nothing.
        Return Registry.CurrentUser.OpenSubKey(CkitKey).GetValue(name)
    End Function

    ''' <summary>Stamps a CKIT value with the time the given seconds from now, as the add-in writes it.</summary>
    Private Shared Sub Stamp(name As String, seconds As Integer)
        ' The quoted slashes and colons keep the separators fixed whatever the culture, and HH
        ' gives a 24-hour clock. For example, seconds of -10 stamps the time ten seconds ago.
        Registry.CurrentUser.CreateSubKey(CkitKey).SetValue(name, Format(Now.AddSeconds(seconds), "yyyy'/'MM'/'dd HH':'mm':'ss"))
    End Sub

    <Fact>
    Public Sub Registration_WritesTheAddinAndStartupKeys_AndUnregistrationRemovesThem()
        Dim addinKey = "SOFTWARE\SolidWorks\Addins\{99de2c1c-0413-4eb3-8cbb-69c78a8daff7}"
        Dim startupKey = "Software\SolidWorks\AddInsStartup\{99de2c1c-0413-4eb3-8cbb-69c78a8daff7}"
        ' Answering gives the messages shown while the action runs, so an empty result means
        ' registration showed no message.
        Assert.Empty(Answering(Sub() SwAddin.RegisterFunction(GetType(SwAddin))))
        Assert.Equal("ZalvaTec", Registry.LocalMachine.OpenSubKey(addinKey).GetValue("Title"))
        Assert.Equal("ZalvaTec description", Registry.LocalMachine.OpenSubKey(addinKey).GetValue("Description"))
        ' GetValue(Nothing) reads the key's default value, which holds the start-up choice.
        Assert.Equal(1, Registry.CurrentUser.OpenSubKey(startupKey).GetValue(Nothing))

        Assert.Empty(Answering(Sub() SwAddin.UnregisterFunction(GetType(SwAddin))))
        Assert.Null(Registry.LocalMachine.OpenSubKey(addinKey))
        Assert.Null(Registry.CurrentUser.OpenSubKey(startupKey))
    End Sub

    <Fact>
    Public Sub Loading_WithASupportedRevision_RunsTheLicenceCheck_WhichRefusesHere()
        Assert.Empty(Answering(Sub() Assert.False(addin.ConnectToSW(App, 1))))
        ' The product value is written even though the check fails, and with no licence no menu
        ' item is added.
        Assert.Equal("Colection Kit", Ckit("02"))
        Assert.Equal(0, App.Frame.GetSubMenuCount(swDocumentTypes_e.swDocPART, TopMenu))
        ' A reload at once is a start-up within the window: refused before the library is called.
        Registry.CurrentUser.DeleteSubKeyTree(BravinorKey)
        Assert.False(addin.ConnectToSW(App, 1))
        ' The BRAVINOR key is absent afterwards, which shows that the second load never reached
        ' the library.
        Assert.Null(Registry.CurrentUser.OpenSubKey(BravinorKey))
    End Sub

    <Fact>
    Public Sub Loading_WithAnUnsupportedRevision_ShowsTheVersionMessage_ButNotAgainWithinTheWindow()
        ' Revision 34 gives the message naming SolidWorks2026, and value 99 records when that
        ' message was shown.
        Dim shown = Answering(Sub() Assert.False(addin.ConnectToSW(New SldWorks("34.0.0"), 1)))
        Assert.Equal({Caption & ": 現在、使用中のツールはSolidWorks2025対応版です。" & vbCr & vbCr & "SolidWorks2026は、未対応バージョンのため、組込を中止します。"}, shown)
        Assert.InRange(Now - CDate(Ckit("99")), TimeSpan.Zero, TimeSpan.FromSeconds(5))

        ' Ten seconds after the last message is inside the window, so a second unsupported load
        ' shows nothing.
        Stamp("99", -10)
        Assert.Empty(Answering(Sub() Assert.False(addin.ConnectToSW(New SldWorks("30.0.0"), 1))))

        ' Sixty seconds ago is outside the window, so the message shows again. Revision 30 gets
        ' the wording without a year, and no licence value is written because the version check
        ' refuses first.
        Stamp("99", -60)
        shown = Answering(Sub() Assert.False(addin.ConnectToSW(New SldWorks("30.0.0"), 1)))
        Assert.Equal({Caption & ": 現在、使用中のツールはSolidWorks2025対応版です。" & vbCr & vbCr & "未対応バージョンのため、組込を中止します。"}, shown)
        Assert.Null(Ckit("02"))
    End Sub

    <Fact>
    Public Sub Unloading_RemovesThePartMenuItem()
        ' Even with the licence check failing, ConnectToSW hands over its callback object and
        ' makes the top menu.
        addin.ConnectToSW(App, 1)
        ' Added as ConnectToSW does after a passed licence check.
        App.AddMenuItem4(swDocumentTypes_e.swDocPART, 1, SwAddin.TOOLNAME & "@" & TopMenu, 0, "DisassembleConfig", "", SwAddin.TOOLNAME, "")
        Assert.True(addin.DisconnectFromSW())
        Assert.Equal(0, App.Frame.GetSubMenuCount(swDocumentTypes_e.swDocPART, TopMenu))
    End Sub

    <Fact>
    Public Sub TakeApartCommand_RefusesWithoutALicence_AndOpensNoDialog()
        addin.ConnectToSW(App, 1)
        ' The command is run by name on the callback object, as a menu click would run it.
        Dim shown = Answering(Sub() CallByName(App.CallbackObject, "DisassembleConfig", CallType.Method))
        Assert.Equal({Caption & ": ライセンスの取得ができないため実行できません。"}, shown)
        ' No frmMainC form is open afterwards, so the refusal comes before any dialog is created.
        Assert.Empty(Application.OpenForms.OfType(Of frmMainC)())
    End Sub

    <Fact>
    Public Sub LicenceMenuCommands_TellTheUser_WhenTheLibraryIsAbsent()
        addin.ConnectToSW(App, 1)
        ' Both commands answer with a message rather than throwing when the licence library is
        ' absent.
        Assert.Equal({Caption & ": ライセンスの残期間を表示できませんでした。"}, Answering(Sub() CallByName(App.CallbackObject, "PririmexLkcheck", CallType.Method)))
        Assert.Equal({Caption & ": ライセンスを返却できませんでした。"}, Answering(Sub() CallByName(App.CallbackObject, "PririmexLHenkyaku", CallType.Method)))
    End Sub

    ''' <summary>
    ''' Whether the library was called shows in the BRAVINOR key, which is made just before it.
    ''' </summary>
    <Fact>
    Public Sub LicCheck_WritesItsValues_AndAtStartUpRefusesAtOnceWithinTheWindowAfterAFailure()
        ' A run outside start-up writes the product name in 02 and the current time in 03, and it
        ' sets SupressCountDownMessage to 1.
        Assert.False(LicCheck(False))
        Assert.Equal("Colection Kit", Ckit("02"))
        Assert.InRange(Now - CDate(Ckit("03")), TimeSpan.Zero, TimeSpan.FromSeconds(5))
        Assert.Equal("1", Registry.CurrentUser.OpenSubKey(BravinorKey).GetValue("SupressCountDownMessage"))

        ' The helper resets BRAVINOR, sets the previous 02 value and stamps 01 lastCall seconds
        ' ago. It then returns whether LicCheck reached the library.
        Dim libraryCalled = Function(isBootSequence As Boolean, lastCall As Integer, previous As String)
                                Registry.CurrentUser.DeleteSubKeyTree(BravinorKey, False)
                                Registry.CurrentUser.CreateSubKey(CkitKey).SetValue("02", previous)
                                Stamp("01", lastCall)
                                Assert.False(LicCheck(isBootSequence))
                                Assert.Equal("Colection Kit", Ckit("02"))
                                Assert.InRange(Now - CDate(Ckit("01")), TimeSpan.Zero, TimeSpan.FromSeconds(5))
                                Return Registry.CurrentUser.OpenSubKey(BravinorKey) IsNot Nothing
                            End Function
        ' Only a start-up ten seconds after the last call with the same 02 value is refused at
        ' once. A run outside start-up, a call sixty seconds ago, or a different previous name
        ' each reach the library.
        Assert.False(libraryCalled(True, -10, "Colection Kit"))
        Assert.True(libraryCalled(False, -10, "Colection Kit"))
        Assert.True(libraryCalled(True, -60, "Colection Kit"))
        Assert.True(libraryCalled(True, -10, "Collection Kit"))

        ' An existing SupressCountDownMessage of 0 is kept rather than set to 1.
        Registry.CurrentUser.CreateSubKey(BravinorKey).SetValue("SupressCountDownMessage", "0")
        LicCheck(False)
        Assert.Equal("0", Registry.CurrentUser.OpenSubKey(BravinorKey).GetValue("SupressCountDownMessage"))
    End Sub
End Class
