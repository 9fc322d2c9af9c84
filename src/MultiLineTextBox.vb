''' <summary>
''' The TextBox that web.config maps every asp:TextBox to. Mono's writer puts the indent tabs of nested markup
''' into the text of a multi-line box, and a browser posts them back as part of the value; this writes the
''' text straight after the line break instead.
''' </summary>
Namespace Global.MonoHost
    Public Class MultiLineTextBox
        Inherits TextBox

        Protected Overrides Sub Render(writer As HtmlTextWriter)
            If TextMode <> TextBoxMode.MultiLine Then
                MyBase.Render(writer)
            Else
                RenderBeginTag(writer)
                writer.InnerWriter.Write(vbCrLf & HttpUtility.HtmlEncode(Text))
                RenderEndTag(writer)
            End If
        End Sub
    End Class
End Namespace
