' Stand-in for the CKEditor.NET server control, which NuGet does not serve: only what the
' Nursing Notes page uses. It renders a textarea whose posted value is Text, and hands the
' editing to the npm package ckeditor4, served at BasePath, with the toolbar in config.
Namespace CKEditor.NET

    Public Class CKEditorConfig
        Public Property toolbar As Object
    End Class

    Public Class CKEditorControl
        Inherits WebControl
        Implements IPostBackDataHandler

        Public Property config As New CKEditorConfig
        Public Property BasePath As String = "~/ckeditor"

        Public Property Text As String
            Get
                Return If(CStr(ViewState("Text")), "")
            End Get
            Set(value As String)
                ViewState("Text") = value
            End Set
        End Property

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Textarea)
        End Sub

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            Page.RegisterRequiresPostBack(Me)
            Dim settings = New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(New With {
                .toolbar = config.toolbar, .height = Height.ToString(), .readOnly = Not IsEnabled, .versionCheck = False})
            ScriptManager.RegisterClientScriptInclude(Me, GetType(CKEditorControl), "ckeditor", ResolveUrl(BasePath) & "/ckeditor.js")
            ' The UpdatePanel replaces the textarea on an async postback: the editor is made anew on it.
            ScriptManager.RegisterStartupScript(Me, GetType(CKEditorControl), ClientID, String.Format(
                "if (CKEDITOR.instances['{0}']) CKEDITOR.instances['{0}'].destroy(true); CKEDITOR.replace('{0}', {1});", ClientID, settings), True)
            ' An async postback posts the form without submitting it: the editor writes its content back first.
            ScriptManager.RegisterOnSubmitStatement(Me, GetType(CKEditorControl), "update",
                "for (var name in CKEDITOR.instances) CKEDITOR.instances[name].updateElement();")
        End Sub

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            MyBase.AddAttributesToRender(writer)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            writer.WriteEncodedText(Text)
        End Sub

        Public Function LoadPostData(postDataKey As String, postCollection As System.Collections.Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            If postCollection(postDataKey) IsNot Nothing Then Text = postCollection(postDataKey)
            Return False
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub

    End Class

End Namespace
