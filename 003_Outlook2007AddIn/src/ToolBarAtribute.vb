' Holds a fixed table of twelve command bar control descriptions and hands out their fields by
' index. The constructor fills every slot of the private array: four dropdowns shown in
' combo-label style, then eight icon-style buttons. Each entry gets a Japanese caption, a tag from
' the ID constants, an empty parameter and a zero state. Each accessor function reads one field of
' the entry at the given index, so a caller walks indexes 0 through 11 and asks for whichever
' fields it needs. No member shown here changes the table after construction.
Option Explicit On

Imports System.Windows.Forms
Imports Office = Microsoft.Office.Core

Public Class ToolBarAtribute
	''' <summary>
	''' One entry of the control table. Type and Style are held as Object so the same field can
	''' carry an MsoComboStyle for a dropdown or an MsoButtonStyle for a button, and Begin marks
	''' whether the control starts a new group.
	''' </summary>
	Private Structure LVX_BUTTON
		Public Type As Object
		Public Caption As String
		Public Tag As String
		Public Style As Object
		Public Param As String
		Public Begin As Boolean
		Public State As Long
	End Structure

    ''' <summary>
    ''' Each constant is used as the Tag of one table entry, and that tag is what ControlKeys
    ''' returns for the entry.
    ''' </summary>
    Private Const fToobarEngiePairItemID = "K14_ToobarEngie"
    Private Const fToobarEngieSourceItemID = "K14_ToobarSource"
    Private Const fToobarEngieTargetItemID = "K14_ToobarTarget"
    Private Const fToobarEngieStyleItemID = "K14_ToobarStyle"
    Private Const fToobarSelectStyleItemID = "K14_ToobarSelectStyle"
    Private Const fToobarTransOverButtonItemID = "K14_ToobarTransOver"
    Private Const fToobarTransInsertButtonItemID = "K14_ToobarTransInsert"
    Private Const fToobarSendToTAButtonItemID = "K14_ToobarSendToTA"
    Private Const fToobarDictViewerButtonItemID = "K14_ToobarDictViewer"
    Private Const fToobarSrchTransButtonItemID = "K14_ToobarSrchTrans"
    Private Const fToobarAgentSpeechButtonItemID = "K14_ToobarAgentSpeech"
    Private Const fToobarStyleManagerButtonItemID = "K14_ToobarStyleManager"
    Private Const fToobarAddinHelpButtonItemID = "K14_ToobarAddinHelp"
	
    ''' <summary>
    ''' An upper bound of 11 gives twelve slots, indexes 0 to 11. Every accessor indexes the array
    ''' directly, so any index outside that range throws IndexOutOfRangeException.
    ''' </summary>
    Private p_LvxButtons(11) As LVX_BUTTON
	Public Function ControlTypes(ByVal index As Integer) As Object
        Return p_LvxButtons(index).Type
	End Function
	
	Public Function ControlKeys(ByVal index As Integer) As String
        Return p_LvxButtons(index).Tag
	End Function
	
	Public Function ControlCaptions(ByVal index As Integer) As String
        Return p_LvxButtons(index).Caption
	End Function
	
	Public Function ControlStyles(ByVal index As Integer) As Object
        Return p_LvxButtons(index).Style
	End Function
	
	''' <summary>
	''' Param is a String but is returned as Object; every entry as built holds an empty string
	''' here.
	''' </summary>
	Public Function ControlParams(ByVal index As Integer) As Object
        Return p_LvxButtons(index).Param
	End Function
	
	Public Function ControlBeginGroups(ByVal index As Integer) As Boolean
        Return p_LvxButtons(index).Begin
	End Function
	
	''' <summary>
	''' State is a Long converted to Boolean on return: 0 gives False and any nonzero value gives
	''' True, so every entry as built reports False.
	''' </summary>
	Public Function ControlState(ByVal index As Integer) As Boolean
        Return p_LvxButtons(index).State
	End Function
	
    ''' <summary>
    ''' LVX_BUTTON is a structure, so With on the array element itself writes into the array slot
    ''' rather than into a temporary copy.
    ''' </summary>
    Public Sub New()
        ' Indexes 0 to 3 are dropdowns shown with their label (msoComboLabel), and none of them
        ' opens a group.
        With p_LvxButtons(0)
            .Type = Office.MsoControlType.msoControlDropdown
            .Caption = "翻訳方向の切り替え"
            .Tag = fToobarEngiePairItemID
            .Style = Office.MsoComboStyle.msoComboLabel
            .Param = ""
            .Begin = False
            .State = 0
        End With
        With p_LvxButtons(1)
            .Type = Office.MsoControlType.msoControlDropdown
            .Caption = "原語を選択"
            .Tag = fToobarEngieSourceItemID
            .Style = Office.MsoComboStyle.msoComboLabel
            .Param = ""
            .Begin = False
            .State = 0
        End With
        With p_LvxButtons(2)
            .Type = Office.MsoControlType.msoControlDropdown
            .Caption = "訳語を選択"
            .Tag = fToobarEngieTargetItemID
            .Style = Office.MsoComboStyle.msoComboLabel
            .Param = ""
            .Begin = False
            .State = 0
        End With
        With p_LvxButtons(3)
            .Type = Office.MsoControlType.msoControlDropdown
            .Caption = "翻訳スタイルの切り替え"
            .Tag = fToobarEngieStyleItemID
            .Style = Office.MsoComboStyle.msoComboLabel
            .Param = ""
            .Begin = False
            .State = 0
        End With
        ' From index 4 on, the entries are icon-only buttons. Begin is True at indexes 4, 6, 10
        ' and 11, so the buttons fall into the groups 4-5, 6-9, 10 and 11.
        With p_LvxButtons(4)
            .Type = Office.MsoControlType.msoControlButton
            .Caption = "翻訳（訳文のみ）"
            .Tag = fToobarTransOverButtonItemID
            .Style = Office.MsoButtonStyle.msoButtonIcon
            .Param = ""
            .Begin = True
            .State = 0
        End With
        With p_LvxButtons(5)
            .Type = Office.MsoControlType.msoControlButton
            .Caption = "翻訳（対訳）"
            .Tag = fToobarTransInsertButtonItemID
            .Style = Office.MsoButtonStyle.msoButtonIcon
            .Param = ""
            .Begin = False
            .State = 0
        End With
        With p_LvxButtons(6)
            .Type = Office.MsoControlType.msoControlButton
            .Caption = "翻訳エディタ"
            .Tag = fToobarSendToTAButtonItemID
            .Style = Office.MsoButtonStyle.msoButtonIcon
            .Param = ""
            .Begin = True
            .State = 0
        End With
        With p_LvxButtons(7)
            .Type = Office.MsoControlType.msoControlButton
            .Caption = "辞書ビューワ"
            .Tag = fToobarDictViewerButtonItemID
            .Style = Office.MsoButtonStyle.msoButtonIcon
            .Param = ""
            .Begin = False
            .State = 0
        End With
        With p_LvxButtons(8)
            .Type = Office.MsoControlType.msoControlButton
            .Caption = "サーチ翻訳"
            .Tag = fToobarSrchTransButtonItemID
            .Style = Office.MsoButtonStyle.msoButtonIcon
            .Param = ""
            .Begin = False
            .State = 0
        End With
        With p_LvxButtons(9)
            .Type = Office.MsoControlType.msoControlButton
            .Caption = "読み上げ"
            .Tag = fToobarAgentSpeechButtonItemID
            .Style = Office.MsoButtonStyle.msoButtonIcon
            .Param = ""
            .Begin = False
            .State = 0
        End With
        With p_LvxButtons(10)
            .Type = Office.MsoControlType.msoControlButton
            .Caption = "翻訳スタイルマネージャ"
            .Tag = fToobarStyleManagerButtonItemID
            .Style = Office.MsoButtonStyle.msoButtonIcon
            .Param = ""
            .Begin = True
            .State = 0
        End With
        ' Index 11 is the last slot the array allows, so another entry also needs the bound in the
        ' array declaration raised.
        With p_LvxButtons(11)
            .Type = Office.MsoControlType.msoControlButton
            .Caption = "ヘルプ"
            .Tag = fToobarAddinHelpButtonItemID
            .Style = Office.MsoButtonStyle.msoButtonIcon
            .Param = ""
            .Begin = True
            .State = 0
        End With
    End Sub

End Class
