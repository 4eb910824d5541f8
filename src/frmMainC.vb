' Lists the configurations of the active SolidWorks part, caches each configuration's custom
' properties in ConfigPropertyDic, and writes ticked configurations out as separate .sldprt files.
' Load reads every configuration's properties from the model into the dictionary once, so it must
' run before the other handlers. After that, clicking a configuration row redraws the property
' grid from the dictionary. Ticking a property check box writes the flag back into the cached
' entries, for one configuration or for every configuration that has the same property name.
' Execute validates the folder and file names, asks about overwriting at most once, and passes
' each ticked configuration's file name, configuration name and cached list to the TakeConfigApart
' routines.
Imports System.IO
Imports System.ComponentModel
Imports SolidWorks.Interop.sldworks

Public Class frmMainC

    '追加定義  ～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～

    Dim bret2 As Boolean

    Private NextCell As Short 'For EventCode_TextBox
    Private pr_NodeCounter As Short
    Private varNameUpdate As Object
    Private varRoot As Object
    Private varNodeChanged() As Object
    ''' <summary>
    ''' VB array bounds are inclusive, so this holds 501 names, indices 0 to 500.
    ''' </summary>
    Public varNodeName(500) As String
    ''' <summary>
    ''' Upper bounds are inclusive, so constructing the form allocates 501×3×501×4 = 3,012,012
    ''' Object slots.
    ''' </summary>
    Dim varPropMatrix(500, 2, 500, 3) As Object

    '～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～

    Public ModelObj As ModelDoc2
    Public swSelMgr As SelectionMgr

    ''' <summary>
    ''' Keyed by the trimmed configuration name, with properties in the order the model reports
    ''' them. Load fills it, the two CellClick and CellValueChanged paths read and update it, and
    ''' Execute hands each entry on.
    ''' </summary>
    Public Property ConfigPropertyDic As Dictionary(Of String, List(Of ConfigurationProperty))
    Public Property rtgeg As ConfigurationProperty
    ''' <summary>
    ''' Load stores it trimmed, but a row click stores the raw cell text, so readers trim it before
    ''' using it as a dictionary key.
    ''' </summary>
    Public Property SelectedConfigName As String
    Dim txtLog_Output As String
    Dim txtLog_Update As String
    Dim txtLog_sendoff As String
    Dim txtLog_noCheck As String

    ''' <summary>
    ''' Reset at each Execute; unticked rows add to noCheck, overwritten files to Update, and other
    ''' written files to Output.
    ''' </summary>
    Dim intLog_noCheck As Short
    Dim intLog_Output As Short
    Dim intLog_Update As Short
    Dim intLog_sendoff As Short

    Dim boolAll As Boolean


    Private Shared mainForm As frmMainC
    ''' <summary>
    ''' Lazily creates a new form whenever none is held or the held one was disposed, so callers
    ''' always get a live instance.
    ''' </summary>
    Public Shared Property DefInstance As frmMainC
        Get
            If (mainForm Is Nothing OrElse mainForm.IsDisposed) Then
                m_InitializingDefInstance = True
                mainForm = New frmMainC()
                m_InitializingDefInstance = False
            End If
            Return mainForm
        End Get
        Set(value As frmMainC)
            mainForm = value
        End Set
    End Property
    Private Shared m_InitializingDefInstance As Boolean

    Private ReadOnly Property TopFileName As String
        Get
            ' Needs ModelObj set, which Load does; for "C:\work\Part1.SLDPRT" this gives
            ' "Part1.SLDPRT".
            Return Path.GetFileName(Me.ModelObj.GetPathName)
        End Get
    End Property

    Private ReadOnly Property TopFileNameWithoutExtension As String
        Get
            ' For the same path this gives "Part1", which Execute compares against the output
            ' names.
            Return Path.GetFileNameWithoutExtension(Me.ModelObj.GetPathName)
        End Get
    End Property


    ''' <summary>
    ''' フォームロード処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 2019.02.13 vs2017移行 
    ''' </history>
    Private Sub frmMainC_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        '追加定義 ～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～
        ModelObj = swApplication.ActiveDoc
        ConfigPropertyDic = New Dictionary(Of String, List(Of ConfigurationProperty))
        textBoxExportDirectory.Text = Path.GetDirectoryName(Me.ModelObj.GetPathName)
        dataGridViewConfigData.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dataGridViewConfigPropertyData.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        ' Both grids start empty, so the rows come only from InitializeDataGridViewConfigData and
        ' the property readers below.
        dataGridViewConfigData.Rows.Clear()
        dataGridViewConfigPropertyData.Rows.Clear()

        'デフォルトフォントの設定
        dataGridViewConfigData.DefaultCellStyle.Font = New Font("YU Gothic UI", 9.75)
        dataGridViewConfigData.ColumnHeadersDefaultCellStyle.Font = New Font("YU Gothic UI", 9.75)
        dataGridViewConfigPropertyData.DefaultCellStyle.Font = New Font("YU Gothic UI", 9.75)
        dataGridViewConfigPropertyData.ColumnHeadersDefaultCellStyle.Font = New Font("YU Gothic UI", 9.75)

        ' The loop below expects this call to have filled rows whose column 1 holds a
        ' configuration name.
        InitializeDataGridViewConfigData(dataGridViewConfigData)


        '～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～
        '全てのコンフィギュレーションのプロパティを読み込み
        If dataGridViewConfigData.RowCount >= 1 Then
            For Each configDataRow As DataGridViewRow In dataGridViewConfigData.Rows
                ' Each call clears and refills the property grid, so after the loop it shows the
                ' last configuration; the pool read that follows redraws it with row 0. Two rows
                ' with the same trimmed name would make Dictionary.Add throw.
                ReadConfigPropertiesFromModel(Trim(configDataRow.Cells(1).Value.ToString))
            Next
            '一番初めに検知されたコンフィギュレーションをデフォルトの選択肢とする
            dataGridViewConfigData.Rows(0).Selected = True
            'dataGridViewコンフィグデータをクリック
            ReadConfigPropertiesFromPool(Trim(dataGridViewConfigData.Rows(0).Cells(1).Value.ToString))
            ' Stored trimmed so it matches the dictionary keys used by CellValueChanged.
            SelectedConfigName = Trim(dataGridViewConfigData.Rows(0).Cells(1).Value.ToString)
        End If

    End Sub


    ''' <summary>
    ''' ファイルからコンフィギュレーションのプロパティを読み取る
    ''' </summary>
    ''' <param name="configName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 2020.02.25 追記
    ''' </history>
    Function ReadConfigPropertiesFromModel(ByVal configName As String) As Boolean

        '追加定義 ～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～
        Dim propManager = ModelObj.Extension.CustomPropertyManager(configName)
        '～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～


        Dim FieldName As Object
        Dim FieldCount As Integer
        ' Names come back as an Object array indexed alongside Count; with Count 0 the loop never
        ' runs, so FieldName is never indexed.
        FieldName = propManager.GetNames()
        '～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～～

        FieldCount = propManager.Count

        dataGridViewConfigPropertyData.Rows.Clear()
        Dim configPropList As New List(Of ConfigurationProperty)
        For i As Integer = 0 To FieldCount - 1
            Dim fieldType As Integer
            Dim FieldValue As String
            Dim ResolvedValue As String

            ' The type code is kept in the cache so the property can be recreated with the same
            ' type later.
            fieldType = ModelObj.GetCustomInfoType3(configName, FieldName(i))
            ' The raw, unresolved value text is what both the grid and the cache hold.
            FieldValue = ModelObj.GetCustomInfoValue(configName, FieldName(i))

            ResolvedValue = ModelObj.CustomInfo2(configName, FieldName(i))

            ' Column 0 is the user-editable check box, starting unticked to match
            ' ShouldMoveToUserProperty = False below.
            dataGridViewConfigPropertyData.Rows.Add(False, FieldName(i), FieldValue)


            configPropList.Add(New ConfigurationProperty(False, FieldName(i).ToString, fieldType, FieldValue))

        Next
        ' Add throws if this configuration was already cached, so each name is read from the model
        ' once. The function never assigns a result, so it returns False.
        ConfigPropertyDic.Add(configName, configPropList)
    End Function


    ''' <summary>
    ''' コンフィギュレーションプロパティをメモリー上のデータから読み取る
    ''' </summary>
    ''' <param name="configName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' 2020.02.25 追記
    ''' </history>
    Function ReadConfigPropertiesFromPool(ByVal configName As String) As Boolean

        dataGridViewConfigPropertyData.Rows.Clear()
        Dim configPropList As New List(Of ConfigurationProperty)
        ' On a hit TryGetValue replaces the new list with the cached one; on a miss the grid stays
        ' empty and False is returned.
        If ConfigPropertyDic.TryGetValue(configName, configPropList) Then
            For Each configProp In configPropList
                ' Rows are rebuilt from the cached flags, so ticks survive switching between
                ' configurations.
                dataGridViewConfigPropertyData.Rows.Add(configProp.ShouldMoveToUserProperty, configProp.FieldName, configProp.Value)
            Next
            Return True
        Else
            Return False
        End If


    End Function

    ''' <summary>
    ''' dataGridViewコンフィグデータのセルをクリックした時の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 2020.02.25 追記
    ''' </history>
    Private Sub dataGridViewConfigData_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dataGridViewConfigData.CellClick


        'ダイアログが表示されている時にクリックされた場合の防御(未選択行を-1とする)
        If e.RowIndex < 0 Then Exit Sub

        If dataGridViewConfigData.RowCount = 0 Then
            Exit Sub
        End If

        If e.RowIndex >= 0 Then

            ' Any column of the clicked row selects the configuration; the raw text is kept here,
            ' and only the lookup trims it.
            Dim clickedConfigName As String = dataGridViewConfigData.Rows(e.RowIndex).Cells(1).Value
            ReadConfigPropertiesFromPool(Trim(clickedConfigName))
            SelectedConfigName = clickedConfigName

        End If
    End Sub

    ''' <summary>
    ''' [...]から出力先を指定する処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 2020.02.25 追記
    ''' </history>
    Private Sub buttonRefference_Click(sender As Object, e As EventArgs) Handles buttonRefference.Click
        ' Any runtime error in this handler is ignored and execution moves on to the next
        ' statement.
        On Error Resume Next

        'ユーザーが選択したフォルダをダイアログに記憶させる（初期ダイアログ作成時）
        folderBrowserDialogExport.SelectedPath = textBoxExportDirectory.Text

        'ダイアログを表示する
        If folderBrowserDialogExport.ShowDialog() = DialogResult.OK Then
            'ダイアログで「OK」が選択された場合、テキストボックスに選択フォルダパスを代入
            If Strings.Right(folderBrowserDialogExport.SelectedPath, 2) = ":\" Then
                ' A root such as "C:\" ends in ":\" and is refused; "C:\out" ends in "ut" and is
                ' accepted.
                MsgBox("出力先をドライブ直下(例C:\等)に指定することはできません。", vbCritical, "コンフィギュレーション分解ツール")
            Else
                Me.textBoxExportDirectory.Text = folderBrowserDialogExport.SelectedPath
            End If

        End If

    End Sub


    Private Sub buttonExecute_Click(sender As Object, e As EventArgs) Handles buttonExecute.Click

        ' Set once the first existing output file has been asked about; bDialogResult_Overwite
        ' then holds that single answer for all later files.
        Dim bFrag_Overwite As Boolean

        txtLog_Output = ""
        txtLog_Update = ""
        txtLog_sendoff = ""
        txtLog_noCheck = ""
        intLog_noCheck = 0
        intLog_Output = 0
        intLog_Update = 0
        intLog_sendoff = 0



        'チェック判定
        If dataGridViewConfigData.Rows.Cast(Of DataGridViewRow).Count(Function(r) CBool(r.Cells(0).Value)) < 1 Then
            ' Reached when no column-0 cell is ticked; CBool of an unset (Nothing) cell is False,
            ' so untouched rows count as unticked.
            MsgBox("チェックが付いていません", vbOKOnly, "コンフィギュレーション分解ツール")
            Exit Sub
        End If

        '2020.09.17 出力先フォルダ記憶したものの引き継ぎができていない 全数エラーリターン

        If Trim(textBoxExportDirectory.Text) = "" Then
            MsgBox("出力フォルダが指定されていません。" & vbCr & vbCr & "実行処理を中止します。", vbExclamation, "コンフィギュレーション分解ツール")
            Exit Sub
        End If

        ' Dir with the Directory attribute returns an empty string when the folder does not exist.
        If Dir(textBoxExportDirectory.Text, FileAttribute.Directory) = "" Then
            MsgBox("指定されたフォルダは存在しません。" & vbCr & "もう一度、参照から選びなおしてください。" & vbCr & vbCr & "実行処理を中止します。", vbExclamation, "コンフィギュレーション分解ツール")
            Exit Sub
        End If


        ' A lazy query over every row, ticked or not, so unticked rows' names are validated too.
        ' Each Contains, Count and For Each below re-reads the grid.
        Dim exportFileNames = dataGridViewConfigData.Rows _
                                .Cast(Of DataGridViewRow)() _
                                .Select(Function(r) r.Cells(2).Value.ToString)

        '分解元の部品ファイル名と同じファイル名は使用できない
        If exportFileNames.Contains(Me.TopFileNameWithoutExtension, StringComparer.OrdinalIgnoreCase) Then
            ' The comparison ignores case and extension: for a model "Part1.SLDPRT", an output
            ' name "part1" is refused.
            Windows.Forms.MessageBox.Show("分解元の部品ファイル名と同じファイル名は使用できません。" & vbCrLf &
                                          "分解ファイル名を変更してください",
                                          "コンフィギュレーション分解ツール",
                                          Windows.Forms.MessageBoxButtons.OK,
                                          Windows.Forms.MessageBoxIcon.Error)
            Exit Sub
        End If


        '出力ファイル名が重複する場合は重複分が戻ってこない
        If exportFileNames IsNot Nothing Then
            Dim findDupFileName As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each fileName In exportFileNames
                findDupFileName.Add(fileName)
            Next
            ' Case is ignored, so names {"A", "a", "B"} give a set of 2 against 3 names and are
            ' refused.
            If exportFileNames.Count > findDupFileName.Count Then
                Windows.Forms.MessageBox.Show("同じ分解ファイル名が存在します。" & vbCrLf &
                                          "分解ファイル名を変更してください",
                                          "コンフィギュレーション分解ツール",
                                          Windows.Forms.MessageBoxButtons.OK,
                                          Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If
        End If

        '出力ファイル名に禁則文字が含まれているとエクセプションとなる
        Dim invalidChars As Char() = Path.GetInvalidFileNameChars()
        '「@」を禁則文字に追加
        ReDim Preserve invalidChars(invalidChars.Length)
        ' ReDim Preserve grows the array by one slot; if the system list has n characters, index n
        ' now holds "@", matching the key-press filter.
        invalidChars(invalidChars.Length - 1) = "@"c

        For Each fileName In exportFileNames
            If fileName.IndexOfAny(invalidChars) >= 0 Then
                Windows.Forms.MessageBox.Show("分解ファイル名に禁則文字が含まれています。" & vbCrLf &
                                          "分解ファイル名を変更してください。",
                                          "コンフィギュレーション分解ツール",
                                          Windows.Forms.MessageBoxButtons.OK,
                                          Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If

        Next
        '出力ファイル名が空欄の場合はエラー
        For Each fileName In exportFileNames
            ' CellValidated strips leading spaces, so a name typed as only spaces arrives here
            ' empty.
            If fileName = "" Then
                Windows.Forms.MessageBox.Show("分解ファイル名は空欄にできません。" & vbCrLf &
                                          "分解ファイル名を入力してください。",
                                          "コンフィギュレーション分解ツール",
                                          Windows.Forms.MessageBoxButtons.OK,
                                          Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If
        Next


        bFrag_Overwite = False
        Dim bDialogResult_Overwite As Boolean = False
        For Each configDataRow As DataGridViewRow In dataGridViewConfigData.Rows

            ' Unticked rows are counted and never touched on disk.
            If Not CBool(configDataRow.Cells(0).Value) Then
                intLog_noCheck += 1
                Continue For
            End If

            ' The trimmed configuration name is the dictionary key; the file name is used as the
            ' cell holds it.
            Dim configName = Trim(configDataRow.Cells(1).Value.ToString)
            Dim fileName = configDataRow.Cells(2).Value.ToString

            ' Reads the folder through DefInstance rather than Me; the two are the same form only
            ' when this instance is the one held in mainForm.
            Dim outputFilePath = Path.Combine(Me.DefInstance.textBoxExportDirectory.Text, fileName & ".sldprt")

            ' After the first prompt, a Yes means every later row is written whether or not its
            ' file exists; a No means existing files are skipped and new ones are still written.
            If bFrag_Overwite Then 'All Flag
                If bDialogResult_Overwite OrElse Not File.Exists(outputFilePath) Then
                    '処理実施
                Else

                    Continue For
                End If
            Else
                ' Only the first existing file triggers the prompt. For example, with files X and
                ' Z existing and Y new, answering No at X skips X and Z and writes Y.
                If File.Exists(outputFilePath) Then
                    Dim iResult_1 As MsgBoxResult = MsgBox("この出力先フォルダにはすでに同じコンフィギュレーション名(" & fileName & ")のファイルがあります。上書きしますか？" & vbCr & vbCr & "（以降『全てはい』『全ていいえ』になります）",
                                               vbExclamation Or vbYesNo, "コンフィギュレーション分解ツール")
                    If iResult_1 = MsgBoxResult.Yes Then
                        bDialogResult_Overwite = True
                    End If

                    ' Set even on No, so the prompt is never shown again during this run.
                    bFrag_Overwite = True

                    If Not bDialogResult_Overwite Then Continue For
                End If

            End If

            ' For each ticked row the three TakeConfigApart calls run in this order:
            ' FileCopy_Renamed with the output name, DeleteConfig with file and configuration
            ' names, then AddToUserProperty.
            TakeConfigApart.FileCopy_Renamed(configDataRow.Cells(2).Value.ToString)
            TakeConfigApart.DeleteConfig(fileName, configName)


            Dim configPropList As List(Of ConfigurationProperty) = Nothing
            ' On a miss, configPropList stays Nothing and is passed on as Nothing.
            ConfigPropertyDic.TryGetValue(configName, configPropList)
            ' The form's overwrite check box state is passed through as the last argument.
            TakeConfigApart.AddToUserProperty(fileName, configName, configPropList, Me.checkBoxOverwrite.Checked)

            ' The flags are not per file, so after a Yes even a row whose file did not exist
            ' counts as an update.
            If bFrag_Overwite And bDialogResult_Overwite Then
                intLog_Update += 1
            Else
                intLog_Output += 1
            End If

        Next

        swApplication.Visible = True
        ' Refreshed so that later TopFileName reads use the document that is active after the
        ' loop.
        ModelObj = swApplication.ActiveDoc

        MsgBox("コンフィギュレーションの分解が完了しました。", vbOKOnly, "コンフィギュレーション分解ツール")
        Me.Visible = True

    End Sub

    ''' <summary>
    ''' 閉じるボタン処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 2020.02.25 追記
    ''' </history>
    Private Sub buttonClose_Click(sender As Object, e As EventArgs) Handles buttonClose.Click
        ' Closing raises FormClosed, which shows the application and unlocks the active document.
        Me.Close()
    End Sub

    ''' <summary>
    ''' フォームクローズ処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub frmMainC_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        swApplication.Visible = True

        ' Unlocks whichever document is active at close, which is looked up again rather than
        ' taken from ModelObj.
        CType(swApplication.ActiveDoc, ModelDoc2).UnLock()

    End Sub

    ''' <summary>
    ''' dataGridViewConfigPropertyDataのセルをクリックした時の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 2020.02.25 追記
    ''' </history>
    Private Sub dataGridViewConfigPropertyData_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dataGridViewConfigPropertyData.CellClick

    End Sub

    ''' <summary>
    ''' dataGridViewConfigPropertyDataの値編集処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 2020.02.25 追記
    ''' </history>
    Private Sub dataGridViewConfigPropertyData_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dataGridViewConfigPropertyData.CurrentCellDirtyStateChanged

        'チェックボックス列の変更を即時確定する
        If dataGridViewConfigPropertyData.CurrentCellAddress.X = 0 AndAlso dataGridViewConfigPropertyData.IsCurrentCellDirty Then
            ' Committing at once makes a check-box toggle raise CellValueChanged immediately,
            ' instead of only when the cell loses focus.
            dataGridViewConfigPropertyData.CommitEdit(DataGridViewDataErrorContexts.Commit)
            'データの持っているチェックボックスだからと言ってOKを間違って取らないように注意
        End If

    End Sub

    ''' <summary>
    ''' dataGridViewConfigPropertyDataのセルの値が編集された後に呼ばれるイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 2020.02.25 追記
    ''' </history>
    Private Sub dataGridViewConfigPropertyData_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dataGridViewConfigPropertyData.CellValueChanged

        If dataGridViewConfigPropertyData.RowCount = 0 Then
            Exit Sub
        End If
        ' Mono also raises this while Rows.Add fills a row, cell by cell; only the check box of a
        ' filled row counts.
        If e.ColumnIndex <> 0 OrElse dataGridViewConfigPropertyData.Rows(e.RowIndex).Cells(1).Value Is Nothing Then Exit Sub


        'コンフィギュレーション名の選別
        Dim currentConfigName = Trim(Me.SelectedConfigName)

        ' SelectedConfigName is trimmed first because a row click may have stored untrimmed text.
        If ConfigPropertyDic.ContainsKey(currentConfigName) Then
            ' This is the committed new state of the check box.
            Dim bolShouldMoveToUserProperty As Boolean = CBool(dataGridViewConfigPropertyData.Rows(e.RowIndex).Cells(0).Value)
            Dim propertyName = dataGridViewConfigPropertyData.Rows(e.RowIndex).Cells(1).Value.ToString


            '他のコンフィギュレーションに同名のプロパティがない場合は選択のポップアップを省略
            If ConfigPropertyDic.Where(Function(configData) configData.Key <> currentConfigName) _
                                .Any(Function(otherConfigData)
                                         Dim properties = otherConfigData.Value
                                         ' The match is exact and case-sensitive. AndAlso means
                                         ' the Yes/No question appears only when another
                                         ' configuration really has the name. For example, if A
                                         ' and B both have "Material", ticking it in A and
                                         ' answering Yes also ticks B's cached entry, which shows
                                         ' when B is clicked.
                                         Return properties.Any(Function(prop) prop.FieldName = propertyName)
                                     End Function) AndAlso
               MessageBox.Show("他のコンフィギュレーションにある同名のプロパティ項目にも適用しますか。", "コンフィギュレーション分解ツール", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                '他のコンフィギュレーションについても同じ処理を適用する
                For Each otherConfigData In ConfigPropertyDic.Where(Function(configData) configData.Value.Any(Function(prop) prop.FieldName = propertyName))
                    Dim otherProperties = otherConfigData.Value
                    If otherProperties.Any(Function(prop) prop.FieldName = propertyName) Then
                        ' FindIndex returns the first match only, so just one entry per
                        ' configuration is updated.
                        Dim foundIndex = otherConfigData.Value.FindIndex(Function(rowData) rowData.FieldName = propertyName)
                        otherConfigData.Value.Item(foundIndex).ShouldMoveToUserProperty = bolShouldMoveToUserProperty
                    End If
                Next
            Else
                'その他プロパティがない場合は単純に現在の項目についての処理だけ適用
                If ConfigPropertyDic(currentConfigName).Any(Function(prop) prop.FieldName = propertyName) Then
                    ' Taken on No, or when no other configuration shares the name; only the
                    ' current configuration's cached entry changes.
                    Dim foundIndex = ConfigPropertyDic(currentConfigName).FindIndex(Function(rowData) rowData.FieldName = propertyName)
                    ConfigPropertyDic(currentConfigName).Item(foundIndex).ShouldMoveToUserProperty = bolShouldMoveToUserProperty
                End If


            End If

        End If

    End Sub

    ''' <summary>
    ''' 特定の文字のキーイベントをキャンセルする
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 2020.02.25 追記
    ''' </history>
    Private Sub dataGridViewTextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)

        'キー制限
        If e.KeyChar = "@"c _
        Or e.KeyChar = "\"c _
        Or e.KeyChar = "/"c _
        Or e.KeyChar = ":"c _
        Or e.KeyChar = "*"c _
        Or e.KeyChar = "?"c _
        Or e.KeyChar = """"c _
        Or e.KeyChar = "<"c _
         Or e.KeyChar = ">"c _
         Or e.KeyChar = "|"c _
        Then
            ' Handled stops the character from reaching the text box. Execute checks the same set
            ' plus every other invalid file-name character again, before any file is written.
            e.Handled = True

        End If
    End Sub

    ''' <summary>
    ''' dataGridViewConfigDataの編集コントロールが表示された時のイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 2020.02.25 追記
    ''' </history>
    Private Sub dataGridViewConfigData_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles dataGridViewConfigData.EditingControlShowing

        ' DataGridView reuses one editing control across cells, so the handler is removed first to
        ' avoid attaching it twice and to lift the filter in other columns.
        Dim textBox As DataGridViewTextBoxEditingControl = TryCast(e.Control, DataGridViewTextBoxEditingControl)

        If Not textBox Is Nothing Then

            Dim dgv As DataGridView = DirectCast(sender, DataGridView)

            '文字列の入力制限
            RemoveHandler textBox.KeyPress, AddressOf dataGridViewTextBox_KeyPress
            ' Only the column named "Column2" gets the key filter.
            If dgv.CurrentCell.OwningColumn.Name = "Column2" Then 'DisassembledFileName
                AddHandler textBox.KeyPress, AddressOf dataGridViewTextBox_KeyPress
            End If
        End If
    End Sub

    ''' <summary>
    ''' dataGridViewConfigDataのセルの編集が終了した時のイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' <history>
    ''' 2020.02.25 追記
    ''' </history>
    Private Sub dataGridViewConfigData_CellValidated(sender As Object, e As DataGridViewCellEventArgs) Handles dataGridViewConfigData.CellValidated, dataGridViewConfigData.CellEndEdit

        ' Column 2 holds the output file name; this runs on both CellValidated and CellEndEdit.
        If e.ColumnIndex = 2 Then
            Dim dgv As DataGridView = DirectCast(sender, DataGridView)

            '2020.02.28 文字列トリミング
            dgv(e.ColumnIndex, e.RowIndex).Value = LTrim(dgv(e.ColumnIndex, e.RowIndex).Value)

            ' Only leading spaces were removed, so configuration "Cfg1" with name "Cfg1 " shows
            ' green. Black means the name equals the trimmed configuration name.
            If Trim(dgv(e.ColumnIndex - 1, e.RowIndex).Value) <> dgv(e.ColumnIndex, e.RowIndex).Value Then
                '編集中
                dgv(e.ColumnIndex, e.RowIndex).Style.ForeColor = Color.Green
            Else
                'コンフィグ名と同名に変更された場合
                dgv(e.ColumnIndex, e.RowIndex).Style.ForeColor = Color.Black
            End If
        End If
    End Sub


End Class
