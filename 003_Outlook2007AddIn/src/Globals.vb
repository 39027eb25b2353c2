''' <summary>
''' Holds one add-in instance in a shared field. The property returns it, and its setter stores a
''' value only while the field is still Nothing, throwing NotSupportedException otherwise.
''' </summary>
<System.Diagnostics.DebuggerNonUserCode()> _
Friend NotInheritable Class Globals

    Private Shared _ThisAddIn As Global.Outlook2007AddIn.ThisAddIn

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
    End Sub

    Friend Shared Property ThisAddIn() As Global.Outlook2007AddIn.ThisAddIn
        Get
            Return _ThisAddIn
        End Get
        Set(ByVal value As Global.Outlook2007AddIn.ThisAddIn)
            If (_ThisAddIn Is Nothing) Then
                _ThisAddIn = value
            Else
                Throw New System.NotSupportedException()
            End If
        End Set
    End Property
End Class
