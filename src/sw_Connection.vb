' Holds module-level state shared with the add-in class, whose ConnectToSW sets swApplication and
' g_AddinMenuSW, and declares the ANSI Win32 INI file functions. InitializeDataGridViewConfigData
' fills a grid with the active part's or assembly's configurations, indents derived ones by the
' depth NestLevel finds, and then locks the model. TypeTranslation maps custom property type codes
' to display labels.
Option Explicit On

Imports System.Drawing
Imports System.Drawing.Color
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports SolidWorks.Interop.sldworks ' SolidWorksの型を利用する場合に必要
Imports SolidWorks.Interop.swpublished
Imports SolidWorks.Interop.swconst

Module sw_Connection

#Region "Win32APIを使用するため"
    ''' <summary>
    ''' lpReturnedString must be a preallocated buffer of at least nSize characters; the return
    ''' value is the count of characters copied.
    ''' </summary>
    Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" ( _
            ByVal lpAppName As String, _
            ByVal lpKeyName As String, _
            ByVal lpDefault As String, _
            ByVal lpReturnedString As String, _
            ByVal nSize As Integer, _
            ByVal inifilename As String) _
            As Integer

    Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" ( _
            ByVal lpApplicationName As String, _
            ByVal lpKeyName As String, _
            ByVal lpString As String, _
            ByVal lpFileName As String) _
            As Integer
#End Region

    Public swActiveDoc As ModelDoc2
    Public I_UWSW As Integer '2段折り対応
    Public swApplication As SldWorks
    ''' <summary>
    ''' 1 while the shared top menu is this add-in's to add, 0 when another tool already put
    ''' "ライセンス返却" there.
    ''' </summary>
    Public g_AddinMenuSW As Integer


    Public Function Start(ByRef ModelObj As ModelDoc2, ByRef swSelMgr As SelectionMgr) As Boolean
        ModelObj = swApplication.ActiveDoc
    End Function

    ''' <summary>
    ''' フォームにデータ設定
    ''' </summary>
    ''' <param name="dataGridView"></param>
    ''' <remarks></remarks>
    Public Sub InitializeDataGridViewConfigData(ByRef dataGridView As DataGridView)
        ' Makes the SolidWorks window visible before the active document is read.
        swApplication.Visible = True
        Dim swModel As ModelDoc2 = swApplication.ActiveDoc
        Dim fName As String = swModel.GetTitle
        ' Only parts and assemblies continue; other document types show a message and leave the
        ' grid empty.
        Select Case swModel.GetType
            Case swDocumentTypes_e.swDocPART
                Replace(fName, ".sldprt", "")
                Replace(fName, ".SLDPRT", "")
                Replace(fName, ".Sldprt", "")
            Case swDocumentTypes_e.swDocASSEMBLY
                Replace(fName, ".sldasm", "")
                Replace(fName, ".SLDASM", "")
                Replace(fName, ".Sldasm", "")
            Case Else
                MsgBox("コンフィギュレーション分解ツールは使えません", MsgBoxStyle.OkOnly, "コンフィギュレーション分解ツール")
                Exit Sub
        End Select

        Dim allConfNames = swModel.GetConfigurationNames()
        Dim cc = swModel.GetConfigurationCount()

        ' One row per configuration name, in the order the model returns them.
        For Each confName As String In allConfNames
            Dim config As Configuration = swModel.GetConfigurationByName(confName)
            ' 各コンフィグレーションの深さ(階層の深さ)を把握する
            Dim level As Integer = NestLevel(config)
            ' Four spaces per level, e.g. a configuration two levels below a top-level one gets 8
            ' spaces.
            Dim indent = StrDup(4 * level, " "c)
            ' Columns: an unchecked box, the name indented only for derived configurations, and
            ' the unindented name.
            dataGridView.Rows.Add(New Object() {False, If(config.IsDerived, indent & confName, confName), confName})
        Next
        ' The model is locked only after every row has been added.
        swModel.Lock()
    End Sub

    ''' <summary>
    ''' 親をたどった階層の深さ。名前の並びが親より先でも求まる
    ''' </summary>
    Private Function NestLevel(config As Configuration) As Integer
        ' Recurses up the parent chain: a top-level configuration gives 0, its child 1, a
        ' grandchild 2.
        Return If(config.GetParent Is Nothing, 0, NestLevel(config.GetParent) + 1)
    End Function

#Region "タイプ変換"
    ''' <summary>
    ''' Codes other than the four listed types return the empty string set first; lngType is only
    ''' read.
    ''' </summary>
    Public Function TypeTranslation(ByRef lngType As Integer) As String 'カスタムプロパティのタイプを表示用テキストに変換
        TypeTranslation = ""
        Select Case lngType
            Case swCustomInfoType_e.swCustomInfoNumber
                TypeTranslation = "数字"
            Case swCustomInfoType_e.swCustomInfoText
                TypeTranslation = "ﾃｷｽﾄ"
            Case swCustomInfoType_e.swCustomInfoDate
                TypeTranslation = "日付"
            Case swCustomInfoType_e.swCustomInfoYesOrNo
                TypeTranslation = "有無"
        End Select
    End Function
#End Region
End Module
