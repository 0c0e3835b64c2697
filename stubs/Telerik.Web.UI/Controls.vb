' Stand-in for the commercial Telerik.Web.UI control suite, which no registry serves.
' Only the members the wizard page and its markup use; every action is a full postback (no AJAX).
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class RadCodeBlock
    Inherits Control
End Class

Public Class RadAjaxPanel
    Inherits Panel
End Class

Public Class RadAjaxLoadingPanel
    Inherits Panel
End Class

Public Class RadScriptManager
    Inherits ScriptManager
End Class

Public Class RadButton
    Inherits Button
End Class

Public Class RadAjaxManager
    Inherits Control

    Public Sub Alert(message As String)
        ' Here the alert is a startup script of the full page response, whereas Telerik's
        ' RadAjaxManager.Alert delivers it within its AJAX response.
        ScriptManager.RegisterStartupScript(Page, GetType(RadAjaxManager), ClientID, "alert('" & HttpUtility.JavaScriptStringEncode(message) & "');", True)
    End Sub
End Class

''' <summary>What a combo box item and a list box item share, kept in the owner's view state.</summary>
Public MustInherit Class RadItem
    Private _selected As Boolean
    Private ReadOnly _style As New Style()
    Friend Owner As Object

    Public Property Text As String = ""
    Public Property Value As String = ""
    Public Property ImageUrl As String = ""
    Public Property ToolTip As String = ""
    Public Property Enabled As Boolean = True
    Public ReadOnly Property Attributes As New AttributeCollection(New StateBag(True))

    Public Property Selected As Boolean
        Get
            Return _selected
        End Get
        Set(value As Boolean)
            ' A combo box holds one choice: choosing an item releases the others.
            If value AndAlso TypeOf Owner Is RadComboBox Then
                For Each item As RadItem In CType(Owner, RadComboBox).Items
                    item._selected = False
                Next
            End If
            _selected = value
        End Set
    End Property

    Public Property ForeColor As Color
        Get
            Return _style.ForeColor
        End Get
        Set(value As Color)
            _style.ForeColor = value
        End Set
    End Property

    Public Property BackColor As Color
        Get
            Return _style.BackColor
        End Get
        Set(value As Color)
            _style.BackColor = value
        End Set
    End Property

    Public Property BorderColor As Color
        Get
            Return _style.BorderColor
        End Get
        Set(value As Color)
            _style.BorderColor = value
        End Set
    End Property

    Public ReadOnly Property Font As FontInfo
        Get
            Return _style.Font
        End Get
    End Property

    Friend Function SaveState() As Object
        Dim attributeValues As New List(Of String)
        For Each key As String In Attributes.Keys
            attributeValues.Add(key)
            attributeValues.Add(Attributes(key))
        Next
        Return New Object() {Text, Value, ImageUrl, ToolTip, Enabled, _selected, attributeValues.ToArray(),
            ColorTranslator.ToHtml(ForeColor), ColorTranslator.ToHtml(BackColor), ColorTranslator.ToHtml(BorderColor), Font.Italic}
    End Function

    Friend Sub LoadState(state As Object)
        Dim values As Object() = CType(state, Object())
        Text = values(0) : Value = values(1) : ImageUrl = values(2) : ToolTip = values(3) : Enabled = values(4) : _selected = values(5)
        Dim attributeValues As String() = values(6)
        For i As Integer = 0 To attributeValues.Length - 1 Step 2
            Attributes.Add(attributeValues(i), attributeValues(i + 1))
        Next
        ForeColor = ColorTranslator.FromHtml(values(7)) : BackColor = ColorTranslator.FromHtml(values(8)) : BorderColor = ColorTranslator.FromHtml(values(9))
        Font.Italic = values(10)
    End Sub

    Friend Sub RenderOption(writer As HtmlTextWriter, index As Integer)
        writer.AddAttribute(HtmlTextWriterAttribute.Value, index.ToString())
        If _selected Then writer.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
        If Not Enabled Then writer.AddAttribute(HtmlTextWriterAttribute.Disabled, "disabled")
        If ToolTip <> "" Then writer.AddAttribute(HtmlTextWriterAttribute.Title, ToolTip)
        _style.AddAttributesToRender(writer)
        writer.RenderBeginTag(HtmlTextWriterTag.Option)
        writer.WriteEncodedText(Text)
        writer.RenderEndTag()
    End Sub
End Class

''' <summary>Items of a combo or list box; an item added here leaves the box it was in.</summary>
Public Class RadItemCollection(Of T As RadItem)
    Inherits Collection(Of T)

    Private ReadOnly _owner As Object

    Friend Sub New(owner As Object)
        _owner = owner
    End Sub

    Protected Overrides Sub InsertItem(index As Integer, item As T)
        If item.Owner IsNot Nothing AndAlso item.Owner IsNot _owner Then
            CType(item.Owner, IItemOwner(Of T)).Items.Remove(item)
        End If
        Dim selected As Boolean = item.Selected
        item.Owner = _owner
        MyBase.InsertItem(index, item)
        If selected Then item.Selected = True
    End Sub

    Protected Overrides Sub RemoveItem(index As Integer)
        Me(index).Owner = Nothing
        MyBase.RemoveItem(index)
    End Sub

    Friend Sub Sort()
        Dim sorted As List(Of T) = Me.OrderBy(Function(item) item.Text, StringComparer.CurrentCultureIgnoreCase).ToList()
        Items.Clear()
        For Each item As T In sorted
            Items.Add(item)
        Next
    End Sub
End Class

Friend Interface IItemOwner(Of T As RadItem)
    ReadOnly Property Items As RadItemCollection(Of T)
End Interface

''' <summary>The combo and list box: items survive postbacks in view state, the choice is posted by item index.</summary>
<ParseChildren(True), PersistChildren(False)>
Public MustInherit Class RadItemBox(Of T As {RadItem, New})
    Inherits WebControl
    Implements IPostBackDataHandler, IItemOwner(Of T)

    Private ReadOnly _items As RadItemCollection(Of T)

    Protected Sub New(tag As HtmlTextWriterTag)
        MyBase.New(tag)
        _items = New RadItemCollection(Of T)(Me)
    End Sub

    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property Items As RadItemCollection(Of T) Implements IItemOwner(Of T).Items
        Get
            Return _items
        End Get
    End Property

    Public ReadOnly Property SelectedItem As T
        Get
            Return Items.FirstOrDefault(Function(item) item.Selected)
        End Get
    End Property

    Public Sub SortItems()
        Items.Sort()
    End Sub

    Public Sub ClearSelection()
        For Each item As T In Items
            item.Selected = False
        Next
    End Sub

    Protected Overrides Sub OnInit(e As EventArgs)
        MyBase.OnInit(e)
        Page.RegisterRequiresPostBack(Me)
    End Sub

    Protected Overrides Function SaveViewState() As Object
        Return New Pair(MyBase.SaveViewState(), Items.Select(Function(item) item.SaveState()).ToArray())
    End Function

    Protected Overrides Sub LoadViewState(savedState As Object)
        Dim state As Pair = CType(savedState, Pair)
        MyBase.LoadViewState(state.First)
        Items.Clear()
        For Each itemState As Object In CType(state.Second, Object())
            Dim item As New T()
            item.LoadState(itemState)
            Items.Add(item)
        Next
    End Sub

    Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
        writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
        MyBase.AddAttributesToRender(writer)
    End Sub

    Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
        For i As Integer = 0 To Items.Count - 1
            Items(i).RenderOption(writer, i)
        Next
    End Sub

    Public MustOverride Function LoadPostData(postDataKey As String, postCollection As Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData

    Public Overridable Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
    End Sub
End Class

Public Class RadComboBoxItem
    Inherits RadItem
End Class

''' <summary>
''' In this stub the event arguments carry no data, unlike Telerik's
''' RadComboBoxSelectedIndexChangedEventArgs, which give the new and old Text and Value.
''' </summary>
Public Class RadComboBoxSelectedIndexChangedEventArgs
    Inherits EventArgs
End Class

Public Class RadComboBox
    Inherits RadItemBox(Of RadComboBoxItem)

    Public Event SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs)

    Public Sub New()
        MyBase.New(HtmlTextWriterTag.Select)
    End Sub

    Public Property AutoPostBack As Boolean

    ''' <summary>As a drop-down list: the first item when none is chosen.</summary>
    Public Shadows ReadOnly Property SelectedItem As RadComboBoxItem
        Get
            Return If(MyBase.SelectedItem, Items.FirstOrDefault())
        End Get
    End Property

    Public ReadOnly Property SelectedValue As String
        Get
            Return If(SelectedItem Is Nothing, "", SelectedItem.Value)
        End Get
    End Property

    Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
        If AutoPostBack Then writer.AddAttribute("onchange", "this.form.submit()")
        MyBase.AddAttributesToRender(writer)
    End Sub

    Public Overrides Function LoadPostData(postDataKey As String, postCollection As Specialized.NameValueCollection) As Boolean
        Dim index As Integer
        If Not Integer.TryParse(postCollection(postDataKey), index) OrElse index < 0 OrElse index >= Items.Count Then Return False
        If Items(index) Is SelectedItem Then Return False
        Items(index).Selected = True
        Return True
    End Function

    Public Overrides Sub RaisePostDataChangedEvent()
        RaiseEvent SelectedIndexChanged(Me, New RadComboBoxSelectedIndexChangedEventArgs())
    End Sub
End Class

Public Class RadListBoxItem
    Inherits RadItem

    Public Sub New()
    End Sub

    Public Sub New(text As String)
        Me.Text = text
    End Sub

    Public Sub New(text As String, value As String)
        Me.Text = text
        Me.Value = value
    End Sub

    Public Sub Remove()
        CType(Owner, RadListBox).Items.Remove(Me)
    End Sub
End Class

Public Class RadListBox
    Inherits RadItemBox(Of RadListBoxItem)

    Public Sub New()
        MyBase.New(HtmlTextWriterTag.Select)
    End Sub

    Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
        ' This stub renders a native multi-select list fixed at eight rows. Telerik's RadListBox
        ' renders its own list markup.
        writer.AddAttribute(HtmlTextWriterAttribute.Multiple, "multiple")
        writer.AddAttribute(HtmlTextWriterAttribute.Size, "8")
        MyBase.AddAttributesToRender(writer)
    End Sub

    ''' <summary>The posted indexes are the selection; a disabled item can't be chosen.</summary>
    Public Overrides Function LoadPostData(postDataKey As String, postCollection As Specialized.NameValueCollection) As Boolean
        Dim posted As String() = If(postCollection.GetValues(postDataKey), New String() {})
        For i As Integer = 0 To Items.Count - 1
            Items(i).Selected = Items(i).Enabled AndAlso posted.Contains(i.ToString())
        Next
        ' Always returns False, so no change event is ever raised in this stub; Telerik's
        ' RadListBox has a SelectedIndexChanged event.
        Return False
    End Function
End Class

Public Class RadWizardStep
    Inherits Panel

    ''' <summary>
    ''' In this stub the title is stored but never rendered; Telerik's RadWizard shows step titles
    ''' in its navigation bar.
    ''' </summary>
    Public Property Title As String = ""
End Class

''' <summary>Renders every step, showing only the active one, so every field posts each time.</summary>
<ParseChildren(False), PersistChildren(True)>
Public Class RadWizard
    Inherits WebControl
    Implements IPostBackEventHandler

    Public Event NextButtonClick As EventHandler
    Public Event FinishButtonClick As EventHandler
    Public Event CancelButtonClick As EventHandler

    Public Sub New()
        MyBase.New(HtmlTextWriterTag.Div)
    End Sub

    Public Property ActiveStepIndex As Integer
        Get
            Return If(ViewState("ActiveStepIndex"), 0)
        End Get
        Set(value As Integer)
            ViewState("ActiveStepIndex") = value
        End Set
    End Property

    Private ReadOnly Property WizardSteps As List(Of RadWizardStep)
        Get
            Return Controls.OfType(Of RadWizardStep)().ToList()
        End Get
    End Property

    Protected Overrides Sub OnPreRender(e As EventArgs)
        MyBase.OnPreRender(e)
        Page.ClientScript.GetPostBackEventReference(Me, "")
    End Sub

    Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        ' In this stub, Previous moves back without raising any event. Telerik's RadWizard raises
        ' PreviousButtonClick, and its button events pass WizardEventArgs rather than EventArgs.
        Select Case eventArgument
            Case "Previous"
                ActiveStepIndex = Math.Max(ActiveStepIndex - 1, 0)
            Case "Next"
                ActiveStepIndex = Math.Min(ActiveStepIndex + 1, WizardSteps.Count - 1)
                RaiseEvent NextButtonClick(Me, EventArgs.Empty)
            Case "Finish"
                RaiseEvent FinishButtonClick(Me, EventArgs.Empty)
            Case "Cancel"
                RaiseEvent CancelButtonClick(Me, EventArgs.Empty)
        End Select
    End Sub

    Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
        Dim steps As List(Of RadWizardStep) = WizardSteps
        For i As Integer = 0 To steps.Count - 1
            steps(i).Style("display") = If(i = ActiveStepIndex, "block", "none")
        Next
        MyBase.RenderContents(writer)
        Dim last As Boolean = ActiveStepIndex = steps.Count - 1
        If ActiveStepIndex > 0 Then RenderButton(writer, "Previous")
        RenderButton(writer, If(last, "Finish", "Next"))
        RenderButton(writer, "Cancel")
    End Sub

    Private Sub RenderButton(writer As HtmlTextWriter, command As String)
        writer.AddAttribute(HtmlTextWriterAttribute.Type, "button")
        writer.AddAttribute(HtmlTextWriterAttribute.Value, command)
        writer.AddAttribute(HtmlTextWriterAttribute.Onclick, Page.ClientScript.GetPostBackEventReference(Me, command))
        writer.RenderBeginTag(HtmlTextWriterTag.Input)
        writer.RenderEndTag()
    End Sub
End Class
