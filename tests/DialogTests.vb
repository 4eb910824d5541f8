Imports System.Drawing

''' <summary>The take-apart dialog (frmMainC) and what its buttons run in TakeConfigApart.</summary>
Public Class DialogTests
    Inherits PartTest

    ''' <summary>
    ''' Caption of every message box from the add-in. Answering reports each box as "caption: text",
    ''' so expected messages are built on it.
    ''' </summary>
    Const Caption As String = "コンフィギュレーション分解ツール"
    Const Done As String = Caption & ": コンフィギュレーションの分解が完了しました。"

    ''' <summary>
    ''' Reads column index of every row, top to bottom, as strings, so a whole column can be
    ''' compared with one array.
    ''' </summary>
    Private Shared Function Column(grid As DataGridView, index As Integer) As String()
        Return grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(index).Value)).ToArray()
    End Function

    ''' <summary>Clicks a row of the configuration list.</summary>
    Private Shared Sub Pick(form As frmMainC, row As Integer)
        ' Raising OnCellClick on column 1 of the row runs the form's cell-click handling, which is
        ' what loads that configuration's properties. Setting the current cell alone does not do
        ' that.
        Raise(form.dataGridViewConfigData, "OnCellClick", New DataGridViewCellEventArgs(1, row))
    End Sub

    ''' <summary>Checks a property of the picked configuration, answering the question it may ask.</summary>
    Private Shared Function Check(form As frmMainC, name As String, ParamArray answer As DialogResult()) As List(Of String)
        ' Finds the property row by the name in column 1. First throws when no row has that name,
        ' so a misspelt name fails the test here.
        Dim row = form.dataGridViewConfigPropertyData.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(1).Value) = name)
        ' Ticking the check box in column 0 happens inside Answering, so any question it raises
        ' gets answer. The returned list is empty when no box appears.
        Return Answering(Sub() row.Cells(0).Value = True, answer)
    End Function

    Private Shared Function Marked(form As frmMainC) As String()
        ' Lists every property flagged ShouldMoveToUserProperty as "configuration field", in
        ' dictionary order. This shows which moves the ticks have recorded.
        Return form.ConfigPropertyDic.SelectMany(Function(c) c.Value.Where(Function(p) p.ShouldMoveToUserProperty).Select(Function(p) c.Key & " " & p.FieldName)).ToArray()
    End Function

    <Fact>
    Public Sub Opening_ListsTheConfigurations_AndShowsTheFirstOnesProperties()
        Dim form = OpenDialog()
        ' Column 1 indents each name four spaces per level below its top-level parent. Column 2
        ' holds the bare name used for the output file.
        Assert.Equal({"既定", "A1", "    A1-1", "        A1-1-1", "B1"}, Column(form.dataGridViewConfigData, 1))
        Assert.Equal({"既定", "A1", "A1-1", "A1-1-1", "B1"}, Column(form.dataGridViewConfigData, 2))
        Assert.Equal({"品番", "材質", "重量"}, Column(form.dataGridViewConfigPropertyData, 1))
        Assert.Equal({"BR-100", "SS400", "1.25"}, Column(form.dataGridViewConfigPropertyData, 2))
        ' The export box starts at the folder holding the opened part.
        Assert.Equal(Folder, form.textBoxExportDirectory.Text)
        ' The model stays locked while the dialog is open. Closing it unlocks the model again.
        Assert.True(Part.IsLocked)
    End Sub

    <Fact>
    Public Sub NestingLevels_FollowDerivedConfigurations_WhereverTheyHaveChildren()
        ' Both new configurations are added after B1, one a fourth level under A1-1-1 and one a
        ' second child of A1.
        Part.ConfigurationManager.AddConfiguration("A1-1-1-1", "", "", 0, "A1-1-1", "")
        Part.ConfigurationManager.AddConfiguration("A1-2", "", "", 0, "A1", "")
        ' New rows keep their creation order at the end of the list rather than moving under their
        ' parents, but each still gets its depth. A1-1-1-1 is three levels below A1, so it gets
        ' twelve spaces.
        Assert.Equal({"既定", "A1", "    A1-1", "        A1-1-1", "B1", "            A1-1-1-1", "    A1-2"}, Column(OpenDialog().dataGridViewConfigData, 1))
        ' Disposing the shared instance lets the next OpenDialog give a new form for the part
        ' opened below.
        frmMainC.DefInstance.Dispose()

        ' Derived configurations listed before their parents, in any order.
        Dim mixed = Path.Combine(Folder, "mixed.sldprt")
        ' Each line is tab-separated: "configuration", a name, and optionally a parent. C and Y
        ' come before their parents B and X.
        File.WriteAllLines(mixed, {"configuration" & vbTab & "R", "configuration" & vbTab & "P" & vbTab & "R", "configuration" & vbTab & "C" & vbTab & "B",
                                   "configuration" & vbTab & "B" & vbTab & "P", "configuration" & vbTab & "Y" & vbTab & "X", "configuration" & vbTab & "X" & vbTab & "R"})
        App.OpenDoc6(mixed, 1, 1, "", 0, 0)
        ' Depth is worked out through the whole parent chain, whatever the order. C → B → P → R
        ' gives C three levels (twelve spaces). Y → X → R gives Y two levels (eight spaces).
        Assert.Equal({"R", "    P", "            C", "        B", "        Y", "    X"}, Column(OpenDialog().dataGridViewConfigData, 1))
    End Sub

    <Fact>
    Public Sub PickingAConfiguration_ShowsItsPropertiesFromThePool()
        Dim form = OpenDialog()
        ' A1-1's 品番 is changed after the dialog opened. The grid still shows BR-101-1, so the
        ' properties come from what the dialog read at opening.
        Part.Extension.CustomPropertyManager("A1-1").Add3("品番", 30, "changed", 1)
        ' Row 2 is A1-1; rows run 既定, A1, A1-1, A1-1-1, B1.
        Pick(form, 2)
        Assert.Equal({"品番", "検査日"}, Column(form.dataGridViewConfigPropertyData, 1))
        Assert.Equal({"BR-101-1", "2026/12/01"}, Column(form.dataGridViewConfigPropertyData, 2))
    End Sub

    <Fact>
    Public Sub CheckingAProperty_MarksItToMove_InTheOtherConfigurationsToo_WhenAnsweredYes()
        Dim form = OpenDialog()
        Pick(form, 1)
        ' Ticking 表面処理 brings up no question.
        Assert.Empty(Check(form, "表面処理"))
        ' 品番 asks whether to apply to same-named properties in other configurations. No confines
        ' the mark to A1.
        Assert.Equal({Caption & ": 他のコンフィギュレーションにある同名のプロパティ項目にも適用しますか。"}, Check(form, "品番", DialogResult.No))
        Check(form, "材質", DialogResult.Yes)
        ' Yes on 材質 also marked it in 既定 and B1, the other configurations the expected list shows
        ' it for.
        Assert.Equal({"既定 材質", "A1 品番", "A1 材質", "A1 表面処理", "B1 材質"}, Marked(form))
    End Sub

    <Fact>
    Public Sub EditingAnOutputName_TrimsLeadingSpaces_MarksItGreen_AndTheKeyFilterDropsForbiddenCharacters()
        Dim grid = OpenDialog().dataGridViewConfigData
        grid.CurrentCell = grid(2, 1)
        grid.BeginEdit(True)
        ' Each forbidden character must come back Handled, which drops it, while the final 'a'
        ' must pass through.
        For Each key In "@\/:*?""<>|a"
            Dim press As New KeyPressEventArgs(key)
            Raise(grid.EditingControl, "OnKeyPress", press)
            Assert.Equal(key <> "a"c, press.Handled)
        Next
        grid.EditingControl.Text = "  A1-B "
        grid.EndEdit()
        ' Only leading spaces are trimmed: "  A1-B " is stored as "A1-B ".
        Assert.Equal("A1-B ", grid(2, 1).Value)
        Assert.Equal(Color.Green, grid(2, 1).Style.ForeColor)

        grid.BeginEdit(True)
        grid.EditingControl.Text = " A1"
        grid.EndEdit()
        ' " A1" trims to "A1", the configuration's own name, and the colour goes back to black.
        Assert.Equal(Color.Black, grid(2, 1).Style.ForeColor)
    End Sub

    <Fact>
    Public Sub ChoosingTheOutputFolder_PutsItInTheBox()
        Dim form = OpenDialog()
        Dim chosen = Directory.CreateDirectory(Path.Combine(Folder, "out")).FullName
        ' The reference button opens a modal folder browser. WithDialogs hands it to the lambda
        ' once the timer finds it.
        WithDialogs(AddressOf form.buttonRefference.PerformClick,
                    Sub(folderDialog)
                        form.folderBrowserDialogExport.SelectedPath = chosen
                        ' The browser's OK button is private, so reflection fetches it. Clicking
                        ' it accepts the SelectedPath set just before.
                        Dim ok = GetType(FolderBrowserDialog).GetField("okButton", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                        CType(ok.GetValue(form.folderBrowserDialogExport), Button).PerformClick()
                    End Sub)
        Assert.Equal(chosen, form.textBoxExportDirectory.Text)
    End Sub

    <Fact>
    Public Sub Execute_SavesEachCheckedConfigurationAsAPartOfItsOwn()
        ' The source bytes are kept to prove the original part file is left as it was.
        Dim source = File.ReadAllBytes(PartPath)
        Dim form = OpenDialog()
        Dim grid = form.dataGridViewConfigData
        grid(0, 1).Value = True
        grid(0, 3).Value = True
        ' Row 3 is A1-1-1, so its output file becomes 軽量.sldprt instead of A1-1-1.sldprt.
        grid(2, 3).Value = "軽量"
        Pick(form, 1)
        Check(form, "材質", DialogResult.No)
        Pick(form, 3)
        Check(form, "重量", DialogResult.No)

        ' A successful run shows only the completion box.
        Assert.Equal({Done}, Answering(AddressOf form.buttonExecute.PerformClick))
        Assert.Equal(source, File.ReadAllBytes(PartPath))
        Assert.Equal({"A1.sldprt", "sample.sldprt", "軽量.sldprt"}, Directory.GetFiles(Folder).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n, StringComparer.Ordinal))

        Dim a1 = Open(Path.Combine(Folder, "A1.sldprt"))
        Assert.Equal({"A1"}, a1.GetConfigurationNames())
        ' A1's 材質, marked for moving, is read at document level (empty configuration name) in the
        ' output file.
        Assert.Equal("SUS304", a1.GetCustomInfoValue("", "材質"))
        ' It is no longer among A1's own properties there.
        Assert.Equal({"品番", "表面処理"}, a1.Extension.CustomPropertyManager("A1").GetNames())

        Dim light = Open(Path.Combine(Folder, "軽量.sldprt"))
        Assert.Equal({"軽量"}, light.GetConfigurationNames())
        Assert.Equal("穴あり 面取り", light.GetConfigurationByName("軽量").Comment)
        ' The moved value keeps the type code it had in the configuration.
        Assert.Equal({"0.95", "3"}, {light.GetCustomInfoValue("", "重量"), CStr(light.GetCustomInfoType3("", "重量"))})
        Assert.Equal({"品番"}, light.Extension.CustomPropertyManager("軽量").GetNames())
        ' After saving, the original part is the active document again.
        Assert.Same(Part, App.ActiveDoc)
    End Sub

    <Fact>
    Public Sub Execute_RefusesBadSettings_AndWritesNothing()
        Dim form = OpenDialog()
        Dim grid = form.dataGridViewConfigData
        ' Each refusal is exactly one message box. Single fails if the button shows none or more.
        Dim refusal = Function() Answering(AddressOf form.buttonExecute.PerformClick).Single()
        Assert.Equal(Caption & ": チェックが付いていません", refusal())
        grid(0, 1).Value = True
        ' A folder of only spaces counts as not given.
        form.textBoxExportDirectory.Text = " "
        Assert.StartsWith(Caption & ": 出力フォルダが指定されていません。", refusal())
        form.textBoxExportDirectory.Text = Path.Combine(Folder, "missing")
        Assert.StartsWith(Caption & ": 指定されたフォルダは存在しません。", refusal())
        form.textBoxExportDirectory.Text = Folder

        ' Every row's name is checked, the unchecked ones too.
        Dim refusedName = Function(name As String)
                              grid(2, 4).Value = name
                              Return refusal()
                          End Function
        Assert.StartsWith(Caption & ": 分解元の部品ファイル名と同じファイル名は使用できません。", refusedName("sample"))
        ' The clash with the source file name ignores case.
        Assert.StartsWith(Caption & ": 分解元の部品ファイル名と同じファイル名は使用できません。", refusedName("Sample"))
        ' "A1" is already the output name of row 1.
        Assert.StartsWith(Caption & ": 同じ分解ファイル名が存在します。", refusedName("A1"))
        Assert.StartsWith(Caption & ": 分解ファイル名に禁則文字が含まれています。", refusedName("B@1"))
        Assert.StartsWith(Caption & ": 分解ファイル名は空欄にできません。", refusedName(""))
        ' After all the refusals, only the source part is in the folder.
        Assert.Equal({PartPath}, Directory.GetFiles(Folder))
    End Sub

    <Fact>
    Public Sub Execute_AsksOnceBeforeOverwriting_SkippingOnNo_AndOverwritingOnYes()
        Dim form = OpenDialog()
        form.dataGridViewConfigData(0, 1).Value = True
        form.dataGridViewConfigData(0, 4).Value = True
        For Each name In {"A1", "B1"}
            File.WriteAllText(Path.Combine(Folder, name & ".sldprt"), "old")
        Next

        ' One question covers both existing files. No skips both, and the completion box still
        ' follows.
        Dim shown = Answering(AddressOf form.buttonExecute.PerformClick, DialogResult.No)
        Assert.Equal({Caption & ": この出力先フォルダにはすでに同じコンフィギュレーション名(A1)のファイルがあります。上書きしますか？" & vbCr & vbCr & "（以降『全てはい』『全ていいえ』になります）", Done}, shown)
        Assert.Equal({"old", "old"}, {File.ReadAllText(Path.Combine(Folder, "A1.sldprt")), File.ReadAllText(Path.Combine(Folder, "B1.sldprt"))})

        ' Yes likewise answers for both, so the question and the completion box make two.
        Assert.Equal(2, Answering(AddressOf form.buttonExecute.PerformClick, DialogResult.Yes).Count)
        Assert.Equal({"A1"}, Open(Path.Combine(Folder, "A1.sldprt")).GetConfigurationNames())
        Assert.Equal({"B1"}, Open(Path.Combine(Folder, "B1.sldprt")).GetConfigurationNames())
    End Sub

    <Fact>
    Public Sub Closing_ClosesTheDialog_AndUnlocksTheModel()
        Dim form = OpenDialog()
        form.buttonClose.PerformClick()
        Assert.True(form.IsDisposed)
        Assert.False(Part.IsLocked)
    End Sub

    <Fact>
    Public Sub AddToUserProperty_WithoutOverwrite_KeepsTheDocumentsValue_ButTakesThePropertyOffTheConfiguration()
        ' Opens the part in configuration A1; AddToUserProperty works on the active document.
        App.OpenDoc6(PartPath, 1, 1, "A1", 0, 0)
        Dim properties = {New ConfigurationProperty(True, "材質", "30", "SUS304"), New ConfigurationProperty(True, "表面処理", "11", "Yes"), New ConfigurationProperty(False, "品番", "30", "BR-101")}
        ' The last argument, False, means values the document already holds are not overwritten.
        TakeConfigApart.AddToUserProperty("A1", "A1", properties.ToList(), False)
        ' The document is closed once saved.
        Assert.Null(App.ActiveDoc)
        Dim saved = Open(PartPath)
        ' 材質 keeps the document's existing value, while 表面処理 is written as Yes.
        Assert.Equal({"未指定", "Yes"}, {saved.GetCustomInfoValue("", "材質"), saved.GetCustomInfoValue("", "表面処理")})
        ' Only the two flagged properties leave A1; the unflagged 品番 stays.
        Assert.Equal({"品番"}, saved.Extension.CustomPropertyManager("A1").GetNames())
    End Sub
End Class
