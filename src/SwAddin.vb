' Implements the SolidWorks add-in entry points. The COM register and unregister functions create
' and delete a machine-wide add-in key and a per-user startup key named by the class GUID, filled
' from the SwAddinAttribute values. ConnectToSW stores the application in iSwApp and in the
' module-level swApplication, refuses to load on an unsupported revision or a failed licence, and
' otherwise adds menu items. Their callback names resolve to DisassembleConfig, PririmexLHenkyaku
' and PririmexLkcheck on this instance. DisassembleConfig checks the licence and the active
' document again before opening the main form.
Option Explicit On
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System
Imports System.Drawing
Imports System.Windows


Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished
Imports SolidWorksTools
Imports SolidWorksTools.File


<Guid("99DE2C1C-0413-4EB3-8CBB-69C78A8DAFF7"),
ComVisible(True),
SwAddinAttribute(
Description:="ZalvaTec description",
Title:="ZalvaTec",
LoadAtStartup:=True
)>
Public Class SwAddin
    Implements SolidWorks.Interop.swpublished.SwAddin

    ReadOnly Property SwApp() As SldWorks
        Get
            Return iSwApp
        End Get
    End Property
    Public Const TOOLNAME As String = "コンフィギュレーション分解ツール"
    Private WithEvents iSwApp As SldWorks
    Private addinID As Integer


#Region " SolidWorks Registration"
    ''' <summary>
    ''' If the class lacks the attribute, SWattr stays Nothing and its first use throws the
    ''' NullReferenceException handled below.
    ''' </summary>
    <ComRegisterFunctionAttribute()>
    Public Shared Sub RegisterFunction(ByVal t As Type)
        #Region " Get Custom Attribute: SwAddinAttribute"
        Dim SWattr As SwAddinAttribute = Nothing
        Dim Attributes() As System.Attribute = System.Attribute.GetCustomAttributes(GetType(SwAddin), GetType(SwAddinAttribute))

        If (Attributes.Length > 0) Then
            SWattr = CType(Attributes(0), SwAddinAttribute)
        End If

        #End Region

        Try
            Dim addinkey As Microsoft.Win32.RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\SolidWorks\Addins\{" + t.GUID.ToString() + "}")
            addinkey.SetValue(Nothing, 0)
            addinkey.SetValue("Description", SWattr.Description)
            addinkey.SetValue("Title", SWattr.Title)

            Dim addinkey1 As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey("Software\SolidWorks\AddInsStartup\{" + t.GUID.ToString() + "}")
            ' LoadAtStartup is stored as a DWORD default value in the per-user startup key.
            addinkey1.SetValue(Nothing, SWattr.LoadAtStartup, RegistryValueKind.DWord)
        Catch nele As NullReferenceException
            Console.WriteLine("There was a problem registering this dll: SWattr is null.\n " + nele.Message)
            System.Windows.Forms.MessageBox.Show("There was a problem registering this dll: SWattr is null.\n" + nele.Message)
        Catch e As Exception
            Console.WriteLine("There was a problem registering this dll: " + e.Message)
            System.Windows.Forms.MessageBox.Show("There was a problem registering this dll: " + e.Message)
        End Try

    End Sub

    <ComUnregisterFunctionAttribute()>
    Public Shared Sub UnregisterFunction(ByVal t As Type)
        Try
            Dim addinkey As Microsoft.Win32.RegistryKey = Registry.LocalMachine
            Dim addinkey1 As Microsoft.Win32.RegistryKey = Registry.CurrentUser
            Dim keyname As String = "SOFTWARE\SolidWorks\Addins\{" + t.GUID.ToString() + "}"
            ' DeleteSubKey throws when the key is missing; the general handler then reports it,
            ' and the startup key is not deleted.
            addinkey.DeleteSubKey(keyname)

            keyname = "Software\SolidWorks\AddInsStartup\{" + t.GUID.ToString() + "}"
            addinkey1.DeleteSubKey(keyname)
        Catch nele As NullReferenceException
            Console.WriteLine("There was a problem unregistering this dll: SWattr is null.\n " + nele.Message)
            System.Windows.Forms.MessageBox.Show("There was a problem unregistering this dll: SWattr is null.\n" + nele.Message)
        Catch e As Exception
            Console.WriteLine("There was a problem unregistering this dll: " + e.Message)
            System.Windows.Forms.MessageBox.Show("There was a problem unregistering this dll: " + e.Message)
        End Try

    End Sub

#End Region

    Public Function ConnectToSW(ByVal ThisSW As Object, ByVal Cookie As Integer) As Boolean Implements SolidWorks.Interop.swpublished.SwAddin.ConnectToSW
        iSwApp = CType(ThisSW, SldWorks)
        swApplication = CType(ThisSW, SldWorks)

        addinID = Cookie
        Dim StartTime As Date = MTimeCheck.DefautDate

        ' Registers this instance as the callback target, so the method names passed to
        ' AddMenuItem3 and AddMenuItem4 are invoked on it.
        iSwApp.SetAddinCallbackInfo(0, Me, addinID)


        Dim RevisionNo As Double
        ' Val reads the first two characters of the revision string as a number, e.g. a revision
        ' starting "32" gives 32, inside the accepted 31 to 33 range.
        RevisionNo = Val(Left(iSwApp.RevisionNumber, 2))
        If RevisionNo < 31 Or RevisionNo > 33 Then
            Dim regKey As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey("Software\CKIT\" & MTimeCheck.PROGRAM_ID, True)
            If Not regKey Is Nothing Then
                ' Value 99 holds when the unsupported-version message was last shown; when it is
                ' missing the default is now, so the elapsed time is about 0, below the 0.5-second
                ' floor, and the message is shown.
                StartTime = CStr(regKey.GetValue("99", Microsoft.VisualBasic.Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss")))
                Dim work As TimeSpan = CDate(Microsoft.VisualBasic.Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss")) - StartTime
                ' A message shown between 0.5 and TRIAL_DURATION seconds ago makes this load fail
                ' quietly instead of warning again.
                If work.TotalSeconds >= 0.5 And work.TotalSeconds <= MTimeCheck.TRIAL_DURATION Then _
                    Return False
            End If

            Dim sw2026Message As String
            sw2026Message = "現在、使用中のツールはSolidWorks2025対応版です。" & ControlChars.Cr & ControlChars.Cr

            ' Revision 34 gets a message naming SolidWorks2026; any other unsupported revision
            ' gets the generic text.
            If RevisionNo = 34 Then
                sw2026Message = sw2026Message & "SolidWorks2026は、未対応バージョンのため、組込を中止します。"
            Else
                sw2026Message = sw2026Message & "未対応バージョンのため、組込を中止します。"
            End If

            MsgBox(sw2026Message, vbExclamation + vbOKOnly, "ＣＡＤ便利ツール")

            ' Records the warning time, creating the key when no licence state exists yet.
            If Not regKey Is Nothing Then
                regKey.SetValue("99", Microsoft.VisualBasic.Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
            Else
                Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\CKIT\" & MTimeCheck.PROGRAM_ID).SetValue( _
                                            "99", Microsoft.VisualBasic.Format(My.Computer.Clock.LocalTime, "yyyy'/'MM'/'dd HH':'mm':'ss"))
            End If
            ' Returning False tells SolidWorks the add-in did not connect, so no menus are added.
            Return False
        ElseIf Not LicCheck(True) Then
            Return False
        Else
            ' The tool's own item goes on the part menu under the shared top-level menu and runs
            ' DisassembleConfig.
            iSwApp.AddMenuItem4(swDocumentTypes_e.swDocPART, addinID, "コンフィギュレーション分解ツール@コレクションキットR", 0, "DisassembleConfig", "", TOOLNAME, "")
            g_AddinMenuSW = 1
            ' The top-level menu can be shared with other tools; if one already added the
            ' licence-return item, this add-in skips adding its shared items again.
            Dim ih As Integer = iSwApp.Frame.GetSubMenuCount(swDocumentTypes_e.swDocNONE, "コレクションキットR")   '最上位メニュー数をチェック
            If ih > 0 Then
                Dim vmenu As Object = iSwApp.Frame.GetSubMenus(swDocumentTypes_e.swDocNONE, "コレクションキットR")
                For i = 0 To ih - 1
                    '「ライセンス返却」メニューがある場合はSWメニューの組み込みは、キャンセル
                    If vmenu(i) = "ライセンス返却" Then
                        g_AddinMenuSW = 0
                        Exit For
                    End If
                Next
            End If
            If g_AddinMenuSW = 1 Then
                iSwApp.AddMenuItem3(swDocumentTypes_e.swDocNONE, addinID, "@コレクションキットR", -1, "", "", "コレクションキットR", "")
                ' Both callbacks forward to the module routines Henkyaku and Lkcheck.
                iSwApp.AddMenuItem3(swDocumentTypes_e.swDocNONE, addinID, "ライセンス返却@コレクションキットR", -1, "PririmexLHenkyaku", "", "コレクションキットR", "")
                iSwApp.AddMenuItem3(swDocumentTypes_e.swDocNONE, addinID, "残期間表示@コレクションキットR", -1, "PririmexLkcheck", "", "コレクションキットR", "")
            End If
        End If

        Return True
    End Function

    Public Function DisconnectFromSW() As Boolean Implements SolidWorks.Interop.swpublished.SwAddin.DisconnectFromSW
        ' Only the part menu item is removed; the shared top-level items stay.
        iSwApp.RemoveMenu(swDocumentTypes_e.swDocPART, TOOLNAME & "@コレクションキットR", "")


        Return True
    End Function
    Sub DisassembleConfig()
        Try
            ' False skips the boot shortcut, so the library is consulted on each run of the
            ' command.
            If Not LicCheck(False) Then
                Call MsgBox("ライセンスの取得ができないため実行できません。", vbExclamation + vbOKOnly, "ＣＡＤ便利ツール")
                Exit Sub
            End If

            ' An unsaved document has an empty path; a missing active document throws and ends in
            ' the Catch below.
            If iSwApp.ActiveDoc.GetPathName = "" Then
                Call MsgBox("ファイルを保存してから実行してください", vbCritical + vbOKOnly, TOOLNAME)
                Exit Sub
            End If

            Dim po As ModelDoc2 = swApplication.ActiveDoc
            ' Documents with a design table are refused before the form opens.
            If po.Extension.HasDesignTable Then
                MsgBox("設計テーブルがあるファイルは対象外のため処理できません。", vbExclamation + vbOKOnly, TOOLNAME)
                Exit Sub
            End If

            frmMainC.DefInstance.ShowDialog()

        Catch ex As Exception
            MsgBox(ex.Message, vbCritical + vbOKOnly, TOOLNAME)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Callback names given to AddMenuItem3 in ConnectToSW.
    ''' </summary>
    Sub PririmexLkcheck()
        Lkcheck()
    End Sub
    Sub PririmexLHenkyaku()
        Henkyaku()
    End Sub

End Class
