''' <summary>
''' Loads ThisAddIn as Outlook 2007 does (the example stubs/OutlookHost does the same for a person),
''' over a folder of items and an open item; messages are closed and counted.
''' </summary>
Public Class OutlookHost
    Implements IRuntimeServiceProvider, IHostItemProvider, IRibbonUI

    ''' <summary>
    ''' Fake Outlook object model. The folder is added as an explorer and the open text as an
    ''' inspector.
    ''' </summary>
    Public ReadOnly Application As New Microsoft.Office.Interop.Outlook.Application
    Public ReadOnly Folder As New List(Of ItemClass)
    Public ReadOnly Document As Microsoft.Office.Interop.Word.Document
    ''' <summary>
    ''' Every ID passed to InvalidateControl, in call order, with duplicates kept.
    ''' </summary>
    Public ReadOnly Invalidated As New List(Of String)
    Public AddIn As Outlook2007AddIn.ThisAddIn
    Public Ribbon As Object
    Public RibbonXml As XDocument
    ''' <summary>
    ''' Count of message forms the timer has closed.
    ''' </summary>
    Public Messages As Integer
    Private WithEvents fMessageCloser As New Timer With {.Interval = 50}
    ''' <summary>
    ''' Only the newest host's timer runs; a new host disposes the previous host's timer.
    ''' </summary>
    Private Shared sLastHost As OutlookHost

    Public Sub New(ByVal openText As String)
        Application.Explorers.Add(Folder)
        ' The open item is a Word document in Arial 10, which is the font the formatted-text
        ' assertions expect to see restored.
        Document = New Microsoft.Office.Interop.Word.Document(openText, "Arial", 10)
        Application.Inspectors.Add(Document)
        If sLastHost IsNot Nothing Then sLastHost.fMessageCloser.Dispose()
        sLastHost = Me
        fMessageCloser.Start()
    End Sub

    Public Function Item(ByVal itemClass As OlObjectClass, ByVal subject As String, ByVal body As String) As ItemClass
        Dim newItem As New ItemClass(Folder, itemClass, subject, body)
        Folder.Add(newItem)
        Return newItem
    End Function

    Public Sub Load()
        ' Clears the add-in's static instance field so a fresh ThisAddIn can be built in the same
        ' process. The calls then run in startup order: Initialize, ribbon request,
        ' FinishInitialization, data bindings. After that the Read ribbon XML is parsed, and
        ' onLoad is fired with this host as the IRibbonUI.
        GetType(Outlook2007AddIn.ThisAddIn).Assembly.GetType("Outlook2007AddIn.Globals") _
            .GetField("_ThisAddIn", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
        AddIn = New Outlook2007AddIn.ThisAddIn(Me)
        AddIn.Initialize()
        Ribbon = CType(AddIn, Microsoft.Office.Tools.AddIn).RequestService(GetType(IRibbonExtensibility).GUID)
        AddIn.FinishInitialization()
        AddIn.InitializeDataBindings()
        RibbonXml = XDocument.Parse(CType(Ribbon, IRibbonExtensibility).GetCustomUI("Microsoft.Outlook.Mail.Read"))
        Callback("customUI", "onLoad", Me)
    End Sub

    Public Sub Shutdown()
        ' The explorer is closed first so OnShutdown runs as it would after Outlook's window
        ' closes.
        CType(Application.ActiveExplorer(), _Explorer).Close()
        AddIn.OnShutdown()
    End Sub

    Public Sub SelectItems(ByVal ParamArray items() As ItemClass)
        Application.ActiveExplorer().Selection.Select(items)
    End Sub

    Public ReadOnly Property Toolbar(ByVal tag As String) As CommandBarControl
        Get
            For Each bar As CommandBar In Application.ActiveExplorer().CommandBars
                For Each control As CommandBarControl In bar.Controls
                    If control.Tag = tag Then Return control
                Next
            Next
            Return Nothing
        End Get
    End Property

    Public Sub Choose(ByVal tag As String, ByVal listIndex As Integer)
        ' Sets the 1-based ListIndex and then executes the combo, as a user's choice would.
        Dim combo As CommandBarComboBox = Toolbar(tag)
        combo.ListIndex = listIndex
        combo.Execute()
    End Sub

    ''' <summary>Calls the ribbon callback that the ribbon XML names for the control.</summary>
    Public Function Callback(ByVal id As String, ByVal attribute As String, ByVal ParamArray args() As Object) As Object
        ' Matches by id attribute, or by element name so "customUI" finds the root. The
        ' attribute's value is taken as the method name and invoked by reflection. First throws if
        ' the ID is absent.
        Dim element As XElement = RibbonXml.Descendants().First(Function(e) CStr(e.Attribute("id")) = id OrElse e.Name.LocalName = id)
        Return Ribbon.GetType().GetMethod(CStr(element.Attribute(attribute))).Invoke(Ribbon, args)
    End Function

    Public Function Control(ByVal id As String) As IRibbonControl
        Return New RibbonControl With {.Id = id}
    End Function

    Public Function GetService(ByVal serviceType As Type) As Object Implements IRuntimeServiceProvider.GetService
        ' Only IHostItemProvider is served; every other request gets Nothing.
        Return If(serviceType Is GetType(IHostItemProvider), Me, Nothing)
    End Function

    Public Sub GetHostObject(ByVal primaryType As String, ByVal primaryCookie As String, ByRef hostObject As Object) Implements IHostItemProvider.GetHostObject
        ' Every host item request receives the fake Application, whatever type or cookie is asked
        ' for.
        hostObject = Application
    End Sub

    Public Sub InvalidateControl(ByVal ControlID As String) Implements IRibbonUI.InvalidateControl
        Invalidated.Add(ControlID)
    End Sub

    Private Sub fMessageCloser_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles fMessageCloser.Tick
        ' Closes forms whose title ends "for Outlook 2007". ToList takes a copy first because
        ' closing a form changes OpenForms.
        For Each message As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Text.EndsWith("for Outlook 2007")).ToList()
            Messages += 1
            message.Close()
        Next
    End Sub

    ''' <summary>
    ''' Minimal IRibbonControl carrying only the ID that callbacks receive.
    ''' </summary>
    Private Class RibbonControl
        Implements IRibbonControl
        Public Property Id As String Implements IRibbonControl.Id
    End Class
End Class
