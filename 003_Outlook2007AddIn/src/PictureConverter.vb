Option Explicit On
Imports Microsoft.VisualBasic
Imports stdole

''' <summary>
''' Class to help convert a Bitmap or Icon object to a stdole.IPictureDisp
''' needed for Iribbon callbacks that are expecting a stdole.IPictureDisp
''' </summary>
Friend NotInheritable Class PictureConverter
    Inherits System.Windows.Forms.AxHost

#Region "Constructor"
    ''' <summary>
    ''' Private, because the class is used only through its shared method. Inheriting AxHost gives
    ''' access to its protected shared GetIPictureDispFromPicture.
    ''' </summary>
    Private Sub New()
        ' Constructor is called,
        ' the only purpose is to call the 
        ' constructor of our base class.
        MyBase.New(String.Empty)
    End Sub
#End Region

#Region "Switch out the following return functions for your Resources..."
    ''' <summary>
    ''' Maps a ribbon image name to a bitmap resource. A name with no matching case leaves bmp as
    ''' Nothing, and that is what gets converted.
    ''' </summary>
    Public Shared Function ResourcePictureDisp(ByVal image As String) As stdole.IPictureDisp
        Dim bmp As System.Drawing.Bitmap = Nothing
        Select Case image
            Case "TransOver"
                bmp = My.Resources.Resources.TransOver
            Case "TransInsert"
                bmp = My.Resources.Resources.TransInsert
            Case "SendToTA"
                bmp = My.Resources.Resources.SendToTA
            Case "DictionaryViewer"
                bmp = My.Resources.Resources.DictionaryViewer
            Case "SearchTranslation"
                bmp = My.Resources.Resources.SearchTranslation
            Case "AddinSpeech"
                bmp = My.Resources.Resources.AddinSpeech
            Case "StyleManager"
                bmp = My.Resources.Resources.StyleManager
            Case "AddinHelp"
                bmp = My.Resources.Resources.AddinHelp
        End Select
        Try
            Return CType(AxHost.GetIPictureDispFromPicture(bmp), stdole.IPictureDisp)
        Catch ex As NotImplementedException
            ' Mono has no OLE pictures: the control goes without its image.
            Return Nothing
        End Try
    End Function
#End Region

End Class
