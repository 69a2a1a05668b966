' Stand-in for the Telerik ASP.NET AJAX controls (Telerik.Web.UI), which no package registry serves.
' Plain server controls written from what the page calls: plain HTML, no skins, no client-side object model.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

    ''' <summary>A ScriptManager, so that ScriptManager.RegisterStartupScript writes its scripts.</summary>
    Public Class RadScriptManager
        Inherits ScriptManager
    End Class

    ''' <summary>A container whose content, code blocks included, renders as it is.</summary>
    Public Class RadCodeBlock
        Inherits Control
    End Class

    ''' <summary>A container rendered as a div.</summary>
    Public Class RadAjaxPanel
        Inherits Panel
    End Class

    Public Class AjaxRequestEventArgs
        Inherits EventArgs

        Public Sub New(argument As String)
            Me.Argument = argument
        End Sub

        Public ReadOnly Property Argument As String
    End Class

    ''' <summary>Raises AjaxRequest when the page posts back to its UniqueID with an argument.</summary>
    Public Class RadAjaxManager
        Inherits Control
        Implements IPostBackEventHandler

        Public Event AjaxRequest(sender As Object, e As AjaxRequestEventArgs)

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            Page.ClientScript.GetPostBackEventReference(Me, "")
        End Sub

        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            RaiseEvent AjaxRequest(Me, New AjaxRequestEventArgs(eventArgument))
        End Sub
    End Class

    Public Class RadComboBoxSelectedIndexChangedEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>A drop-down of the items declared in markup.</summary>
    Public Class RadComboBox
        Inherits DropDownList

        Public Shadows Event SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs)

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            RaiseEvent SelectedIndexChanged(Me, New RadComboBoxSelectedIndexChangedEventArgs())
        End Sub
    End Class

    Public Class RadMenuItem
        Public Property Text As String = ""
        Public Property Value As String = ""
        Public Property ToolTip As String = ""
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True
    End Class

    Public Class RadMenuEventArgs
        Inherits EventArgs

        Public Sub New(item As RadMenuItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As RadMenuItem
    End Class

    Public Delegate Sub RadMenuEventHandler(sender As Object, e As RadMenuEventArgs)

    ''' <summary>A menu of the items declared in markup: an enabled item is a link that posts back, a disabled one text.</summary>
    <ParseChildren(True)>
    Public Class RadMenu
        Inherits WebControl
        Implements IPostBackEventHandler

        Public Event ItemClick As RadMenuEventHandler

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Items As New List(Of RadMenuItem)

        Public Function FindItemByText(text As String) As RadMenuItem
            Return Items.Find(Function(item) item.Text = text)
        End Function

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            For i As Integer = 0 To Items.Count - 1
                Dim item As RadMenuItem = Items(i)
                If Not item.Visible Then Continue For
                If item.Enabled Then
                    writer.Write("<a href=""{0}"">{1}</a> ", HttpUtility.HtmlAttributeEncode(Page.ClientScript.GetPostBackClientHyperlink(Me, i.ToString())), HttpUtility.HtmlEncode(item.Text))
                Else
                    writer.Write("<span class=""disabled"" title=""{0}"">{1}</span> ", HttpUtility.HtmlAttributeEncode(item.ToolTip), HttpUtility.HtmlEncode(item.Text))
                End If
            Next
        End Sub

        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            Dim item As RadMenuItem = Items(CInt(eventArgument))
            If item.Enabled AndAlso item.Visible Then RaiseEvent ItemClick(Me, New RadMenuEventArgs(item))
        End Sub
    End Class

End Namespace
