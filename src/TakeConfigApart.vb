' Splits one SolidWorks configuration out of the active part or assembly into its own file.
' FileCopy_Renamed saves a copy of the active document into the export directory and stores that
' path in strFilePath. DeleteConfig then opens that copy in the requested configuration, keeps
' only a fresh copy of it and renames it. AddToUserProperty moves flagged configuration properties
' to the document level, then saves and closes. DeleteConfig depends on FileCopy_Renamed having
' run first, because it opens whatever path strFilePath holds.
Imports Microsoft.VisualBasic.FileIO
Imports System.IO
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Module TakeConfigApart

    ''' <summary>
    ''' FileCopy_Renamed writes this field and DeleteConfig reads it, so the two calls must happen
    ''' in that order.
    ''' </summary>
    Dim strFilePath As String        '保存するときファイルパス名
    Dim lngErrors As Integer         '戻りエラー
    Dim lngWarnings As Integer       '戻りワーニング

    Public Sub FileCopy_Renamed(ByVal StrFilename As String)

        Dim swModel As ModelDoc2

        swModel = swApplication.ActiveDoc

        Dim StrRTIPartName As String

        StrRTIPartName = swModel.GetTitle

        Select Case swModel.GetType
            Case = swDocumentTypes_e.swDocPART
                StrRTIPartName = Replace(StrRTIPartName, ".sldprt", "")
                StrRTIPartName = Replace(StrRTIPartName, ".SLDPRT", "")
            Case = swDocumentTypes_e.swDocASSEMBLY
                StrRTIPartName = Replace(StrRTIPartName, ".sldasm", "")
                StrRTIPartName = Replace(StrRTIPartName, ".SLDASM", "")
            ' Documents that are neither parts nor assemblies, such as drawings, get the message
            ' and return before anything is saved, so strFilePath keeps its previous value.
            Case Else
                MsgBox("コンフィギュレーション分解ツールは使えません", MsgBoxStyle.OkOnly, "コンフィギュレーション分解ツール")
                Exit Sub
        End Select

        '保存するときはパス付き文字列にする
        strFilePath = IO.Path.Combine(frmMainC.DefInstance.textBoxExportDirectory.Text, StrFilename & ".sldprt")

        '新規作成
        swModel.SaveAs4(strFilePath, swSaveAsVersion_e.swSaveAsCurrentVersion, swSaveAsOptions_e.swSaveAsOptions_Copy, lngErrors, lngWarnings)

    End Sub

    Public Sub DeleteConfig(ByRef StrFilename As String, ByVal strConfigName As String)

        Dim swModel As ModelDoc2
        Dim swConfig As Configuration
        Dim swConfigMgr As ConfigurationManager
        Dim varNames As Object
        Dim intIdx As Integer
        Dim newConfig As String
        Dim strConfigcmt As String   'コンフィギュレーションコメント
        Dim strConfigDesc As String 'コンフィギュレーション記述

        swApplication.Visible = True

        ' Picks the document type from the extension, compared in upper case. The file opens
        ' directly in strConfigName so that configuration can be read below.
        If Right(UCase(strFilePath), 7) = ".SLDPRT" Then
            swModel = swApplication.OpenDoc6(strFilePath, swDocumentTypes_e.swDocPART, swOpenDocOptions_e.swOpenDocOptions_Silent, strConfigName, lngErrors, lngWarnings)
        Else
            swModel = swApplication.OpenDoc6(strFilePath, swDocumentTypes_e.swDocASSEMBLY, swOpenDocOptions_e.swOpenDocOptions_Silent, strConfigName, lngErrors, lngWarnings)
        End If

        'コンフィグレーションの説明とコメントを取得する
        swConfig = swModel.GetConfigurationByName(strConfigName)

        swModel.Extension.SelectByID2(strConfigName, "CONFIGURATIONS", 0, 0, 0, False, 0, Nothing, Nothing)
        swModel.Extension.SelectByID2(strConfigName, "CONFIGURATIONS", 0, 0, 0, True, 0, Nothing, Nothing)


        ' Get the comment and the description
        strConfigcmt = swConfig.Comment
        strConfigDesc = swConfig.Description

        'Add new configuration
        swConfigMgr = swModel.ConfigurationManager
        ' The new name comes from the current time, so it is unlikely to clash with a
        ' configuration that already exists.
        newConfig = Format(Now, "yyyymmddhhmmss")
        ' The new configuration copies the source comment and description, so both survive once
        ' the original is deleted below.
        swConfig = swConfigMgr.AddConfiguration(newConfig, strConfigcmt, "", 0, "", strConfigDesc)
        swModel.Extension.SelectByID2(newConfig, "CONFIGURATIONS", 0, 0, 0, False, 0, Nothing, Nothing)

        'delete all configuration
        varNames = swModel.GetConfigurationNames
        ' varNames is a snapshot taken before any deletion, so removing entries inside the loop
        ' does not shift the indexes. Every name except the new configuration is deleted, and
        ' afterwards that single survivor is renamed to StrFilename.
        For intIdx = 0 To UBound(varNames)
            If varNames(intIdx) <> swConfig.Name Then
                swModel.DeleteConfiguration(varNames(intIdx))
            End If
        Next intIdx

        'change the config name
        swConfig.Name = StrFilename

    End Sub


    Public Sub AddToUserProperty(ByRef StrFilename As String, strConfigName As String, ByVal configProperties As List(Of ConfigurationProperty), ByVal shouldOverwrite As Boolean)

        Dim swModel As ModelDoc2
        Dim swConfig As Configuration
        Dim swCfgMgr As CustomPropertyManager   'コンフィグレーションカスタムプロパティマネージャ
        Dim swCusMgr As CustomPropertyManager   '標準カスタムプロパティマネージャ

        swModel = swApplication.ActiveDoc

        '拡張子削除
        Dim intPeriod As Integer
        ' InStrRev gives the position of the last dot, or 0 when there is none. For "A-01.sldprt"
        ' it gives 5, so the fallback lookup uses "A-01".
        intPeriod = InStrRev(StrFilename, ".")

        swConfig = swModel.GetConfigurationByName(StrFilename)
        If (swConfig Is Nothing) And (intPeriod <> 0) Then
            swConfig = swModel.GetConfigurationByName(Left(StrFilename, intPeriod - 1))
        End If

        'カスタムプロパティマネージャの設定
        swCusMgr = swModel.Extension.CustomPropertyManager("")     '標準プロパティマネージャ
        swCfgMgr = swConfig.CustomPropertyManager      'コンフィグレーションカスタムプロパティマネージャ

        For Each configProperty In configProperties

            If Not configProperty.ShouldMoveToUserProperty Then
                Continue For
            End If

            ' When overwriting, any existing document-level value is replaced. Otherwise the
            ' property is added only if it is new.
            Dim addResult As swCustomInfoAddResult_e = swCusMgr.Add3(configProperty.FieldName, configProperty.Type, configProperty.Value, If(shouldOverwrite, swCustomPropertyAddOption_e.swCustomPropertyDeleteAndAdd, swCustomPropertyAddOption_e.swCustomPropertyOnlyIfNew))
            ' Without overwrite, the configuration copy is always deleted, even when Add3 kept an
            ' older document value. With overwrite, it is deleted only when Add3 reports that it
            ' added or changed the value.
            If (Not shouldOverwrite OrElse addResult = swCustomInfoAddResult_e.swCustomInfoAddResult_AddedOrChanged) Then
                swCfgMgr.Delete2(configProperty.FieldName)
            End If

        Next

        ' Saves silently in place, then closes the document by its window title.
        swModel.Save3(swSaveAsOptions_e.swSaveAsOptions_Silent, lngErrors, lngWarnings)
        swApplication.CloseDoc(swModel.GetTitle)

    End Sub


    Public Sub save2close(ByRef varMatrix As Object, ByRef node_key As Short)

        Dim swModel As ModelDoc2

        swApplication.Visible = True
        swModel = swApplication.ActiveDoc

        If swModel.GetType = swDocumentTypes_e.swDocPART Then
            ' varMatrix(1, 0, 0, 0) holds the base file name. The extension follows the document
            ' type, and the same base name is then passed to CloseDoc.
            swModel.SaveAs4(varMatrix(1, 0, 0, 0) & ".sldprt", swSaveAsVersion_e.swSaveAsCurrentVersion, swSaveAsOptions_e.swSaveAsOptions_Silent, lngErrors, lngWarnings)
        Else
            swModel.SaveAs4(varMatrix(1, 0, 0, 0) & ".sldasm", swSaveAsVersion_e.swSaveAsCurrentVersion, swSaveAsOptions_e.swSaveAsOptions_Silent, lngErrors, lngWarnings)
        End If

        swApplication.CloseDoc(varMatrix(1, 0, 0, 0))


    End Sub

    ''' <summary>
    ''' Maps the Japanese type labels to swCustomInfoType_e values. Any other label falls through,
    ''' and the function returns 0, the default Short.
    ''' </summary>
    Public Function TypeTrans(ByRef strType As String) As Short

        Select Case strType
            Case Is = "数字"
                Return swCustomInfoType_e.swCustomInfoNumber
            Case Is = "ﾃｷｽﾄ"
                Return swCustomInfoType_e.swCustomInfoText
            Case Is = "日付"
                Return swCustomInfoType_e.swCustomInfoDate
            Case Is = "有無"
                Return swCustomInfoType_e.swCustomInfoYesOrNo
        End Select

    End Function

End Module

Public Class ConfigurationProperty
    Public Sub New(shouldMoveToUserProperty As Boolean, fieldName As String, type As String, value As String)
        Me.ShouldMoveToUserProperty = shouldMoveToUserProperty
        _fieldName = fieldName
        _type = type
        _value = value
    End Sub

    ''' <summary>
    ''' Only items with this flag set are moved by AddToUserProperty. The other three values are
    ''' fixed when the object is constructed.
    ''' </summary>
    Public Property ShouldMoveToUserProperty As Boolean

    Private _fieldName As String
    Public ReadOnly Property FieldName As String
        Get
            Return _fieldName
        End Get
    End Property

    Private _type As String
    Public ReadOnly Property Type As String
        Get
            Return _type
        End Get
    End Property

    Private _value As String
    Public ReadOnly Property Value As String
        Get
            Return _value
        End Get
    End Property
End Class
