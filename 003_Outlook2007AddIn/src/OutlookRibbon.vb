Option Explicit On
Imports System.IO
Imports Office = Microsoft.Office.Core
Imports Word = Microsoft.Office.Interop.Word
''' <summary>
''' ComVisible(True) exposes the class to COM, so Office can call GetCustomUI and, by late binding,
''' each callback method that the ribbon XML names.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
Public Class OutlookRibbon
    Implements Microsoft.Office.Core.IRibbonExtensibility

    ''' <summary>
    ''' Set only in OnLoad. ChangeEnginePair calls InvalidateControl on it, so OnLoad must run
    ''' before any selection callback.
    ''' </summary>
    Dim ribbon As Office.IRibbonUI
    Dim fThisAddin As ThisAddIn
    ''' <summary>
    ''' Cached engine availability, read in the constructor and refreshed only by ChangeEnginePair.
    ''' The buttons' getEnabled callbacks return it. ChangeEnginePair compares it with a fresh
    ''' reading to decide whether those buttons need invalidating.
    ''' </summary>
    Dim IsEngineEnable As Boolean

    ''' <summary>
    ''' The order matters: settings are loaded before the engines and styles are built from them.
    ''' Availability is read last, so it reflects the initialized engines.
    ''' </summary>
    Sub New(ByRef Addin As ThisAddIn)
        fThisAddin = Addin
        fThisAddin.LoadSettings()
        fThisAddin.InitializeEngines()
        fThisAddin.InitializeStyles()
        IsEngineEnable = fThisAddin.IsEngineAvailable()
    End Sub

    ''' <summary>
    ''' Office calls this once per ribbon ID. The Mail Compose, Mail Read and RSS ribbons get the
    ''' base XML with its placeholder replaced by an engine fragment. Every other ID gets
    ''' String.Empty, which means no custom UI, as the tests show for Microsoft.Outlook.Contact.
    ''' </summary>
    Public Function GetCustomUI(ByVal ribbonID As String) As String Implements Office.IRibbonExtensibility.GetCustomUI
        Dim fResourceRibbonTextXML As String
        Dim fResourceEngineBIXML As String
        Dim fResourceEngineMLXML As String
        Dim GetCutsomUIResult As String = String.Empty

        If (ribbonID = "Microsoft.Outlook.Mail.Compose") Or (ribbonID = "Microsoft.Outlook.Mail.Read") Or (ribbonID = "Microsoft.Outlook.RSS") Then
            fResourceRibbonTextXML = GetResourceText(fWordXMLBaseFile)
            fResourceEngineBIXML = GetResourceText(fWordXMLBIFile)
            fResourceEngineMLXML = GetResourceText(fWordXMLMLFile)
            ' With more than two engine pairs, the fragment with separate source and target
            ' dropdowns is used. With exactly two, as in the default settings, the single pair
            ' dropdown (K14_SelectEngine) is used instead.
            If fThisAddin.GetEnginePairCount() > 2 Then
                GetCutsomUIResult = fResourceRibbonTextXML.Replace(fXmlReplaseString, fResourceEngineMLXML)
            Else
                GetCutsomUIResult = fResourceRibbonTextXML.Replace(fXmlReplaseString, fResourceEngineBIXML)
            End If
        End If
        Return GetCutsomUIResult
    End Function

    ''' <summary>
    ''' Named by the customUI onLoad attribute. It keeps the IRibbonUI so later selection changes
    ''' can invalidate controls.
    ''' </summary>
    Public Sub OnLoad(ByVal ribbonUI As Microsoft.Office.Core.IRibbonUI)
        Me.ribbon = ribbonUI
    End Sub

    ''' <summary>
    ''' Image callback. It hands the image name to PictureConverter.ResourcePictureDisp and returns
    ''' the picture as the IPictureDisp that Office expects.
    ''' </summary>
    Public Function getImages(ByVal imageName As String) As stdole.IPictureDisp
        Return PictureConverter.ResourcePictureDisp(imageName)
    End Function

    Public Function GetSelectEngineCount(ByVal control As Microsoft.Office.Core.IRibbonControl) As Integer
        Return fThisAddin.GetEnginePairCount()
    End Function

    Public Function GetSelectedEnginePair(ByVal control As Microsoft.Office.Core.IRibbonControl) As Integer
        Return fThisAddin.GetSelectedEnginePair()
    End Function

    ''' <summary>
    ''' Item IDs are the prefix plus the index padded to two digits. For example, index 1 gives
    ''' "K14_Engie01" and index 12 gives "K14_Engie12". Indices above 99 produce three digits.
    ''' </summary>
    Public Function GetSelectEngineItemID(ByVal control As Microsoft.Office.Core.IRibbonControl, ByVal index As Integer) As String
        Dim itemID As String = fEngiePairItemID & index.ToString("d2")
        Return itemID
    End Function

    Public Function GetSelectEngineItemLabel(ByVal control As Microsoft.Office.Core.IRibbonControl, ByVal index As Integer) As String
        Return fThisAddin.GetEnginePairName(index)
    End Function

    ''' <summary>
    ''' The pair dropdown is always enabled, even when the engine is unavailable, so the user can
    ''' still switch to a working pair.
    ''' </summary>
    Public Function GetSelectEngineEnabled(ByVal control As Microsoft.Office.Core.IRibbonControl) As Boolean
        Return True
    End Function

    Public Function GetSelectSourceCount(ByVal control As Microsoft.Office.Core.IRibbonControl) As Integer
        Return fThisAddin.GetEngineSourceCount()
    End Function

    Public Function GetSelectedEngineSource(ByVal control As Microsoft.Office.Core.IRibbonControl) As Integer
        Return fThisAddin.GetSelectedEngineSource()
    End Function

    Public Function GetSelectSourceItemID(ByVal control As Microsoft.Office.Core.IRibbonControl, ByVal index As Integer) As String
        ' Same ID scheme as the pair items, e.g. index 3 gives "K14_Source03".
        Dim itemID As String = fEngieSourceItemID & index.ToString("d2")
        Return itemID
    End Function

    Public Function GetSelectSourceItemLabel(ByVal control As Microsoft.Office.Core.IRibbonControl, ByVal index As Integer) As String
        Return fThisAddin.GetEngineSourceName(index)
    End Function

    Public Function GetEngineSourceEnabled(ByVal control As Microsoft.Office.Core.IRibbonControl) As Boolean
        Return True
    End Function

    Public Function GetSelectTargetCount(ByVal control As Microsoft.Office.Core.IRibbonControl) As Integer
        Return fThisAddin.GetEngineTargetCount()
    End Function

    Public Function GetSelectedEngineTarget(ByVal control As Microsoft.Office.Core.IRibbonControl) As Integer
        Return fThisAddin.GetSelectedEngineTarget()
    End Function

    Public Function GetSelectTargetItemID(ByVal control As Microsoft.Office.Core.IRibbonControl, ByVal index As Integer) As String
        ' Same ID scheme, e.g. index 2 gives "K14_Target02".
        Dim itemID As String = fEngieTargetItemID & index.ToString("d2")
        Return itemID
    End Function

    Public Function GetSelectTargetItemLabel(ByVal control As Microsoft.Office.Core.IRibbonControl, ByVal index As Integer) As String
        Return fThisAddin.GetEngineTargetName(index)
    End Function

    Public Function GetEngineTargetEnabled(ByVal control As Microsoft.Office.Core.IRibbonControl) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Styles are rebuilt before counting, so after ChangeEnginePair invalidates the style
    ''' dropdown, Office's re-query returns the count for the newly chosen pair.
    ''' </summary>
    Public Function GetEngineStyleCount(ByVal control As Microsoft.Office.Core.IRibbonControl) As Integer
        fThisAddin.InitializeStyles()
        Return fThisAddin.GetEngineStyleCount()
    End Function

    Public Function GetSelectedEngineStyle(ByVal control As Microsoft.Office.Core.IRibbonControl) As Integer
        Return fThisAddin.GetSelectedEngineStyle()
    End Function

    Public Function GetEngineStyleItemID(ByVal control As Microsoft.Office.Core.IRibbonControl, ByVal index As Integer) As String
        ' Same ID scheme, e.g. index 1 gives "K14_Style01".
        Dim itemID As String = fEngieStyleItemID & index.ToString("d2")
        Return itemID
    End Function

    Public Function GetEngineStyleItemLabel(ByVal control As Microsoft.Office.Core.IRibbonControl, ByVal index As Integer) As String
        Return fThisAddin.GetEngineStyleName(index)
    End Function

    ''' <summary>
    ''' The style dropdown is disabled when the current pair has no styles. In the tests, source 2
    ''' with target 2 gives zero styles and a disabled dropdown.
    ''' </summary>
    Public Function GetEngineStyleEnabled(ByVal control As Microsoft.Office.Core.IRibbonControl) As Boolean
        If fThisAddin.GetEngineStyleCount() = 0 Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Enabled only when the Word document of the active inspector is unprotected and an engine is
    ''' available; any protection type returns False. On Error Resume Next keeps errors raised here
    ''' from escaping the callback into Office.
    ''' </summary>
    Public Function GetTranslationOverwriteEnabled(ByVal control As Microsoft.Office.Core.IRibbonControl) As Boolean
        On Error Resume Next
        Dim wordApp As Word.Application
        Dim wordDoc As Word.Document

        ' The document is reached through the active inspector's Word editor, so the result
        ' follows the item window currently on top.
        wordApp = fThisAddin.Application.ActiveInspector().WordEditor.Application
        wordDoc = wordApp.ActiveDocument
        If wordDoc.ProtectionType = Word.WdProtectionType.wdNoProtection Then
            Return IsEngineEnable
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same rule as GetTranslationOverwriteEnabled, applied to the insert button.
    ''' </summary>
    Public Function GetTranslationInsertEnabled(ByVal control As Microsoft.Office.Core.IRibbonControl) As Boolean
        On Error Resume Next
        Dim wordApp As Word.Application
        Dim wordDoc As Word.Document

        wordApp = fThisAddin.Application.ActiveInspector().WordEditor.Application
        wordDoc = wordApp.ActiveDocument
        If wordDoc.ProtectionType = Word.WdProtectionType.wdNoProtection Then
            Return IsEngineEnable
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the cached flag. It changes only when ChangeEnginePair sees availability flip.
    ''' </summary>
    Public Function GetButtonEnabled(ByVal control As Microsoft.Office.Core.IRibbonControl) As Boolean
        Return IsEngineEnable
    End Function

    ''' <summary>
    ''' Unlike the other buttons, speech follows ThisAddIn.IsAgentSpeech rather than engine
    ''' availability.
    ''' </summary>
    Public Function GetAddinSpeechEnabled(ByVal control As Microsoft.Office.Core.IRibbonControl) As Boolean
        Return fThisAddin.IsAgentSpeech()
    End Function

    ''' <summary>
    ''' The dropdown onAction callback. The dropdown text is ignored and only the index is stored,
    ''' then dependent controls are refreshed.
    ''' </summary>
    Public Sub OnSelectEngine(ByVal control As Microsoft.Office.Core.IRibbonControl, ByVal text As String, ByVal index As Integer)
        fThisAddin.SetEnginePairIndex(index)
        ChangeEnginePair()
    End Sub

    Public Sub OnSelectSource(ByVal control As Microsoft.Office.Core.IRibbonControl, ByVal text As String, ByVal index As Integer)
        fThisAddin.SetEngineSourceIndex(index)
        ChangeEnginePair()
    End Sub

    Public Sub OnSelectTarget(ByVal control As Microsoft.Office.Core.IRibbonControl, ByVal text As String, ByVal index As Integer)
        fThisAddin.SetEngineTargetIndex(index)
        ChangeEnginePair()
    End Sub

    ''' <summary>
    ''' Only the style index is stored. A style change leaves the pair unchanged, so nothing needs
    ''' invalidating.
    ''' </summary>
    Public Sub OnSelectStyle(ByVal control As Microsoft.Office.Core.IRibbonControl, ByVal text As String, ByVal index As Integer)
        fThisAddin.SetEngineStyleIndex(index)
    End Sub

    ''' <summary>
    ''' This and the following button callbacks ignore the control and forward straight to
    ''' ThisAddIn.
    ''' </summary>
    Public Sub OnTranslationOverwrite(ByVal control As Microsoft.Office.Core.IRibbonControl)
        fThisAddin.TranslationOverwrite()
    End Sub

    Public Sub OnTranslationInsert(ByVal control As Microsoft.Office.Core.IRibbonControl)
        fThisAddin.TranslationInsert()
    End Sub

    Public Sub OnSendToTA(ByVal control As Microsoft.Office.Core.IRibbonControl)
        fThisAddin.SendToTA()
    End Sub

    Public Sub OnTranslationViewer(ByVal control As Microsoft.Office.Core.IRibbonControl)
        fThisAddin.LaunchTranslationViewer()
    End Sub

    Public Sub OnDictionaryViewer(ByVal control As Microsoft.Office.Core.IRibbonControl)
        fThisAddin.LaunchDictionaryViewer()
    End Sub

    Public Sub OnSearchTranslation(ByVal control As Microsoft.Office.Core.IRibbonControl)
        fThisAddin.LaunchSearchTranslation()
    End Sub

    Public Sub OnAddinSpeech(ByVal control As Microsoft.Office.Core.IRibbonControl)
        fThisAddin.LaunchAddinSpeech()
    End Sub

    Public Sub OnStyleManager(ByVal control As Microsoft.Office.Core.IRibbonControl)
        fThisAddin.LaunchStyleManager()
    End Sub

    Public Sub OnAddinHelp(ByVal control As Microsoft.Office.Core.IRibbonControl)
        fThisAddin.LaunchHtmlHelp()
    End Sub

    ''' <summary>
    ''' Styles are rebuilt for the new pair, and the style dropdown is always invalidated so Office
    ''' re-asks for its count and items. The translation and tool buttons are invalidated only when
    ''' engine availability actually changes.
    ''' </summary>
    Private Sub ChangeEnginePair()
        fThisAddin.InitializeStyles()
        ribbon.InvalidateControl(fSelectStyleItemID)
        Dim EngineAvaiable As Boolean = fThisAddin.IsEngineAvailable()
        If (IsEngineEnable <> EngineAvaiable) Then
            ribbon.InvalidateControl(fTranslation1OverwriteItemID)
            ribbon.InvalidateControl(fTranslationInsertItemID)
            ribbon.InvalidateControl(fSendToTAItemID)
            ribbon.InvalidateControl(fDictionaryViewerItemID)
            ribbon.InvalidateControl(fSearchTranslationItemID)
            ribbon.InvalidateControl(fStyleManagerItemID)
            ' The cache is updated after the invalidations but before Office re-queries
            ' getEnabled. The buttons therefore read the new value.
            IsEngineEnable = EngineAvaiable
        End If
    End Sub


#Region " Member Constant for Ribbon "
    ''' <summary>
    ''' Marker in the base ribbon XML that GetCustomUI replaces with one of the engine fragments.
    ''' </summary>
    Private Const fXmlReplaseString As String = "###SELECT_ENGINE_PAIR###"
    ''' <summary>
    ''' Manifest resource names, matched case-insensitively by GetResourceText.
    ''' </summary>
    Private Const fWordXMLBaseFile As String = "Outlook2007AddIn.OutlookRibbon.xml"
    Private Const fWordXMLBIFile As String = "Outlook2007AddIn.OutlookEngine_BI.xml"
    Private Const fWordXMLMLFile As String = "Outlook2007AddIn.OutlookEngine_ML.xml"
    ''' <summary>
    ''' Prefixes to which the Get…ItemID callbacks append a two-digit index.
    ''' </summary>
    Private Const fEngiePairItemID As String = "K14_Engie"
    Private Const fEngieSourceItemID As String = "K14_Source"
    Private Const fEngieTargetItemID As String = "K14_Target"
    Private Const fEngieStyleItemID As String = "K14_Style"
    ''' <summary>
    ''' Control IDs passed to InvalidateControl; they must match the IDs in the ribbon XML.
    ''' </summary>
    Private Const fSelectStyleItemID As String = "K14_SelectStyle"
    Private Const fTranslation1OverwriteItemID As String = "K14_Translation1Overwrite"
    Private Const fTranslationInsertItemID As String = "K14_TranslationInsert"
    Private Const fSendToTAItemID As String = "K14_SendToTA"
    Private Const fDictionaryViewerItemID As String = "K14_DictionaryViewer"
    Private Const fSearchTranslationItemID As String = "K14_SearchTranslation"
    Private Const fStyleManagerItemID As String = "K14_StyleManager"
#End Region
    ''' <summary>
    ''' Scans the assembly's manifest resource names for a case-insensitive match and reads that
    ''' resource to the end as text. Returns Nothing when no name matches. The Using block disposes
    ''' the reader and its stream.
    ''' </summary>
    Private Shared Function GetResourceText(ByVal resourceName As String) As String
        Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim resourceNames() As String = asm.GetManifestResourceNames()
        For i As Integer = 0 To resourceNames.Length - 1
            If [String].Compare(resourceName, resourceNames(i), StringComparison.OrdinalIgnoreCase) = 0 Then
                Using resourceReader As StreamReader = New StreamReader(asm.GetManifestResourceStream(resourceNames(i)))
                    If resourceReader IsNot Nothing Then
                        Return resourceReader.ReadToEnd()
                    End If
                End Using
            End If
        Next
        Return Nothing
    End Function
End Class
