' Hosts an Outlook add-in that translates text through an external engine library, with two front
' ends sharing one class. A ribbon object, built on demand in RequestService, drives the
' inspector-side methods. Those methods read the selection in the Word editor of an open item and
' write the translation back into it, one block of characters at a time. An explorer command bar
' is built at startup and torn down when the first explorer closes or Outlook shuts down; it
' translates whole selected items into new copies. Each front end keeps its own CommonLibrary
' instance, so engine, language and style choices are loaded and saved under separate subkeys.
Imports System.ComponentModel
Imports LVXHELPERLib
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Interop.Word
Imports Microsoft.VisualStudio.Tools.Applications.Runtime
Imports AddinCommonLibrary

<StartupObject(0), _
 System.Runtime.InteropServices.ComVisible(False), _
 System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Public NotInheritable Class ThisAddIn
    Inherits Microsoft.Office.Tools.AddIn
    Implements IStartup

#Region "OnActivity"
    ''' <summary>
    ''' Created lazily in RequestService; once set, AddinLib and both helper objects have also been
    ''' built.
    ''' </summary>
    Dim ribbon As OutlookRibbon
    ''' <summary>
    ''' Library instance behind the ribbon and inspector methods; its engine state is saved under
    ''' fRegistrySubkey at shutdown. The toolbar's help button also uses it, so it has to exist
    ''' before that button is clicked.
    ''' </summary>
    Dim AddinLib As CommonLibrary

    ''' <summary>
    ''' Separate library instance for the explorer toolbar, created in InitializeToolBar and saved
    ''' under fRegistrySubkey_InToolbar, so a choice made on the toolbar doesn't change the ribbon's
    ''' selection.
    ''' </summary>
    Dim AddinLib_InToolbar As CommonLibrary

    Private fXlateHelper As LVXHELPERLib.XlateHelper
    ''' <summary>
    ''' Queried in InitializeToolBar to choose the width divisor of the combo boxes; since it is
    ''' created in RequestService, the toolbar code relies on the ribbon having been requested
    ''' first.
    ''' </summary>
    Private fVBAHelper As LVXHELPERLib.VBAHelper

    ''' <summary>
    ''' Office asks for extension services by GUID; only the ribbon request is answered here, and
    ''' every other GUID goes to the base class. The ribbon and its supporting objects are built on
    ''' the first request, and later requests return that same instance.
    ''' </summary>
    Protected Overrides Function RequestService(ByVal serviceGuid As System.Guid) As Object
        ' To support the Ribbon extensibility object, it needs to be returned 
        ' when the Ribbon's GUID is passed in.
        If serviceGuid = GetType(Microsoft.Office.Core.IRibbonExtensibility).GUID Then
            If Me.ribbon Is Nothing Then
                AddinLib = New CommonLibrary
                fXlateHelper = New LVXHELPERLib.XlateHelperClass
                fVBAHelper = New LVXHELPERLib.VBAHelperClass
                Me.ribbon = New OutlookRibbon(Me)
            End If

            Return Me.ribbon
        End If

        Return MyBase.RequestService(serviceGuid)
    End Function
#End Region

#Region "ToolBar"
#Region "Variables"
    ''' <summary>
    ''' g_CommandBars is the active explorer's bar collection captured at startup; TerminateToolBar
    ''' searches it again by name to delete the bar.
    ''' </summary>
    Dim g_CommandBars As Microsoft.Office.Core.CommandBars
    Dim g_CommandBar As Microsoft.Office.Core.CommandBar
    ''' <summary>
    ''' WithEvents lets the Handles clauses below receive Change and Click events. Either
    ''' g_ComboEngine or the source and target pair is created, never both, so only the handlers of
    ''' the created controls can fire.
    ''' </summary>
    Dim WithEvents g_ComboEngine As Microsoft.Office.Core.CommandBarComboBox
    Dim WithEvents g_ComboSource As Microsoft.Office.Core.CommandBarComboBox
    Dim WithEvents g_ComboTarget As Microsoft.Office.Core.CommandBarComboBox
    Dim WithEvents g_ComboStyle As Microsoft.Office.Core.CommandBarComboBox
    Dim WithEvents g_BtnTransOver As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents g_BtnTransInsert As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents g_BtnTransViewer As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents g_BtnDictViewer As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents g_BtnSrchTrans As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents g_BtnAgentSpeech As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents g_BtnStyleManager As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents g_BtnAddinHelp As Microsoft.Office.Core.CommandBarButton
    ''' <summary>
    ''' Last enable state given to the translation buttons; ChangeEnginePair compares against it so
    ''' the buttons are touched only when availability changes.
    ''' </summary>
    Dim IsEngineEnable As Boolean

    ''' <summary>
    ''' Identifies the bar: InitializeToolBar reuses a bar with this name left from an earlier
    ''' session, and TerminateToolBar deletes the bar found by it.
    ''' </summary>
    Const fToolBarName As String = "コリャ英和！2014"
    ''' <summary>
    ''' Subkey under which the toolbar library's engine state is loaded at startup and saved on
    ''' teardown, kept apart from fRegistrySubkey.
    ''' </summary>
    Const fRegistrySubkey_InToolbar As String = "Outlook 2007\ToolBar"
    ''' <summary>
    ''' Message texts shown with AddinName as the caption. The ones passed to
    ''' GetSelectedText_InToolbar as arguments let one method serve both the translation assistant
    ''' button and the speech button.
    ''' </summary>
    Const ERROR_NO_SELITEM As String = "翻訳するアイテムを選択してください。"
    Const ERROR_NO_SELTEXT As String = "翻訳するテキストを選択してください。"
    Const ERROR_NOT_ITEMS As String = "複数のアイテムを同時に翻訳することはできません。"
    Const ERROR_NOT_TRANS_ITEM As String = "メッセージ,RSS,投稿,予定,連絡先,仕事,メモ以外は翻訳できません。"
    Const ERROR_NOT_TRANS_TEXT As String = "テキスト形式かリッチテキスト形式以外のテキストは翻訳できません。"
    Const ERROR_TRANSLATION As String = "翻訳に失敗しました。"
    Const ERROR_EXECUTE_ As String = "の起動に失敗しました。"
    Const ERROR_SHOW_ As String = "の表示に失敗しました。"
    Const ERROR_NO_SELITEM_SP As String = "読み上げるアイテムを選択してください。"
    Const ERROR_NOT_SPEECH_TEXT As String = "テキスト形式かリッチテキスト形式以外のテキストは読み上げできません。"
    Const ERROR_NOT_SPEECH_ITEMS As String = "複数のアイテムを同時に読み上げることはできません。"
#End Region

    ''' <summary>
    ''' Guards the two translate buttons before TranslateSelItems runs. No explorer gives False
    ''' without a message, and an empty selection shows a message and gives False. A selection of
    ''' any size passes here and is checked further in TranslateSelItems.
    ''' </summary>
    Private Function IsExplorerOpen_InToolbar() As Boolean

        If Me.Application.ActiveExplorer() Is Nothing Then
            Return False
        End If

        Dim bFlag As Boolean = True

        On Error Resume Next
        If Me.Application.ActiveExplorer().Selection Is Nothing Or Me.Application.ActiveExplorer().Selection.Count = 0 Then
            MsgBox(ERROR_NO_SELITEM, MsgBoxStyle.Information, AddinName)
            bFlag = False
        Else
        End If

        Return bFlag


    End Function

    ''' <summary>
    ''' True whenever an explorer is active; nothing else is examined.
    ''' </summary>
    Private Function IsDocumentOpen_InToolbar() As Boolean
        If Me.Application.ActiveExplorer() IsNot Nothing Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Accepts mail, appointment, contact, task, note and post items, judged by the value of the
    ''' item's Class property. Every other class, such as a meeting request, is refused.
    ''' </summary>
    Private Function IsTranslateItem_InToolbar(ByVal nType As Long) As Boolean

        If nType = OlObjectClass.olMail _
        Or nType = OlObjectClass.olAppointment _
        Or nType = OlObjectClass.olContact _
        Or nType = OlObjectClass.olTask _
        Or nType = OlObjectClass.olNote _
        Or nType = OlObjectClass.olPost Then

            Return True

        Else

            Return False

        End If

    End Function

    ''' <summary>
    ''' Returns the Body of the single selected explorer item. The three arguments are the message
    ''' texts for no selection, more than one item, and an item of a class IsTranslateItem_InToolbar
    ''' refuses. Each of these cases shows its text and returns "". Callers treat "" as nothing to
    ''' do, so an allowed item with an empty body also leads to no action.
    ''' </summary>
    Private Function GetSelectedText_InToolbar(ByVal noItem As String _
                                               , ByVal manyItems As String _
                                               , ByVal notItems As String) As String

        On Error Resume Next

        Dim strSelText As String = ""

        Dim selTrans As Outlook.Selection = Me.Application.ActiveExplorer().Selection

        If selTrans Is Nothing Or selTrans.Count = 0 Then

            MsgBox(noItem, MsgBoxStyle.Information, AddinName)
            Return strSelText

        End If

        If selTrans.Count > 1 Then

            MsgBox(manyItems, MsgBoxStyle.Information, AddinName)
            Return strSelText

        End If

        If Not IsTranslateItem_InToolbar(selTrans.Item(1).Class) Then

            MsgBox(notItems, MsgBoxStyle.Information, AddinName)
            Return strSelText

        End If

        ' Selection is 1-based, so Item(1) is the one selected item here.
        strSelText = selTrans.Item(1).Body

        Return strSelText

    End Function

    ''' <summary>
    ''' Builds the explorer bar. The library state is loaded, and engines and styles initialised,
    ''' before any control is added, because the layout and the enable states read that state.
    ''' Returns False with no bar built when Outlook has no active explorer; the library instance
    ''' exists by then, so TerminateToolBar can still save it.
    ''' </summary>
    Private Function InitializeToolBar() As Boolean

        AddinLib_InToolbar = New AddinCommonLibrary.CommonLibrary
        AddinLib_InToolbar.LoadEngineStatus(fRegistrySubkey_InToolbar)

        InitializeEngines_InToolbar()
        InitializeStyles_InToolbar()

        ' Cached so ChangeEnginePair can later tell whether availability changed.
        IsEngineEnable = AddinLib_InToolbar.EngineAvailable

        Dim oCommandBar As Microsoft.Office.Core.CommandBar
        Dim nBarWidthMag As Integer
        Dim nNumberOfEngines As Integer
        ' Supplies each control's type, key, caption, style, parameter and group flag by index.
        ' Index 0 is the single pair combo, 1 and 2 are the source and target combos, 3 is the
        ' style combo, and 4 to 11 are the buttons in bar order.
        Dim oToolBarAtribute As New ToolBarAtribute

        ' Outlook started only to show an item has no explorer, and so no toolbar.
        If Me.Application.ActiveExplorer() Is Nothing Then
            Return False
        End If
        g_CommandBars = Me.Application.ActiveExplorer.CommandBars
        ' A bar with this name that survives from a previous session is reused rather than added a
        ' second time.
        For Each oCommandBar In g_CommandBars
            If oCommandBar.Name = fToolBarName Then
                g_CommandBar = oCommandBar
                ' Deleting the first control each time empties the bar; deleting while
                ' enumerating would skip every other control.
                Do While g_CommandBar.Controls.Count > 0
                    g_CommandBar.Controls(1).Delete()
                Loop
            End If
        Next
        ' A new bar is added at the top of the explorer only when no bar with this name was found.
        If g_CommandBar Is Nothing Then
            g_CommandBar = g_CommandBars.Add(fToolBarName, _
                                             Microsoft.Office.Core.MsoBarPosition.msoBarTop, ,)
        End If

        ' When the helper reports true, each combo's visible width is halved while its drop-down
        ' list keeps the full width: 120 / 2 gives a source box 60 wide with a list 120 wide.
        If fVBAHelper.GetIsVistaEaro() Then
            nBarWidthMag = 2
        Else
            nBarWidthMag = 1
        End If
        ' More than two engine pairs switch the layout to separate source and target combos; with
        ' one or two pairs, a single combo lists the pairs themselves.
        If GetEnginePairCount_InToolbar() > 2 Then
            g_ComboSource = g_CommandBar.Controls.Add(oToolBarAtribute.ControlTypes(1), , oToolBarAtribute.ControlKeys(1), , )
            With g_ComboSource
                .Caption = oToolBarAtribute.ControlCaptions(1)
                .Tag = oToolBarAtribute.ControlKeys(1)
                .Style = oToolBarAtribute.ControlStyles(1)
                .Parameter = oToolBarAtribute.ControlParams(1)
                .BeginGroup = oToolBarAtribute.ControlBeginGroups(1)
                .Width = 120 / nBarWidthMag
                .DropDownWidth = 120
            End With

            g_ComboTarget = g_CommandBar.Controls.Add(oToolBarAtribute.ControlTypes(2), , oToolBarAtribute.ControlKeys(2), , )
            With g_ComboTarget
                .Caption = oToolBarAtribute.ControlCaptions(2)
                .Tag = oToolBarAtribute.ControlKeys(2)
                .Style = oToolBarAtribute.ControlStyles(2)
                .Parameter = oToolBarAtribute.ControlParams(2)
                .BeginGroup = oToolBarAtribute.ControlBeginGroups(2)
                .Width = 120 / nBarWidthMag
                .DropDownWidth = 120
            End With
        Else
            g_ComboEngine = g_CommandBar.Controls.Add(oToolBarAtribute.ControlTypes(0), , oToolBarAtribute.ControlKeys(0), , )
            With g_ComboEngine
                .Caption = oToolBarAtribute.ControlCaptions(0)
                .Tag = oToolBarAtribute.ControlKeys(0)
                .Style = oToolBarAtribute.ControlStyles(0)
                .Parameter = oToolBarAtribute.ControlParams(0)
                .BeginGroup = oToolBarAtribute.ControlBeginGroups(0)
                .Width = 140 / nBarWidthMag
                .DropDownWidth = 140
            End With
        End If

        g_ComboStyle = g_CommandBar.Controls.Add(oToolBarAtribute.ControlTypes(3), , oToolBarAtribute.ControlKeys(3), , )
        With g_ComboStyle
            .Caption = oToolBarAtribute.ControlCaptions(3)
            .Tag = oToolBarAtribute.ControlKeys(3)
            .Style = oToolBarAtribute.ControlStyles(3)
            .Parameter = oToolBarAtribute.ControlParams(3)
            .BeginGroup = oToolBarAtribute.ControlBeginGroups(3)
            .Width = 140 / nBarWidthMag
            .DropDownWidth = 140
        End With

        ' The translate, viewer, dictionary, search and style manager buttons follow engine
        ' availability. The speech button follows its own flag, and the help button is never
        ' disabled.
        g_BtnTransOver = g_CommandBar.Controls.Add(oToolBarAtribute.ControlTypes(4), , oToolBarAtribute.ControlKeys(4), , )
        With g_BtnTransOver
            .Caption = oToolBarAtribute.ControlCaptions(4)
            .Tag = oToolBarAtribute.ControlKeys(4)
            .Style = oToolBarAtribute.ControlStyles(4)
            .Parameter = oToolBarAtribute.ControlParams(4)
            .BeginGroup = oToolBarAtribute.ControlBeginGroups(4)
            .Picture = PictureConverter.ResourcePictureDisp("TransOver")
            .Enabled = IsEngineEnable
        End With

        g_BtnTransInsert = g_CommandBar.Controls.Add(oToolBarAtribute.ControlTypes(5), , oToolBarAtribute.ControlKeys(5), , )
        With g_BtnTransInsert
            .Caption = oToolBarAtribute.ControlCaptions(5)
            .Tag = oToolBarAtribute.ControlKeys(5)
            .Style = oToolBarAtribute.ControlStyles(5)
            .Parameter = oToolBarAtribute.ControlParams(5)
            .BeginGroup = oToolBarAtribute.ControlBeginGroups(5)
            .Picture = PictureConverter.ResourcePictureDisp("TransInsert")
            .Enabled = IsEngineEnable
        End With

        g_BtnTransViewer = g_CommandBar.Controls.Add(oToolBarAtribute.ControlTypes(6), , oToolBarAtribute.ControlKeys(6), , )
        With g_BtnTransViewer
            .Caption = oToolBarAtribute.ControlCaptions(6)
            .Tag = oToolBarAtribute.ControlKeys(6)
            .Style = oToolBarAtribute.ControlStyles(6)
            .Parameter = oToolBarAtribute.ControlParams(6)
            .BeginGroup = oToolBarAtribute.ControlBeginGroups(6)
            .Picture = PictureConverter.ResourcePictureDisp("SendToTA")
            .Enabled = IsEngineEnable
        End With

        g_BtnDictViewer = g_CommandBar.Controls.Add(oToolBarAtribute.ControlTypes(7), , oToolBarAtribute.ControlKeys(7), , )
        With g_BtnDictViewer
            .Caption = oToolBarAtribute.ControlCaptions(7)
            .Tag = oToolBarAtribute.ControlKeys(7)
            .Style = oToolBarAtribute.ControlStyles(7)
            .Parameter = oToolBarAtribute.ControlParams(7)
            .BeginGroup = oToolBarAtribute.ControlBeginGroups(7)
            .Picture = PictureConverter.ResourcePictureDisp("DictionaryViewer")
            .Enabled = IsEngineEnable
        End With

        g_BtnSrchTrans = g_CommandBar.Controls.Add(oToolBarAtribute.ControlTypes(8), , oToolBarAtribute.ControlKeys(8), , )
        With g_BtnSrchTrans
            .Caption = oToolBarAtribute.ControlCaptions(8)
            .Tag = oToolBarAtribute.ControlKeys(8)
            .Style = oToolBarAtribute.ControlStyles(8)
            .Parameter = oToolBarAtribute.ControlParams(8)
            .BeginGroup = oToolBarAtribute.ControlBeginGroups(8)
            .Picture = PictureConverter.ResourcePictureDisp("SearchTranslation")
            .Enabled = IsEngineEnable
        End With

        g_BtnAgentSpeech = g_CommandBar.Controls.Add(oToolBarAtribute.ControlTypes(9), , oToolBarAtribute.ControlKeys(9), , )
        With g_BtnAgentSpeech
            .Caption = oToolBarAtribute.ControlCaptions(9)
            .Tag = oToolBarAtribute.ControlKeys(9)
            .Style = oToolBarAtribute.ControlStyles(9)
            .Parameter = oToolBarAtribute.ControlParams(9)
            .BeginGroup = oToolBarAtribute.ControlBeginGroups(9)
            .Picture = PictureConverter.ResourcePictureDisp("AddinSpeech")
            .Enabled = IsAgentSpeech_InToolbar()
        End With

        g_BtnStyleManager = g_CommandBar.Controls.Add(oToolBarAtribute.ControlTypes(10), , oToolBarAtribute.ControlKeys(10), , )
        With g_BtnStyleManager
            .Caption = oToolBarAtribute.ControlCaptions(10)
            .Tag = oToolBarAtribute.ControlKeys(10)
            .Style = oToolBarAtribute.ControlStyles(10)
            .Parameter = oToolBarAtribute.ControlParams(10)
            .BeginGroup = oToolBarAtribute.ControlBeginGroups(10)
            .Picture = PictureConverter.ResourcePictureDisp("StyleManager")
            .Enabled = IsEngineEnable
        End With

        g_BtnAddinHelp = g_CommandBar.Controls.Add(oToolBarAtribute.ControlTypes(11), , oToolBarAtribute.ControlKeys(11), , )
        With g_BtnAddinHelp
            .Caption = oToolBarAtribute.ControlCaptions(11)
            .Tag = oToolBarAtribute.ControlKeys(11)
            .Style = oToolBarAtribute.ControlStyles(11)
            .Parameter = oToolBarAtribute.ControlParams(11)
            .BeginGroup = oToolBarAtribute.ControlBeginGroups(11)
            .Picture = PictureConverter.ResourcePictureDisp("AddinHelp")
        End With

        g_CommandBar.Visible = True
        ' The bar is made visible first, then its Protection is set to the single flag value 2 ^
        ' 5, which is 32.
        g_CommandBar.Protection = 2 ^ 5

        ' Combo entries are filled only after all controls exist. Library indexes are 0-based and
        ' CommandBarComboBox list indexes 1-based, so item i shows name i - 1, and a saved
        ' selection s becomes ListIndex s + 1. For example, a saved source of 0 selects the first
        ' entry.
        nNumberOfEngines = GetEnginePairCount_InToolbar()
        If nNumberOfEngines > 2 Then
            Dim i As Integer

            For i = 1 To GetEngineSourceCount_InToolbar()
                ' Each source name gets one fixed suffix and each target name another.
                g_ComboSource.AddItem(GetEngineSourceName_InToolbar(i - 1) & "から", i)
            Next
            For i = 1 To GetEngineTargetCount_InToolbar()
                g_ComboTarget.AddItem(GetEngineTargetName_InToolbar(i - 1) & "へ", i)
            Next
            g_ComboSource.ListIndex = GetSelectedEngineSource_InToolbar() + 1
            g_ComboTarget.ListIndex = GetSelectedEngineTarget_InToolbar() + 1
        Else
            ' With two pairs both are listed; with one pair only the first is listed.
            g_ComboEngine.AddItem(GetEnginePairName_InToolbar(0), 1)
            If nNumberOfEngines > 1 Then
                g_ComboEngine.AddItem(GetEnginePairName_InToolbar(1), 2)
            End If
            g_ComboEngine.ListIndex = GetSelectedEnginePair_InToolbar() + 1
        End If
        ' SetStyleList_InToolbar selects the first style; the next line then replaces that with
        ' the saved style.
        SetStyleList_InToolbar()
        g_ComboStyle.ListIndex = GetSelectedEngineStyle_InToolbar() + 1

        Return True
    End Function

    ''' <summary>
    ''' Saves the toolbar settings, then deletes the bar, which is rebuilt at the next startup. It
    ''' runs both when the first explorer closes and at shutdown; a bar that is already deleted,
    ''' or was never built, is left alone.
    ''' </summary>
    Private Function TerminateToolBar() As Boolean

        ' The state is saved before the Nothing check, so it is written on every call. That
        ' includes the second call at shutdown, after the explorer's Close already removed the
        ' bar.
        AddinLib_InToolbar.SaveEngineStatus(fRegistrySubkey_InToolbar)
        If g_CommandBar Is Nothing Then
            Return True
        End If
        g_CommandBar.Visible = False

        Dim oCommandBar As Microsoft.Office.Core.CommandBar
        ' The bar is looked up again by name in the collection captured at startup, and only the
        ' first match is deleted.
        For Each oCommandBar In g_CommandBars
            If oCommandBar.Name = fToolBarName Then
                oCommandBar.Delete()
                Exit For
            End If
        Next
        ' Clearing the field is what makes a later call return right after saving.
        g_CommandBar = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Rebuilds the style combo from the library's current style list. With no styles the combo is
    ''' hidden; otherwise it is shown and set to its first entry. Only the combo's display changes
    ''' here; the library's style selection is not set by this method.
    ''' </summary>
    Private Sub SetStyleList_InToolbar()
        Dim i As Integer

        g_ComboStyle.Clear()
        Dim nStyleCount As Integer = GetEngineStyleCount_InToolbar()
        For i = 1 To nStyleCount
            g_ComboStyle.AddItem(GetEngineStyleName_InToolbar(i - 1), i)
        Next

        If nStyleCount > 0 Then
            g_ComboStyle.Visible = True
            g_ComboStyle.ListIndex = 1
        Else
            g_ComboStyle.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Runs after any pair, source or target change. Styles depend on the engine selection, so they
    ''' are reloaded and the combo is rebuilt, which resets it to the first style. The buttons that
    ''' follow availability are updated only when it differs from IsEngineEnable; the speech and
    ''' help buttons stay as they were.
    ''' </summary>
    Private Sub ChangeEnginePair()
        InitializeStyles_InToolbar()
        SetStyleList_InToolbar()
        Dim isTranslateEnable As Boolean = AddinLib_InToolbar.EngineAvailable
        If IsEngineEnable <> isTranslateEnable Then
            With g_BtnTransOver
                .Enabled = isTranslateEnable
            End With

            With g_BtnTransInsert
                .Enabled = isTranslateEnable
            End With

            With g_BtnTransViewer
                .Enabled = isTranslateEnable
            End With

            With g_BtnDictViewer
                .Enabled = isTranslateEnable
            End With

            With g_BtnSrchTrans
                .Enabled = isTranslateEnable
            End With

            With g_BtnStyleManager
                .Enabled = isTranslateEnable
            End With

            IsEngineEnable = isTranslateEnable
        End If
    End Sub

    ''' <summary>
    ''' Thin wrappers over the toolbar library instance. The Settings region below has same-named
    ''' counterparts without the suffix that go to AddinLib, so the two front ends keep separate
    ''' selections.
    ''' </summary>
    Public Function InitializeEngines_InToolbar() As Boolean
        Return AddinLib_InToolbar.InitializeEngines(False)
    End Function

    Public Function InitializeStyles_InToolbar() As Boolean
        Return AddinLib_InToolbar.InitializeStyles()
    End Function

    Public Function IsAgentSpeech_InToolbar() As Boolean
        Return AddinLib_InToolbar.AgentSpeechEnabled
    End Function

    Public Function GetEnginePairCount_InToolbar() As Integer
        Return AddinLib_InToolbar.EnginePairCount
    End Function

    Public Function GetEnginePairName_InToolbar(ByVal index As Integer) As String
        Return AddinLib_InToolbar.GetEnginePairName(index)
    End Function

    Public Function GetSelectedEnginePair_InToolbar() As Integer
        Return AddinLib_InToolbar.SelectedEnginePair
    End Function

    Public Sub SetEnginePairIndex_InToolbar(ByVal selectedIndex As Integer)
        AddinLib_InToolbar.SetEnginePairIndex(selectedIndex)
    End Sub

    Public Function GetEngineSourceCount_InToolbar() As Integer
        Return AddinLib_InToolbar.EngineSourceCount
    End Function

    Public Function GetEngineSourceName_InToolbar(ByVal index As Integer) As String
        Return AddinLib_InToolbar.GetEngineSourceName(index)
    End Function

    Public Function GetSelectedEngineSource_InToolbar() As Integer
        Return AddinLib_InToolbar.SelectedEngineSource
    End Function

    Public Sub SetEngineSourceIndex_InToolbar(ByVal selectedIndex As Integer)
        AddinLib_InToolbar.SetEngineSourceIndex(selectedIndex)
    End Sub

    Public Function GetEngineTargetCount_InToolbar() As Integer
        Return AddinLib_InToolbar.EngineTargetCount
    End Function

    Public Function GetEngineTargetName_InToolbar(ByVal index As Integer) As String
        Return AddinLib_InToolbar.GetEngineTargetName(index)
    End Function

    Public Function GetSelectedEngineTarget_InToolbar() As Integer
        Return AddinLib_InToolbar.SelectedEngineTarget
    End Function

    Public Sub SetEngineTargetIndex_InToolbar(ByVal selectedIndex As Integer)
        AddinLib_InToolbar.SetEngineTargetIndex(selectedIndex)
    End Sub

    Public Function GetEngineStyleCount_InToolbar() As Integer
        Return AddinLib_InToolbar.EngineStyleCount
    End Function

    Public Function GetEngineStyleName_InToolbar(ByVal index As Integer) As String
        Return AddinLib_InToolbar.GetEngineStyleName(index)
    End Function

    Public Function GetSelectedEngineStyle_InToolbar() As Integer
        Return AddinLib_InToolbar.SelectedEngineStyle
    End Function

    Public Sub SetEngineStyleIndex_InToolbar(ByVal selectedIndex As Integer)
        AddinLib_InToolbar.SetEngineStyleIndex(selectedIndex)
    End Sub


    ''' <summary>
    ''' Translates one item into a new copy and shows it; the original item is not changed. With
    ''' bBoth False the copy's body is only the translation; with True it is the trimmed original, a
    ''' blank line, then the translation. An empty body skips the engine, so the copy gets an empty
    ''' body or the original followed by two line breaks. Any error jumps to Err_Sub and ends the
    ''' method without a message.
    ''' </summary>
    Public Sub TranslateItem(ByVal itemSource As Object, ByVal bBoth As Boolean)

        On Error GoTo Err_Sub

        Dim sTrans As String = ""

        If itemSource.Body <> "" Then
            sTrans = AddinLib_InToolbar.SyncTranslate(itemSource.Body)
            ' A cancel during the engine call leaves no copy behind, since the copy is made only
            ' after this check.
            If AddinLib_InToolbar.IsCancel() Then
                Exit Sub
            End If
        End If

        Dim itemCopy As Object
        itemCopy = itemSource.Copy

        ' Notes get only the new body. Other items also get a bracketed subject prefix: the one
        ' character after " to " in the current pair name. For a pair named "English to Japanese",
        ' InStr finds " to " at 8, Mid takes character 12, and the subject "Hello" becomes
        ' "[J]Hello". Without " to ", Pos is 0 and the fourth character is taken.
        Select Case itemSource.Class
            Case Is = OlObjectClass.olNote
                If bBoth Then
                    itemCopy.Body = Trim(itemSource.Body) & vbCrLf & vbCrLf & sTrans
                Else
                    itemCopy.Body = sTrans
                End If
            Case Else
                Dim Pos As Integer

                Pos = InStr(1, AddinLib_InToolbar.CurrentEnginePair, " to ", vbTextCompare)
                itemCopy.Subject = "[" & Mid(AddinLib_InToolbar.CurrentEnginePair, Pos + 4, 1) & "]" & Trim(itemSource.Subject)
                If bBoth Then
                    itemCopy.Body = Trim(itemSource.Body) & vbCrLf & vbCrLf & sTrans
                Else
                    itemCopy.Body = sTrans
                End If
        End Select

        ' The copy is saved and then opened in its own window.
        itemCopy.Save()
        itemCopy.Display()

        itemCopy = Nothing

Exit_Sub:
        Exit Sub

Err_Sub:
        Resume Exit_Sub

    End Sub

    ''' <summary>
    ''' Translates every item of an explorer selection. All items are checked before any work
    ''' starts, so one unsupported item stops the whole batch with a message and nothing is
    ''' translated. One cancel dialog covers the batch. The cancel flag is read after each item, so
    ''' a cancel stops before the next item, and copies already made remain.
    ''' </summary>
    Public Sub TranslateSelItems(ByVal selItems As Outlook.Selection, ByVal bBoth As Boolean)

        On Error Resume Next

        If selItems Is Nothing Or selItems.Count = 0 Then

            MsgBox(ERROR_NO_SELITEM, MsgBoxStyle.Information, AddinName)
            Exit Sub

        End If

        Dim i As Long
        For i = 1 To selItems.Count
            If Not IsTranslateItem_InToolbar(selItems.Item(i).Class) Then
                MsgBox(ERROR_NOT_TRANS_ITEM, MsgBoxStyle.Information, AddinName)
                Exit Sub
            End If
        Next

        AddinLib_InToolbar.ShowCancelDialog()
        For i = 1 To selItems.Count
            TranslateItem(selItems.Item(i), bBoth)
            If AddinLib_InToolbar.IsCancel() Then
                Exit For
            End If
        Next
        AddinLib_InToolbar.HideCancelDialog()

    End Sub

    ''' <summary>
    ''' Combo list indexes are 1-based and library indexes 0-based, hence the - 1: the second entry
    ''' selects pair 1.
    ''' </summary>
    Private Sub g_ComboEngine_Change(ByVal Ctrl As Microsoft.Office.Core.CommandBarComboBox) Handles g_ComboEngine.Change
        SetEnginePairIndex_InToolbar(Ctrl.ListIndex - 1)
        ChangeEnginePair()
    End Sub

    ''' <summary>
    ''' Source and target changes go through the same refresh as a pair change.
    ''' </summary>
    Private Sub g_ComboSource_Change(ByVal Ctrl As Microsoft.Office.Core.CommandBarComboBox) Handles g_ComboSource.Change
        SetEngineSourceIndex_InToolbar(Ctrl.ListIndex - 1)
        ChangeEnginePair()
    End Sub

    Private Sub g_ComboTarget_Change(ByVal Ctrl As Microsoft.Office.Core.CommandBarComboBox) Handles g_ComboTarget.Change
        SetEngineTargetIndex_InToolbar(Ctrl.ListIndex - 1)
        ChangeEnginePair()
    End Sub

    ''' <summary>
    ''' A style change only stores the index; neither the style list nor the buttons are refreshed.
    ''' </summary>
    Private Sub g_ComboStyle_Change(ByVal Ctrl As Microsoft.Office.Core.CommandBarComboBox) Handles g_ComboStyle.Change
        SetEngineStyleIndex_InToolbar(Ctrl.ListIndex - 1)
    End Sub

    ''' <summary>
    ''' Overwrite button: each copy holds only the translation.
    ''' </summary>
    Private Sub g_BtnTransOver_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnTransOver.Click
        If Not IsExplorerOpen_InToolbar() Then Exit Sub
        TranslateSelItems(Me.Application.ActiveExplorer().Selection, False)
    End Sub

    ''' <summary>
    ''' Insert button: each copy holds the original followed by the translation.
    ''' </summary>
    Private Sub g_BtnTransInsert_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnTransInsert.Click
        If Not IsExplorerOpen_InToolbar() Then Exit Sub
        TranslateSelItems(Me.Application.ActiveExplorer().Selection, True)
    End Sub

    ''' <summary>
    ''' Sends the whole body of one selected item to the translation assistant. Nothing happens if
    ''' the selection check fails or the body is empty.
    ''' </summary>
    Private Sub g_BtnTransViewer_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnTransViewer.Click
        Dim strTransText As String

        strTransText = GetSelectedText_InToolbar(ERROR_NO_SELITEM, ERROR_NOT_ITEMS, ERROR_NOT_TRANS_ITEM)
        If strTransText.Length > 0 Then
            AddinLib_InToolbar.LaunchTranslationAssistant(strTransText)
        End If
    End Sub

    ''' <summary>
    ''' The dictionary, search and style manager buttons launch with an empty string, so they open
    ''' without any text from the selection.
    ''' </summary>
    Private Sub g_BtnDictViewer_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnDictViewer.Click
        AddinLib_InToolbar.LaunchDictionaryViewer("")
    End Sub

    Private Sub g_BtnSrchTrans_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnSrchTrans.Click
        AddinLib_InToolbar.LaunchSearchTranslation("")
    End Sub

    ''' <summary>
    ''' Speech reads the body of one selected item, with speech-specific messages for each failure
    ''' case.
    ''' </summary>
    Private Sub g_BtnAgentSpeech_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnAgentSpeech.Click
        Dim strSpeechText As String

        strSpeechText = GetSelectedText_InToolbar(ERROR_NO_SELITEM_SP, ERROR_NOT_SPEECH_ITEMS, ERROR_NOT_SPEECH_TEXT)
        If strSpeechText.Length > 0 Then
            AddinLib_InToolbar.LaunchAddinSpeech(strSpeechText)
        End If
    End Sub

    Private Sub g_BtnStyleManager_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnStyleManager.Click
        AddinLib_InToolbar.LaunchStyleManager("")
    End Sub

    ''' <summary>
    ''' Uses AddinLib, the ribbon's library, with the top help page; the ribbon-side LaunchHtmlHelp
    ''' opens the item page instead.
    ''' </summary>
    Private Sub g_BtnAddinHelp_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles g_BtnAddinHelp.Click
        AddinLib.LaunchHtmlHelp(fHtmlHelpFile, fHelpContents_top)
    End Sub
#End Region

    ''' <summary>
    ''' Storing the first explorer in a WithEvents field subscribes to its Close event, which tears
    ''' the toolbar down. With no explorer open nothing is stored, and only shutdown removes the
    ''' bar.
    ''' </summary>
    Private Sub ThisAddIn_Startup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Startup

        InitializeToolBar()

        '---get the first Explorer to handle its Close event
        If Application.Explorers.Count > 0 Then
            g_MyExplorer = Application.Explorers.Item(1)
        End If

    End Sub


    ''' <summary>
    ''' Saves the ribbon library's state under its own subkey. TerminateToolBar then saves the
    ''' toolbar library's state and removes the bar if it is still present.
    ''' </summary>
    Private Sub ThisAddIn_Shutdown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shutdown

        AddinLib.SaveEngineStatus(fRegistrySubkey)
        TerminateToolBar()

    End Sub


#Region "Explorer Events"
    Private WithEvents g_MyExplorer As Outlook.Explorer
    ''' <summary>
    ''' Can fire before Outlook shuts down; TerminateToolBar is written so that the second call at
    ''' shutdown only saves state.
    ''' </summary>
    Private Sub g_MyExplorer_Close() Handles g_MyExplorer.Close
        TerminateToolBar()
    End Sub
#End Region

#Region "Constants"
    ''' <summary>
    ''' Subkey for the ribbon library's state, read by LoadSettings and written at shutdown.
    ''' </summary>
    Const fRegistrySubkey As String = "Outlook 2007\Ribbon"
    ''' <summary>
    ''' Help file shared by both front ends: the toolbar help button opens the top page, and the
    ''' ribbon's LaunchHtmlHelp opens the item page.
    ''' </summary>
    Const fHtmlHelpFile As String = "\K15ad_outlook.chm"
    Const fHelpContents_top As String = "html/office/outlook/top_2007.htm"
    Const fHelpContents_item As String = "html/office/outlook/item_2007.htm"
    Const lvxCodeInlineShape As Integer = 1
    Const lvxCodeFootnote As Integer = 2
    Const lvxCodeComment As Integer = 5
    ''' <summary>
    ''' Character codes as Word reports them in text. EntryTransBlock treats 9 as a space and keeps
    ''' 11, a manual line break, inside a block. Code 13, the paragraph mark, is not among its
    ''' accepted codes, so it closes the block.
    ''' </summary>
    Const lvxCodeTAB As Integer = 9
    Const lvxCodeCR As Integer = 11
    Const lvxCodeCRLF As Integer = 13
    ''' <summary>
    ''' Caption of every message box shown by this class.
    ''' </summary>
    Const AddinName As String = "コリャ英和！一発翻訳 2014 for Outlook 2007"
    Const ERROR_NO_TEXT As String = "文字列が選択されていません。"
#End Region

#Region "Private Procedures"
    ''' <summary>
    ''' Same test as IsDocumentOpen_InToolbar.
    ''' </summary>
    Private Function IsDocumentOpen() As Boolean
        If Me.Application.ActiveExplorer() IsNot Nothing Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Ribbon-side counterpart of IsTranslateItem_InToolbar; it accepts the same classes except
    ''' post items.
    ''' </summary>
    Private Function IsTranslateItem(ByVal nType As Long) As Boolean

        If nType = OlObjectClass.olMail _
        Or nType = OlObjectClass.olAppointment _
        Or nType = OlObjectClass.olContact _
        Or nType = OlObjectClass.olTask _
        Or nType = OlObjectClass.olNote Then

            Return True

        Else

            Return False

        End If

    End Function

    ''' <summary>
    ''' Reads the selected text from the Word editor of the active inspector. It returns "" with
    ''' a message when there is no document or the selection is collapsed. Callers pass the result
    ''' on even when it is "".
    ''' </summary>
    Private Function GetSelectedText() As String

        On Error Resume Next

        Dim strSelText As String = ""

        If Me.Application.ActiveInspector().WordEditor.Application.ActiveDocument Is Nothing Then

            MsgBox(ERROR_NO_TEXT, MsgBoxStyle.Information, AddinName)
            Return strSelText

        End If

        ' The inspector's WordEditor is the Word document of the open item, and its Application
        ' exposes the Selection read below.
        Dim app As Microsoft.Office.Interop.Word.Application = Me.Application.ActiveInspector().WordEditor.Application

        If app.Selection.Text.Length = 0 Then
            MsgBox(ERROR_NO_TEXT, MsgBoxStyle.Information, AddinName)
            Return strSelText
        End If

        strSelText = app.Selection.Text

        Return strSelText

    End Function
#End Region

#Region "Settings"
    Public Sub LoadSettings()
        AddinLib.LoadEngineStatus(fRegistrySubkey)
    End Sub

#Region "Engines"
    Public Function InitializeEngines() As Boolean
        Return AddinLib.InitializeEngines(False)
    End Function

    Public Function InitializeStyles() As Boolean
        Return AddinLib.InitializeStyles()
    End Function

    Public Function IsEngineAvailable() As Boolean
        Return AddinLib.EngineAvailable
    End Function

    Public Function IsAgentSpeech() As Boolean
        Return AddinLib.AgentSpeechEnabled
    End Function

    Public Function GetEnginePairCount() As Integer
        Return AddinLib.EnginePairCount
    End Function

    Public Function GetEnginePairName(ByVal index As Integer) As String
        Return AddinLib.GetEnginePairName(index)
    End Function

    Public Function GetSelectedEnginePair() As Integer
        Return AddinLib.SelectedEnginePair
    End Function

    Public Sub SetEnginePairIndex(ByVal selectedIndex As Integer)
        AddinLib.SetEnginePairIndex(selectedIndex)
    End Sub

    Public Function GetEngineSourceCount() As Integer
        Return AddinLib.EngineSourceCount
    End Function

    Public Function GetEngineSourceName(ByVal index As Integer) As String
        Return AddinLib.GetEngineSourceName(index)
    End Function

    Public Function GetSelectedEngineSource() As Integer
        Return AddinLib.SelectedEngineSource
    End Function

    Public Sub SetEngineSourceIndex(ByVal selectedIndex As Integer)
        AddinLib.SetEngineSourceIndex(selectedIndex)
    End Sub

    Public Function GetEngineTargetCount() As Integer
        Return AddinLib.EngineTargetCount
    End Function

    Public Function GetEngineTargetName(ByVal index As Integer) As String
        Return AddinLib.GetEngineTargetName(index)
    End Function

    Public Function GetSelectedEngineTarget() As Integer
        Return AddinLib.SelectedEngineTarget
    End Function

    Public Sub SetEngineTargetIndex(ByVal selectedIndex As Integer)
        AddinLib.SetEngineTargetIndex(selectedIndex)
    End Sub

    Public Function GetEngineStyleCount() As Integer
        Return AddinLib.EngineStyleCount
    End Function

    Public Function GetEngineStyleName(ByVal index As Integer) As String
        Return AddinLib.GetEngineStyleName(index)
    End Function

    Public Function GetSelectedEngineStyle() As Integer
        Return AddinLib.SelectedEngineStyle
    End Function

    Public Sub SetEngineStyleIndex(ByVal selectedIndex As Integer)
        AddinLib.SetEngineStyleIndex(selectedIndex)
    End Sub
#End Region
#End Region

#Region "Translation Function"
#Region "Member Variables"
    ''' <summary>
    ''' Shared state of one translation run, set by TranslationInpector and the block methods;
    ''' m_wdSelection is the editor selection that NormalTranslate types into.
    ''' </summary>
    Dim m_wdSelection As Microsoft.Office.Interop.Word.Selection
    ''' <summary>
    ''' Range of the current block. It starts as the first collected character and is widened to
    ''' each later one; Nothing means no block has started.
    ''' </summary>
    Dim m_myTransRange As Microsoft.Office.Interop.Word.Range
    ''' <summary>
    ''' Text collected for the current block, after the character mapping in EntryTransBlock.
    ''' </summary>
    Dim m_strSource As String
    ''' <summary>
    ''' Font names requested from the library; an empty destination name falls back to the current
    ''' font in NormalTranslate.
    ''' </summary>
    Dim m_strSrcFont As String
    Dim m_strDstFont As String
    ''' <summary>
    ''' Set to 1 by TermTransBlock when a block range exists; 0, or an empty source, means there is
    ''' nothing to translate.
    ''' </summary>
    Dim m_lTransCount As Integer
    ''' <summary>
    ''' Copied from TranslationInpector's bInsert; chooses between typing over the block and adding
    ''' the translation after it.
    ''' </summary>
    Dim m_bInsert As Boolean
#End Region

#Region "Transration Sub"
    ''' <summary>
    ''' Resets block state. It is called before a run and after each block ends, so the next
    ''' accepted character starts a fresh block.
    ''' </summary>
    Private Sub InitTransBlock()
        m_myTransRange = Nothing
        m_lTransCount = 0
        m_strSource = ""
    End Sub

    ''' <summary>
    ''' Ends the current block. Returns 1 when there is nothing to translate, so the character walk
    ''' goes on; otherwise it returns NormalTranslate's result, where -1 means cancelled and stops
    ''' the walk. A block made only of line breaks in a double-byte source has empty text and is
    ''' skipped.
    ''' </summary>
    Private Function TermTransBlock() As Long
        If (m_myTransRange Is Nothing) Then
            'nop
        Else
            m_lTransCount = 1
        End If

        If m_lTransCount = 0 Or m_strSource = "" Then
            Return 1
        ElseIf m_lTransCount = 1 Then
            Return NormalTranslate()
        End If
    End Function

    ''' <summary>
    ''' Translates the collected block and writes the result into the document. Overwrite mode types
    ''' over the selected block. Insert mode collapses to the block's end and adds a line break plus
    ''' the translation. It returns -1 when the translation was cancelled, and 1 otherwise, even
    ''' when the error path was taken.
    ''' </summary>
    Private Function NormalTranslate() As Long

        On Error GoTo Error_NormalTranslate

        Dim strTrans As String
        Dim r As Microsoft.Office.Interop.Word.Range

        strTrans = AddinLib.SyncTranslate(m_strSource)
        ' A cancel while the engine translates leaves the block as it is.
        If AddinLib.IsCancel() Then
            Return -1
        End If
        ' Targets the library doesn't report as double-byte get a trailing space, which keeps the
        ' translated text apart from whatever follows it.
        If Not AddinLib.IsDoubleBytesLanguage(AddinLib.CurrentEngineTarget) Then
            strTrans = strTrans & " "
        End If

        ' Selecting the block makes m_wdSelection cover it, so the font reads and TypeText below
        ' act on the block.
        m_myTransRange.Select()
        AddinLib.GetSharedFontName(m_strSrcFont, m_strDstFont)

        Dim strCurrentFont As String
        strCurrentFont = m_wdSelection.Font.Name
        If (m_strDstFont = "") Then
            m_strDstFont = strCurrentFont
        End If

        ' The selection takes the size of the first printable character (code 32 or above, or a
        ' negative code), so a leading tab or line break doesn't set the size.
        For Each r In m_wdSelection.Characters()
            If (Asc(r.Text) >= 32) Or (Asc(r.Text) < 0) Then
                m_wdSelection.Font.Size = r.Font.Size
                Exit For
            End If
        Next

        ' Insert mode keeps the source text: the selection collapses to the block's end, and a
        ' manual line break (code 11) plus the translation are typed there, so both stay in one
        ' paragraph. Overwrite mode types the translation over the selected block. In both modes
        ' the destination font applies only to the typed text, and the previous font name is
        ' restored afterwards.
        If m_bInsert Then
            m_wdSelection.Collapse(WdCollapseDirection.wdCollapseEnd)
            m_wdSelection.Font.Name = m_strDstFont
            m_wdSelection.TypeText(Chr(lvxCodeCR) & strTrans)
            m_wdSelection.Font.Name = strCurrentFont
        Else
            m_wdSelection.Font.Name = m_strDstFont
            m_wdSelection.TypeText(strTrans)
            m_wdSelection.Font.Name = strCurrentFont
        End If

        Return 1

' Reached on any error above. The translation is still typed, without font handling, and 1 is
' returned so the walk continues.
Error_NormalTranslate:

        If m_bInsert Then
            m_wdSelection.Collapse(WdCollapseDirection.wdCollapseEnd)
            m_wdSelection.TypeText(Chr(lvxCodeCR) & strTrans)
        Else
            m_wdSelection.TypeText(strTrans)
        End If

        Return 1

    End Function

    ''' <summary>
    ''' Adds one character to the current block, mapped for the source language. Printable
    ''' characters, tabs and manual line breaks join the block; any other control character, such as
    ''' a paragraph mark, ends it, and the block is translated and reset at once. Returns 1 to
    ''' continue, or TermTransBlock's result when a block ended. Example: "H", "i", then code 13
    ''' collect "Hi", and the third call translates it.
    ''' </summary>
    Private Function EntryTransBlock(ByVal myChar As Microsoft.Office.Interop.Word.Range) As Long

        ' Processes pending window messages once per character, so Outlook stays responsive during
        ' a long selection. fAppBase must already have been created by TranslationOverwrite or
        ' TranslationInsert.
        fAppBase.DoEvents()

        Dim strSource As String
        Dim bSpace As Boolean
        Dim bBlock As Boolean
        Dim lReturnCode As Long

        lReturnCode = 1
        If (Asc(myChar.Text) >= 32) Or (Asc(myChar.Text) < 0) Then
            bSpace = False
            bBlock = True
            ' For a source language the library doesn't report as double-byte, an ideographic
            ' space and a right single quotation mark become their ASCII forms before they reach
            ' the engine.
            If Not AddinLib.IsDoubleBytesLanguage(AddinLib.CurrentEngineSource) Then
                If myChar.Text = "　" Then
                    strSource = " "
                ElseIf myChar.Text = "’" Then
                    strSource = "'"
                Else
                    strSource = myChar.Text
                End If
            Else
                strSource = myChar.Text
            End If
        ElseIf (Asc(myChar.Text) = lvxCodeTAB) Then
            bSpace = False
            bBlock = True
            strSource = " "
        ElseIf (Asc(myChar.Text) = lvxCodeCR) Then
            bSpace = False
            bBlock = True
            If Not AddinLib.IsDoubleBytesLanguage(AddinLib.CurrentEngineSource) Then
                strSource = vbCrLf
            Else
                strSource = ""
            End If
        Else
            lReturnCode = TermTransBlock()
            InitTransBlock()
            Return lReturnCode
        End If
        ' bBlock is True on every path that reaches here, so each accepted character widens the
        ' range that NormalTranslate later replaces or follows.
        If (bBlock) Then
            If (m_myTransRange Is Nothing) Then
                m_myTransRange = myChar
            Else
                m_myTransRange.End = myChar.End
            End If
        End If
        m_strSource = m_strSource & strSource

        Return lReturnCode
    End Function
#End Region

#Region "Translation Method"
    ''' <summary>
    ''' Walks the range one character at a time, feeding EntryTransBlock, then translates the last
    ''' open block after the loop. Returns 1 on success, -1 on cancel, or -2 when an error occurs.
    ''' The cancel flag is checked before each character.
    ''' </summary>
    Private Function TranslateSentences(ByVal SelectRange As Microsoft.Office.Interop.Word.Range) As Long

        On Error GoTo Error_TranlateSentences

        Dim lReturnCode As Long
        Dim myTransRange As Microsoft.Office.Interop.Word.Range
        Dim myChar As Microsoft.Office.Interop.Word.Range

        lReturnCode = 1
        ' myTransRange refers to the same Range object as SelectRange, so MoveStart shrinks the
        ' caller's range as the walk proceeds.
        myTransRange = SelectRange
        InitTransBlock()
        While (myTransRange.Start < myTransRange.End)
            If AddinLib.IsCancel() Then
                Return -1
            End If
            ' The first character is taken before the start moves past it; the moving start is
            ' what ends the loop once the range is empty.
            myChar = myTransRange.Characters.Item(1)
            ' A paragraph mark that is the last character of the remaining range ends the walk
            ' without being passed on; the block before it is still translated by the
            ' TermTransBlock call after the loop.
            If (Asc(myChar.Text) = lvxCodeCRLF) And (myTransRange.Start = myTransRange.End - 1) Then
                Exit While
            End If
            myTransRange.MoveStart(WdUnits.wdCharacter, 1)
            lReturnCode = EntryTransBlock(myChar)
            ' A non-positive code means a block was cancelled, so the walk stops and the final
            ' TermTransBlock is skipped.
            If (lReturnCode <= 0) Then
                Exit While
            End If
        End While
        If (lReturnCode > 0) Then
            lReturnCode = TermTransBlock()
        End If
        Return lReturnCode

Error_TranlateSentences:

        Return -2

    End Function

    ''' <summary>
    ''' Works on the Word editor of the active inspector. Text is translated only for a normal,
    ''' non-empty selection. The result is True whenever the selection was non-empty, regardless of
    ''' what TranslateSentences returned.
    ''' </summary>
    Private Function TranslationInpector(ByVal bInsert As Boolean) As Boolean
        '翻訳処理の実行
        On Error Resume Next

        Dim wordApp As Microsoft.Office.Interop.Word.Application
        Dim myRange As Microsoft.Office.Interop.Word.Range
        Dim myTransRange As Microsoft.Office.Interop.Word.Range
        Dim lReturnCode As Long
        Dim TranslationOverwrite As Boolean

        TranslationOverwrite = False

        ' Stored for NormalTranslate, which runs deep inside the walk.
        m_bInsert = bInsert

        wordApp = Me.Application.ActiveInspector().WordEditor.Application

        ' An empty selection shows a message and returns False before the cancel dialog appears.
        If wordApp.Selection.Text.Length = 0 Then

            MsgBox(ERROR_NO_TEXT, MsgBoxStyle.Information, AddinName)
            Return TranslationOverwrite

        End If

        m_wdSelection = wordApp.Selection()
        ' A separate range over the original selection, used after the run to put the cursor back
        ' at its start.
        myRange = wordApp.Selection.Range()

        AddinLib.ShowCancelDialog()

        ' Only a normal text selection is walked; other selection types still show and hide the
        ' cancel dialog but change nothing.
        If wordApp.Selection.Type = WdSelectionType.wdSelectionNormal Then

            myTransRange = wordApp.Selection.Range
            lReturnCode = TranslateSentences(myTransRange)

        End If

        AddinLib.HideCancelDialog()

        ' Collapsing in the default direction leaves an insertion point at the start of the saved
        ' range.
        myRange.Collapse()
        myRange.Select()

        TranslationOverwrite = True

        Return TranslationOverwrite

    End Function

#End Region

#Region "Execute Translation"
    ''' <summary>
    ''' Each call creates a fresh fAppBase, which EntryTransBlock needs, then translates over the
    ''' selected blocks.
    ''' </summary>
    Public Function TranslationOverwrite() As Boolean
        fAppBase = New Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase
        Return TranslationInpector(False)

    End Function

    ''' <summary>
    ''' Same as TranslationOverwrite, but each translation is added after its block.
    ''' </summary>
    Public Function TranslationInsert() As Boolean
        fAppBase = New Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase
        Return TranslationInpector(True)

    End Function

#End Region

#Region "Dialog"
    ''' <summary>
    ''' Used only for DoEvents in EntryTransBlock; set by the two public translation entry points.
    ''' </summary>
    Private fAppBase As Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase
#End Region

#Region "Submenu"
    ''' <summary>
    ''' The ribbon-side launchers pass the editor's selected text, where the toolbar buttons pass a
    ''' whole item body or no text.
    ''' </summary>
    Public Function SendToTA() As Boolean
        Dim sTransText As String

        sTransText = GetSelectedText()

        Return AddinLib.LaunchTranslationAssistant(sTransText)

    End Function

    Public Function LaunchTranslationViewer() As Boolean
        Dim sTransText As String

        sTransText = GetSelectedText()

        Return AddinLib.LaunchTranslationViewer(sTransText)

    End Function

    Public Function LaunchDictionaryViewer() As Boolean
        Dim sTransText As String

        sTransText = GetSelectedText()

        Return AddinLib.LaunchDictionaryViewer(sTransText)

    End Function

    Public Function LaunchSearchTranslation() As Boolean
        Dim sTransText As String

        sTransText = GetSelectedText()

        Return AddinLib.LaunchSearchTranslation(sTransText)

    End Function

    Public Function LaunchAddinSpeech() As Boolean
        Dim sTransText As String

        sTransText = GetSelectedText()

        Return AddinLib.LaunchAddinSpeech(sTransText)

    End Function

    ''' <summary>
    ''' Opens the style manager without text, as the toolbar button does.
    ''' </summary>
    Public Function LaunchStyleManager() As Boolean
        Return AddinLib.LaunchStyleManager("")
    End Function

#End Region

#Region "Help"
    ''' <summary>
    ''' Opens the item help page; the toolbar's help button opens the top page of the same file.
    ''' </summary>
    Public Function LaunchHtmlHelp() As Boolean
        Return AddinLib.LaunchHtmlHelp(fHtmlHelpFile, fHelpContents_item)
    End Function

#End Region
#End Region

    ''' <summary>
    ''' Task pane collection created in InitializeControls and disposed in OnShutdown.
    ''' </summary>
    Friend WithEvents CustomTaskPanes As Microsoft.Office.Tools.CustomTaskPaneCollection

    ''' <summary>
    ''' Outlook application object, set in Initialize before FinishInitialization runs the startup
    ''' handling; every Outlook call above goes through it.
    ''' </summary>
    Friend WithEvents Application As Microsoft.Office.Interop.Outlook.Application

#Region "VSTO generated code"
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private RuntimeCallback As IRuntimeServiceProvider

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private HostItemHost As IHostItemProvider

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private DataHost As ICachedDataProvider

    <EditorBrowsable(EditorBrowsableState.Never), DebuggerNonUserCode()> _
    Public Sub New(ByVal RuntimeCallback As IRuntimeServiceProvider)
        MyBase.New(CType(RuntimeCallback.GetService(GetType(IHostItemProvider)), IHostItemProvider), RuntimeCallback, "AddIn", Nothing, "ThisAddIn")
        Me.RuntimeCallback = RuntimeCallback
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Sub Initialize() Implements IStartup.Initialize
        ' Gets the host and cache services, takes the Outlook application as the host object and
        ' registers this instance in Globals. It then sets up cached data, controls and components
        ' before beginning initialization, which InitializeDataBindings later ends.
        Me.HostItemHost = CType(Me.RuntimeCallback.GetService(GetType(IHostItemProvider)), IHostItemProvider)
        Me.DataHost = CType(Me.RuntimeCallback.GetService(GetType(ICachedDataProvider)), ICachedDataProvider)
        Dim hostObject As Object = Nothing
        Me.HostItemHost.GetHostObject("Microsoft.Office.Interop.Outlook.Application", "Application", hostObject)
        Me.Application = CType(hostObject, Microsoft.Office.Interop.Outlook.Application)
        Globals.ThisAddIn = Me
        System.Windows.Forms.Application.EnableVisualStyles()
        Me.InitializeCachedData()
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
        Me.BeginInitialization()
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Sub FinishInitialization() Implements IStartup.FinishInitialization
        ' Runs the base startup handling, which raises the Startup event handled by
        ' ThisAddIn_Startup.
        Me.OnStartup()
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Sub InitializeDataBindings() Implements IStartup.InitializeDataBindings
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Overrides Sub OnShutdown()
        ' The task panes are disposed before the base shutdown runs.
        Me.CustomTaskPanes.Dispose()
        MyBase.OnShutdown()
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub InitializeCachedData()
        ' Without a data host there is no cache, so nothing is filled.
        If (Me.DataHost Is Nothing) Then
            Return
        End If
        If Me.DataHost.IsCacheInitialized Then
            Me.DataHost.FillCachedData(Me)
        End If
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never), DebuggerNonUserCode()> _
    Private Sub InitializeData()
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never), DebuggerNonUserCode()> _
    Private Sub BindToData()
    End Sub

    <EditorBrowsable(EditorBrowsableState.Advanced), DebuggerNonUserCode()> _
    Private Sub StartCaching(ByVal MemberName As String)
        ' These caching helpers use DataHost directly, so they depend on Initialize having found
        ' it.
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Advanced), DebuggerNonUserCode()> _
    Private Sub StopCaching(ByVal MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub BeginInitialization()
        Me.BeginInit()
        ' The add-in and its task panes begin initialization together here, and EndInitialization
        ' ends them in the reverse order.
        Me.CustomTaskPanes.BeginInit()
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never), DebuggerNonUserCode()> _
    Private Sub EndInitialization()
        Me.CustomTaskPanes.EndInit()
        Me.EndInit()
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub InitializeControls()
        Me.CustomTaskPanes = New Microsoft.Office.Tools.CustomTaskPaneCollection(Me.HostItemHost, Me.RuntimeCallback, "CustomTaskPanes", Me, "CustomTaskPanes")
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub InitializeComponents()
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never), DebuggerNonUserCode()> _
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function
#End Region

End Class
