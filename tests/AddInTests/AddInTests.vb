<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit builds a new instance for each test, so the constructor and Dispose wrap every test.
''' Parallel runs are disabled at assembly level because the registry key, the environment variable
''' and Console.Error are shared by the whole process.
''' </summary>
Public Class AddInTests
    Implements IDisposable

    ''' <summary>
    ''' Registry key under HKCU holding the add-in's saved settings. It is deleted before each test
    ''' so startup falls back to defaults.
    ''' </summary>
    Const StatusKey As String = "Software\DalleTia_Corp\KoryaV15\Addin2007"
    Private host As OutlookHost
    ''' <summary>
    ''' Collects everything written to Console.Error. Suite launches are logged there as text, and
    ''' the tests search it.
    ''' </summary>
    Private fSuite As New IO.StringWriter

    Public Sub New()
        ' False suppresses the error when the key does not exist yet.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(StatusKey, False)
        ' Cleared so the default two-pair list is used unless a test points SUITE_PAIRS at another
        ' file.
        Environment.SetEnvironmentVariable("SUITE_PAIRS", Nothing)
        Console.SetError(fSuite)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kills every process logged as "started N:". ArgumentException covers a process that has
        ' already exited. InvalidOperationException covers one that exits between the lookup and
        ' Kill.
        For Each started As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(Suite, "started (\d+):")
            Try
                Diagnostics.Process.GetProcessById(CInt(started.Groups(1).Value)).Kill()
            Catch ex As ArgumentException
            Catch ex As InvalidOperationException
            End Try
        Next
        Environment.SetEnvironmentVariable("SUITE_PAIRS", Nothing)
        ' Restores Console.Error to an auto-flushing writer on the real standard error.
        Console.SetError(New IO.StreamWriter(Console.OpenStandardError()) With {.AutoFlush = True})
    End Sub

    ''' <summary>
    ''' Builds a fresh host around an open item with the given text (by default one paragraph ending
    ''' in CR) and loads the add-in. It replaces the host field each time.
    ''' </summary>
    Private Function Loaded(Optional ByVal openText As String = "hello world" & vbCr) As OutlookHost
        host = New OutlookHost(openText)
        host.Load()
        Return host
    End Function

    Private ReadOnly Property Suite As String
        Get
            Return fSuite.ToString()
        End Get
    End Property

    <Fact>
    Public Sub StartupBuildsTheToolbarFromTheSavedSettingsAndShutdownSavesAndRemovesIt()
        ' Default settings give two pairs. Toolbar ListIndex is 1-based, so 1 is the first pair.
        ' With only two pairs there is no source combo.
        Loaded()
        Dim engine As CommandBarComboBox = host.Toolbar("K14_ToobarEngie")
        Assert.Equal(2, engine.ListCount)
        Assert.Equal(1, engine.ListIndex)
        Assert.Null(host.Toolbar("K14_ToobarSource"))
        Assert.Equal("一般", CType(host.Toolbar("K14_ToobarStyle"), CommandBarComboBox).get_List(1))
        Assert.True(host.Toolbar("K14_ToobarTransOver").Enabled)
        ' ListIndex 2 is the second pair. After shutdown it is saved as "Japanese to English" and
        ' restored by the next load.
        host.Choose("K14_ToobarEngie", 2)
        Dim bars As CommandBars = host.Application.ActiveExplorer().CommandBars
        host.Shutdown()
        Assert.Empty(bars.Cast(Of CommandBar)())
        Using key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(StatusKey & "\Outlook 2007\ToolBar")
            Assert.Equal("Japanese to English", key.GetValue("EnginePair"))
        End Using
        Assert.NotNull(Microsoft.Win32.Registry.CurrentUser.OpenSubKey(StatusKey & "\Outlook 2007\Ribbon"))
        Loaded()
        Assert.Equal(2, CType(host.Toolbar("K14_ToobarEngie"), CommandBarComboBox).ListIndex)

        ' Outlook started only to show an item: no explorer, no toolbar, the ribbon still works.
        host = New OutlookHost("hello world" & vbCr)
        ' Closing the only explorer before Load simulates Outlook opened just for an item. No
        ' toolbar can be built, yet the ribbon callback still translates the 11 selected
        ' characters.
        CType(host.Application.ActiveExplorer(), _Explorer).Close()
        host.Load()
        host.Document.Range(0, 11).Select()
        host.Callback("K14_Translation1Overwrite", "onAction", host.Control("K14_Translation1Overwrite"))
        Assert.Equal("こんにちは 世界" & vbCr, host.Document.Text)
        host.AddIn.OnShutdown()
    End Sub

    <Fact>
    Public Sub ManyPairsGiveSourceAndTargetCombosAndTheButtonsFollowTheEngine()
        ' A pair file with more than two pairs switches both toolbar and ribbon to separate source
        ' and target choices.
        Environment.SetEnvironmentVariable("SUITE_PAIRS", "suite-pairs-many.txt")
        Loaded()
        Dim target As CommandBarComboBox = host.Toolbar("K14_ToobarTarget")
        Assert.Equal("日本語へ", target.get_List(target.ListIndex))
        ' Target 1 yields a pair with no engine, so translation is disabled and the style combo
        ' hidden. Target 3 restores both. Style 2 then reaches the style manager as "Business" for
        ' "English to French".
        host.Choose("K14_ToobarTarget", 1)
        Assert.False(host.Toolbar("K14_ToobarTransOver").Enabled)
        Assert.False(host.Toolbar("K14_ToobarStyle").Visible)
        host.Choose("K14_ToobarTarget", 3)
        Assert.True(host.Toolbar("K14_ToobarTransOver").Enabled)
        Assert.True(host.Toolbar("K14_ToobarStyle").Visible)
        host.Choose("K14_ToobarStyle", 2)
        host.Toolbar("K14_ToobarStyleManager").Execute()
        Assert.Contains("style manager pair=English to French style=Business", Suite)
    End Sub

    <Fact>
    Public Sub TranslateMakesASavedShownCopyOfEachSelectedItem()
        ' Folder indexes are 0-based. The two source items sit at 0 and 1, so the copies land at
        ' 2, 3 and then 4.
        Loaded()
        Dim mail = host.Item(OlObjectClass.olMail, "  Hello ", "hello world")
        Dim note = host.Item(OlObjectClass.olNote, "", "good morning")
        host.SelectItems(mail, note)
        host.Toolbar("K14_ToobarTransOver").Execute()
        ' The subject "  Hello " is trimmed and prefixed "[J]". The note has an empty subject, and
        ' its copy's subject equals its translated body.
        Assert.Equal("[J]Hello", host.Folder(2).Subject)
        Assert.Equal("こんにちは 世界", host.Folder(2).Body)
        Assert.True(host.Folder(2).Saved And host.Folder(2).Displayed)
        Assert.Equal("良い 朝", host.Folder(3).Subject)
        host.SelectItems(mail)
        host.Toolbar("K14_ToobarTransInsert").Execute()
        ' Insert keeps the original body, adds a blank line and appends the translation.
        Assert.Equal("hello world" & vbCrLf & vbCrLf & "こんにちは 世界", host.Folder(4).Body)
        Assert.Equal(0, host.Messages)
    End Sub

    <Fact>
    Public Sub NoSelectionOrAnUnsupportedItemInTheSelectionOnlyShowsAMessage()
        Loaded()
        host.Toolbar("K14_ToobarTransOver").Execute()
        Dim mail = host.Item(OlObjectClass.olMail, "Hello", "hello")
        host.SelectItems(mail, host.Item(OlObjectClass.olJournal, "Diary", "text"))
        host.Toolbar("K14_ToobarTransOver").Execute()
        host.Toolbar("K14_ToobarSendToTA").Execute()
        Assert.Equal(2, host.Folder.Count)
        Assert.Equal(3, host.Messages)
        Assert.DoesNotContain("launch", Suite)
    End Sub

    <Fact>
    Public Sub ToolbarButtonsReachTheSuiteWithTheSelectedBodyAndTheCurrentPair()
        Loaded()
        host.SelectItems(host.Item(OlObjectClass.olMail, "Hello", "hello world"))
        host.Toolbar("K14_ToobarSendToTA").Execute()
        host.Toolbar("K14_ToobarDictViewer").Execute()
        host.Toolbar("K14_ToobarSrchTrans").Execute()
        host.Toolbar("K14_ToobarAgentSpeech").Execute()
        host.Toolbar("K14_ToobarAddinHelp").Execute()
        Assert.Contains("launch K15TranslationAssistant.Application command=0 text=hello world pair=English to Japanese style=Standard", Suite)
        Assert.Contains("launch K15DictionaryBrowserLight.Application command=0 text= pair=English to Japanese", Suite)
        Assert.Contains("SearchTranslator.exe"" ""0"" """" ""English to Japanese"" ""Standard""", Suite)
        Assert.Contains("ChineseSpeaker.exe"" ""1"" ""hello world"" ""English""", Suite)
    End Sub

    <Fact>
    Public Sub CustomUIHoldsOneEnginePairDropdownOrSourceAndTarget()
        Loaded()
        Dim ribbon = CType(host.Ribbon, IRibbonExtensibility)
        Assert.Contains("K14_SelectEngine", ribbon.GetCustomUI("Microsoft.Outlook.Mail.Compose"))
        Assert.Contains("K14_SelectEngine", ribbon.GetCustomUI("Microsoft.Outlook.RSS"))
        Assert.Equal("", ribbon.GetCustomUI("Microsoft.Outlook.Contact"))
        Environment.SetEnvironmentVariable("SUITE_PAIRS", "suite-pairs-many.txt")
        Loaded()
        Assert.Contains("K14_SelectTarget", host.RibbonXml.ToString())
        Assert.DoesNotContain("K14_SelectEngine", host.RibbonXml.ToString())
    End Sub

    <Fact>
    Public Sub RibbonDropdownsListSelectAndChangeThePairAndStyle()
        Loaded()
        Dim engine = host.Control("K14_SelectEngine")
        Assert.Equal(2, host.Callback("K14_SelectEngine", "getItemCount", engine))
        Assert.Equal("K14_Engie01", host.Callback("K14_SelectEngine", "getItemID", engine, 1))
        Assert.Equal("日本語→英語", host.Callback("K14_SelectEngine", "getItemLabel", engine, 1))
        host.Callback("K14_SelectEngine", "onAction", engine, "K14_Engie01", 1)
        Assert.Equal(1, host.Callback("K14_SelectEngine", "getSelectedItemIndex", engine))
        Assert.Contains("K14_SelectStyle", host.Invalidated)
        Dim style = host.Control("K14_SelectStyle")
        host.Callback("K14_SelectStyle", "onAction", style, "K14_Style01", 1)
        Assert.Equal(1, host.Callback("K14_SelectStyle", "getSelectedItemIndex", style))
        Assert.True(host.Callback("K14_Translation1Overwrite", "getEnabled", host.Control("K14_Translation1Overwrite")))
        Assert.True(host.Callback("K14_AddinSpeech", "getEnabled", host.Control("K14_AddinSpeech")))
    End Sub

    <Fact>
    Public Sub RibbonStyleDropdownFollowsAPairChangeAtOnce()
        Environment.SetEnvironmentVariable("SUITE_PAIRS", "suite-pairs-many.txt")
        Loaded()
        Dim style = host.Control("K14_SelectStyle")
        host.Callback("K14_SelectSource", "onAction", host.Control("K14_SelectSource"), "", 2)
        host.Callback("K14_SelectTarget", "onAction", host.Control("K14_SelectTarget"), "", 2)
        Assert.False(host.Callback("K14_SelectStyle", "getEnabled", style))
        Assert.Equal(0, host.Callback("K14_SelectStyle", "getItemCount", style))
        host.Callback("K14_SelectTarget", "onAction", host.Control("K14_SelectTarget"), "", 3)
        Assert.True(host.Callback("K14_SelectStyle", "getEnabled", style))
        Assert.Equal(2, host.Callback("K14_SelectStyle", "getItemCount", style))
    End Sub

    <Fact>
    Public Sub RibbonTranslatesTheSelectionBlockByBlockLeavingTheParagraphMark()
        ' Range(0, 25) covers "hello world" plus CR (12 characters) and "good morning" plus CR
        ' (13). Each paragraph's text is replaced in the translation font, and the Arial run
        ' resumes before its paragraph mark.
        Loaded("hello world" & vbCr & "good morning" & vbCr)
        host.Document.Range(0, 25).Select()
        host.Callback("K14_Translation1Overwrite", "onAction", host.Control("K14_Translation1Overwrite"))
        Assert.Equal("[MS UI Gothic 10]こんにちは 世界[Arial 10]" & vbCr & "[MS UI Gothic 10]良い 朝[Arial 10]" & vbCr, host.Document.FormattedText)

        Loaded("hello world" & vbCr)
        host.Document.Range(0, 11).Select()
        host.Callback("K14_TranslationInsert", "onAction", host.Control("K14_TranslationInsert"))
        ' Insert keeps the source text and adds the translation after Chr(11), Word's manual line
        ' break, ahead of the paragraph mark.
        Assert.Equal("hello world" & Chr(11) & "こんにちは 世界" & vbCr, host.Document.Text)

        ' The window on top is translated, not the first one opened.
        Loaded("hello world" & vbCr)
        Dim second As New Microsoft.Office.Interop.Word.Document("good morning" & vbCr, "Arial", 10)
        ' Adding a second inspector puts it on top, so the callback must translate it and leave
        ' the first document untouched.
        host.Application.Inspectors.Add(second)
        second.Range(0, 12).Select()
        host.Callback("K14_Translation1Overwrite", "onAction", host.Control("K14_Translation1Overwrite"))
        Assert.Equal("良い 朝" & vbCr, second.Text)
        Assert.Equal("hello world" & vbCr, host.Document.Text)
    End Sub

    <Fact>
    Public Sub ASingleByteTargetGetsItsTrailingSpace()
        ' Range(0, 4) spans both one-character paragraphs with their marks. Ribbon index 1 is the
        ' Japanese-to-English pair, and each English result ends with a space before the paragraph
        ' mark.
        Loaded("本" & vbCr & "猫" & vbCr)
        host.Callback("K14_SelectEngine", "onAction", host.Control("K14_SelectEngine"), "K14_Engie01", 1)
        host.Document.Range(0, 4).Select()
        host.Callback("K14_Translation1Overwrite", "onAction", host.Control("K14_Translation1Overwrite"))
        Assert.Equal("book " & vbCr & "cat " & vbCr, host.Document.Text)
    End Sub

    <Fact>
    Public Sub CancelStopsTheWalk()
        ' 300 paragraphs make the walk long enough for the cancel to land before it finishes.
        Dim text As String = String.Join(vbCr, Enumerable.Repeat("hello world", 300)) & vbCr
        Loaded(text)
        host.Document.Range(0, text.Length).Select()
        ' Every millisecond the timer looks for the progress form titled with the current pair and
        ' clicks its first control. Polling stops once the form is found.
        Dim canceller As New Timer With {.Interval = 1}
        AddHandler canceller.Tick, Sub()
                                       Dim dialog As Form = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Text = "英語→日本語")
                                       If dialog IsNot Nothing Then
                                           canceller.Stop()
                                           CType(dialog.Controls(0), Button).PerformClick()
                                       End If
                                   End Sub
        canceller.Start()
        host.Callback("K14_Translation1Overwrite", "onAction", host.Control("K14_Translation1Overwrite"))
        canceller.Dispose()
        ' The last paragraph still in English shows the walk stopped before reaching it.
        Assert.EndsWith("hello world" & vbCr, host.Document.Text)
    End Sub

    <Fact>
    Public Sub RibbonButtonsReachTheSuiteWithTheSelectedText()
        Loaded("hello world" & vbCr)
        ' Only "hello", the first five characters, is selected, and every logged launch must carry
        ' that text and the default pair and style.
        host.Document.Range(0, 5).Select()
        For Each id In {"K14_SendToTA", "K14_TranslationViewer", "K14_DictionaryViewer", "K14_SearchTranslation", "K14_AddinSpeech", "K14_StyleManager", "K14_AddinHelp"}
            host.Callback(id, "onAction", host.Control(id))
        Next
        For Each program In {"K15TranslationAssistant", "K15TranslatorAssistantLight", "K15DictionaryBrowserLight"}
            Assert.Contains("launch " & program & ".Application command=0 text=hello pair=English to Japanese style=Standard", Suite)
        Next
        Assert.Contains("SearchTranslator.exe"" ""0"" ""hello"" ""English to Japanese"" ""Standard""", Suite)
        Assert.Contains("ChineseSpeaker.exe"" ""1"" ""hello"" ""English""", Suite)
        Assert.Contains("style manager pair=English to Japanese style=Standard", Suite)
    End Sub
End Class
